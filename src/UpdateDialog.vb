''' <summary>
''' Shows either a news item or a version update in a dialog, depending on which constructor built
''' it. The Load handler picks a viewer from the item's ISHTML and ISRTF flags. HTML text is written
''' to a file under the user app-data folder and loaded into the browser control; any other text
''' goes into the rich text box. OK and Cancel set DialogResult for the caller. Clicking the rich
''' text opens the item's URL, and the browser events drive the wait cursor and status line.
''' </summary>
Public Class UpdateDialog
    ''' <summary>
    ''' Each constructor sets just one of news and version and leaves the other Nothing, which is
    ''' how Load and the OK handler tell the two kinds apart.
    ''' </summary>
    Private news As ssUpdates.NEWS = Nothing
    Private version As ssUpdates.VERSIONUPDATE = Nothing
    Private url As String

    Public Sub New(ByVal newsin As ssUpdates.NEWS)
        ' This call is required by the designer.
        InitializeComponent()
        news = newsin
        ' Kept separately so RichNews_Click can open it whichever kind of item is shown.
        url = news.URL
        ' Add any initialization after the InitializeComponent() call.
    End Sub


    Public Sub New(ByVal versionin As ssUpdates.VERSIONUPDATE)
        ' This call is required by the designer.
        InitializeComponent()
        version = versionin
        url = version.URL
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' A critical version turns OK into Cancel, so the caller sees the same result as pressing
        ' Cancel; news items and non-critical versions return OK.
        If version IsNot Nothing Then
            If version.CRITICAL Then
                DialogResult = System.Windows.Forms.DialogResult.Cancel
            Else
                DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Else
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub UpdateDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextNews.Visible = False
        HtmlNews.Visible = False
        RichNews.Visible = False
        ' With neither item set, Close is requested but the handler keeps running; both checks
        ' below are then false, so nothing is filled in.
        If news Is Nothing AndAlso version Is Nothing Then
            Close()
        End If
        If news IsNot Nothing Then
            NewsTitle.Text = news.TITLE
            'Display Html content
            If news.ISHTML Then
                HtmlNews.Visible = True
                ' FileMode.Create overwrites any earlier update.html, and news and versions share
                ' this path. The writer is flushed and closed before navigating so the browser
                ' reads the complete text.
                Dim stream As New System.IO.FileStream(Application.UserAppDataPath & "\update.html", IO.FileMode.Create, IO.FileAccess.Write)
                Dim writer As New System.IO.StreamWriter(stream)
                writer.Write(news.TEXT)
                writer.Flush()
                writer.Close()
                ' Stays a wait cursor until DocumentCompleted restores the default.
                Me.Cursor = Cursors.WaitCursor
                ' UriBuilder turns the local path into a file URI, which DocumentCompleted
                ' recognises by its scheme.
                Dim fileurl As New System.UriBuilder(Application.UserAppDataPath & "\update.html")
                HtmlNews.Url = fileurl.Uri
            End If
            ' Checked independently of ISHTML, so an item with both flags makes the browser and
            ' the rich text box visible at once.
            If news.ISRTF Then
                'Display Rich Text
                RichNews.Enabled = True
                RichNews.ReadOnly = True
                RichNews.BackColor = Color.White
                RichNews.Visible = True
                RichNews.Rtf = news.TEXT
            End If
            ' Plain text is used only when neither format flag is set.
            If (Not news.ISRTF) AndAlso (Not news.ISHTML) Then
                'Display Plain Text
                RichNews.Enabled = True
                RichNews.ReadOnly = True
                RichNews.BackColor = Color.White
                RichNews.Visible = True
                RichNews.Text = news.TEXT
            End If
        End If
        If version IsNot Nothing Then
            Dim VersionPrefix As String = ""
            If version.CRITICAL Then VersionPrefix = "Critical"
            ' Later flags win: CRITICAL plus OPTIONAL gives "Optional: title", and no flag gives
            ' ": title".
            If version.RECOMMENDED Then VersionPrefix = "Recommended"
            If version.OPTIONAL Then VersionPrefix = "Optional"
            NewsTitle.Text = VersionPrefix & ": " & version.TITLE
            'Display Html content
            If version.ISHTML Then
                HtmlNews.Visible = True
                Dim stream As New System.IO.FileStream(Application.UserAppDataPath & "\update.html", IO.FileMode.Create, IO.FileAccess.Write)
                Dim writer As New System.IO.StreamWriter(stream)
                writer.Write(version.TEXT)
                writer.Flush()
                writer.Close()
                Me.Cursor = Cursors.WaitCursor
                Dim fileurl As New System.UriBuilder(Application.UserAppDataPath & "\update.html")
                HtmlNews.Url = fileurl.Uri
            End If
            If version.ISRTF Then
                'Display Rich Text
                RichNews.Enabled = True
                RichNews.ReadOnly = True
                RichNews.BackColor = Color.White
                RichNews.Visible = True
                RichNews.Rtf = version.TEXT
            End If
            If (Not version.ISRTF) AndAlso (Not version.ISHTML) Then
                'Display Plain Text
                RichNews.Enabled = True
                RichNews.ReadOnly = True
                RichNews.BackColor = Color.White
                RichNews.Visible = True
                RichNews.Text = version.TEXT
            End If
        End If
    End Sub

    Private Sub RichNews_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RichNews.Click
        'Bring up a web browser for the url
        If url <> "" Then
            Dim target As Uri = Nothing
            ' Only absolute http or https addresses are launched; relative text or other schemes
            ' such as file are ignored without a message.
            If Uri.TryCreate(url, UriKind.Absolute, target) AndAlso (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
                System.Diagnostics.Process.Start(target.AbsoluteUri)
            End If
        End If
    End Sub
    Private Sub HtmlNews_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles HtmlNews.DocumentCompleted
        Me.Cursor = Cursors.Default
        StatusText.ForeColor = Color.Black
        StatusText.Text = ""
        ' The local update.html leaves the status blank; a page reached by following a link shows
        ' its address.
        If HtmlNews.Url.Scheme <> Uri.UriSchemeFile Then
            StatusText.Text = HtmlNews.Url.ToString
        End If
    End Sub

    Private Sub HtmlNews_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HtmlNews.LocationChanged
        Me.Cursor = Cursors.WaitCursor
    End Sub

    ''' <summary>
    ''' Navigating sets the loading status, and DocumentCompleted clears it and resets the cursor.
    ''' </summary>
    Private Sub HtmlNews_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles HtmlNews.Navigating
        Me.Cursor = Cursors.WaitCursor
        StatusText.Text = "Loading...."
        StatusText.ForeColor = Color.DarkBlue
    End Sub

End Class
