''' <summary>
''' Builds UpdateDialog directly from a VERSIONUPDATE or NEWS record, shows it, and checks the title
''' line, which pane carries the text, and the DialogResult each button gives. A critical version
''' gets the "Critical:" prefix, and its OK button still returns Cancel, so it can never be cleared.
''' For other versions the prefix follows the last flag set. Rich text ends up as its plain text,
''' while HTML news shows the browser pane and hides the rich one.
''' </summary>
Public Class DialogTests
    <Test>
    Public Sub CriticalVersionCannotBeCleared()
        Dim version As New ssUpdates.VERSIONUPDATE With {.TITLE = "2.0", .TEXT = "Fixes", .CRITICAL = True}
        Dim dialog As New UpdateDialog(version)
        dialog.Show()
        Assert.That(dialog.NewsTitle.Text, [Is].EqualTo("Critical: 2.0"))
        Assert.That(dialog.RichNews.Text, [Is].EqualTo("Fixes"))
        dialog.OK_Button.PerformClick()
        Assert.That(dialog.DialogResult, [Is].EqualTo(DialogResult.Cancel))
    End Sub

    <Test>
    Public Sub LastFlagNamesTheVersionAndClearGivesOK()
        ' RECOMMENDED and OPTIONAL are both set, and the expected prefix is the later one,
        ' Optional.
        Dim version As New ssUpdates.VERSIONUPDATE With {.TITLE = "2.1", .TEXT = "Tools", .RECOMMENDED = True, .[OPTIONAL] = True}
        Dim dialog As New UpdateDialog(version)
        dialog.Show()
        Assert.That(dialog.NewsTitle.Text, [Is].EqualTo("Optional: 2.1"))
        dialog.OK_Button.PerformClick()
        Assert.That(dialog.DialogResult, [Is].EqualTo(DialogResult.OK))
    End Sub

    <Test>
    Public Sub RichTextNewsIsShownAsText()
        Dim news As New ssUpdates.NEWS With {.TITLE = "Rich", .TEXT = "{\rtf1\ansi Storm \b warning\b0}", .ISRTF = True}
        Dim dialog As New UpdateDialog(news)
        dialog.Show()
        Assert.That(dialog.NewsTitle.Text, [Is].EqualTo("Rich"))
        Assert.That(dialog.RichNews.Visible, [Is].True)
        Assert.That(dialog.RichNews.Text.Trim, [Is].EqualTo("Storm warning"))
        dialog.Cancel_Button.PerformClick()
        Assert.That(dialog.DialogResult, [Is].EqualTo(DialogResult.Cancel))
    End Sub

    <Test>
    Public Sub HtmlNewsOpensInTheBrowserPane()
        Dim news As New ssUpdates.NEWS With {.TITLE = "Page", .TEXT = "<html><body>Hi</body></html>", .ISHTML = True}
        Dim dialog As New UpdateDialog(news)
        dialog.Show()
        Assert.That(dialog.HtmlNews.Visible, [Is].True)
        Assert.That(dialog.RichNews.Visible, [Is].False)
        ' Closed rather than answered, because this test checks only which pane is visible.
        dialog.Close()
    End Sub
End Class
