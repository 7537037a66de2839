<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpdateDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UpdateDialog))
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TextNews = New System.Windows.Forms.Label()
        Me.RichNews = New System.Windows.Forms.RichTextBox()
        Me.HtmlNews = New System.Windows.Forms.WebBrowser()
        Me.NewsTitle = New System.Windows.Forms.Label()
        Me.StatusText = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(492, 434)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Clear"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(415, 434)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Keep"
        '
        'TextNews
        '
        Me.TextNews.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextNews.AutoSize = True
        Me.TextNews.Location = New System.Drawing.Point(15, 53)
        Me.TextNews.Name = "TextNews"
        Me.TextNews.Size = New System.Drawing.Size(55, 13)
        Me.TextNews.TabIndex = 0
        Me.TextNews.Text = "TextNews"
        '
        'RichNews
        '
        Me.RichNews.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichNews.Enabled = False
        Me.RichNews.Location = New System.Drawing.Point(12, 53)
        Me.RichNews.Name = "RichNews"
        Me.RichNews.Size = New System.Drawing.Size(547, 360)
        Me.RichNews.TabIndex = 0
        Me.RichNews.Text = ""
        '
        'HtmlNews
        '
        Me.HtmlNews.AllowWebBrowserDrop = False
        Me.HtmlNews.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HtmlNews.Location = New System.Drawing.Point(12, 53)
        Me.HtmlNews.MinimumSize = New System.Drawing.Size(20, 20)
        Me.HtmlNews.Name = "HtmlNews"
        Me.HtmlNews.ScriptErrorsSuppressed = True
        Me.HtmlNews.Size = New System.Drawing.Size(547, 360)
        Me.HtmlNews.TabIndex = 2
        Me.HtmlNews.WebBrowserShortcutsEnabled = False
        '
        'NewsTitle
        '
        Me.NewsTitle.AutoSize = True
        Me.NewsTitle.Font = New System.Drawing.Font("Segoe UI", 18.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NewsTitle.Location = New System.Drawing.Point(12, 9)
        Me.NewsTitle.Name = "NewsTitle"
        Me.NewsTitle.Size = New System.Drawing.Size(136, 32)
        Me.NewsTitle.TabIndex = 5
        Me.NewsTitle.Text = "NewsLabel"
        '
        'StatusText
        '
        Me.StatusText.AutoSize = True
        Me.StatusText.Location = New System.Drawing.Point(12, 443)
        Me.StatusText.Name = "StatusText"
        Me.StatusText.Size = New System.Drawing.Size(0, 13)
        Me.StatusText.TabIndex = 6
        '
        'UpdateDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(571, 469)
        Me.Controls.Add(Me.StatusText)
        Me.Controls.Add(Me.NewsTitle)
        Me.Controls.Add(Me.HtmlNews)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.TextNews)
        Me.Controls.Add(Me.RichNews)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UpdateDialog"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "JalsaVex Update"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents TextNews As System.Windows.Forms.Label
    Friend WithEvents RichNews As System.Windows.Forms.RichTextBox
    Friend WithEvents HtmlNews As System.Windows.Forms.WebBrowser
    Friend WithEvents NewsTitle As System.Windows.Forms.Label
    Friend WithEvents StatusText As System.Windows.Forms.Label
End Class
