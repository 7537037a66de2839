' Subclasses a window by installing a managed window procedure through SetWindowLongA and
' forwarding unhandled messages to the previous procedure with CallWindowProcA.
Namespace VELRETOR.IaxClientWrapper.supported

    Module WinAPIcalls
        Public Delegate Function SubClassProcDelegate(ByVal hwnd As Int32, ByVal msg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32

        ''' <summary>
        ''' The marshalled delegate must stay referenced while it is installed.
        ''' </summary>
        Public Declare Function SetWindowLong Lib "USER32.DLL" Alias "SetWindowLongA" (ByVal hwnd As Int32, ByVal attr As Int32, ByVal lVal As SubClassProcDelegate) As Int32

        Public Declare Function callwindowproc Lib "user32.dll" Alias "CallWindowProcA" (ByVal prevprocptr As Int32, ByVal hwnd As Int32, ByVal msg As Int32, ByVal wparam As Int32, ByVal lparam As Int32) As Int32
    End Module

End Namespace
