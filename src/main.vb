''' <summary>
''' Explicit values keep each level's number fixed if members are reordered.
''' </summary>
Enum estbandwidth
    low = 0
    med = 1
    high = 2
End Enum
''' <summary>
''' Hidden from COM clients even when the assembly is COM-visible.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Class outboundservice
    ''desiredconnection
    Friend desireconnection As Boolean
    ''autoreconnect
    Friend autoreconnect As Boolean
    ''subscriptions
    Friend subscriptions() As subscriptionclass

    Friend username As String 'username
    Friend password As String 'password
    Friend hostaddress As String 'ip address
    Friend backupaddress As String 'backup ip adress
    Friend extension As String 'extension
    Friend reconnectextension As String
    Friend callno As Integer 'call number 
    ''' <summary>
    ''' Unassigned DateTime fields hold DateTime.MinValue, which is earlier than any real time.
    ''' </summary>
    Friend lastchecked As DateTime 'last time checked for connection
    Friend connectonstartup As Boolean
    Friend lastconnected As DateTime
    Friend lastattempt As DateTime
    Friend node As System.Windows.Forms.TreeNode

    Friend usereconnect As Boolean
    Friend deptid As String
    Friend deptname As String
    Friend laststatus As DateTime

    Friend useonceextension As String

End Class
Module Program
    'Starts the services manager, which runs everything from its timers, and runs the message loop.
    <STAThread()> _
    Sub Main()
        'The workers report back on this thread, where the timers run and the dialog is shown.
        System.Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Dim manager As New JalsaVexServicesManager
        Application.Run()
    End Sub
End Module
