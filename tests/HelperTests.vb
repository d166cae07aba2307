Imports System.Net
Imports System.Windows.Forms
Imports CynoDor.Help
Imports Xunit

Public Class HelperTests

    Private Const EditorPage As String = "http://www.help-portal.example/Help/3/Editor/index.html"

    <Fact>
    Public Sub UrlCombineJoinsWithOneSlash()
        ' One slash is trimmed from each side before joining with one, so the doubled slashes in
        ' the third case leave three.
        Assert.Equal("a/b", Helper.UrlCombine("a/", "/b"))
        Assert.Equal("a/b", Helper.UrlCombine("a", "b"))
        Assert.Equal("a///b", Helper.UrlCombine("a//", "//b"))
    End Sub

    <Fact>
    Public Sub DownloadFileReplacesTheTarget()
        Dim target = IO.Path.Combine(HelpConfigTests.NewFolder(), "index.html")
        IO.File.WriteAllText(target, "alt")

        ' The existing "alt" content must be replaced by the downloaded page, which the test
        ' recognises by the portal's title text.
        Helper.DownloadFile(EditorPage, target)

        Assert.Contains("Editor-Hilfe", IO.File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub DownloadFileOfAMissingPageThrowsAndLeavesNoTarget()
        Dim target = IO.Path.Combine(HelpConfigTests.NewFolder(), "index.html")
        IO.File.WriteAllText(target, "alt")

        ' A failed download must surface as a WebException and also remove the old target file
        ' instead of leaving its earlier content.
        Assert.Throws(Of WebException)(Sub() Helper.DownloadFile("http://www.help-portal.example/Help/3/missing.html", target))
        Assert.False(IO.File.Exists(target))
    End Sub

    ''' <summary>
    ''' Needs a display: the proxy on port 8781 answers 407 and UserPasswordDLG asks for the login.
    ''' </summary>
    <Fact>
    Public Sub DownloadFileAsksForTheProxyLoginOn407()
        Dim target = IO.Path.Combine(HelpConfigTests.NewFolder(), "index.html")
        Dim proxy = WebRequest.DefaultWebProxy
        ' The proxy is swapped for the whole process so the request meets the 407 answer; the
        ' Finally block restores the previous proxy even when the download fails, keeping later
        ' tests off it.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:8781")
        ' LogIn polls from a pool thread, since DownloadFile does not return to this thread until
        ' the dialog has been answered.
        Dim loggedIn = Task.Run(Function() LogIn())
        Try
            Helper.DownloadFile(EditorPage, target)
        Finally
            WebRequest.DefaultWebProxy = proxy
        End Try

        Assert.True(loggedIn.Result)
        Assert.Contains("Editor-Hilfe", IO.File.ReadAllText(target))
    End Sub

    ''' <summary>
    ''' Types the portal stand-in's user and password into the dialog and presses OK, as a person would.
    ''' </summary>
    Private Shared Function LogIn() As Boolean
        ' Polls every 50 ms for up to 200 tries, about ten seconds, and returns False if no
        ' visible dialog appeared.
        For i = 1 To 200
            Threading.Thread.Sleep(50)
            Dim dlg = Application.OpenForms.OfType(Of UserPasswordDLG)().FirstOrDefault()
            If dlg IsNot Nothing AndAlso dlg.Visible Then
                ' The form belongs to its UI thread, so the fields are filled and OK is pressed
                ' through Invoke; the controls are found by name.
                dlg.Invoke(Sub()
                               dlg.Controls("txtUser").Text = "helpuser"
                               dlg.Controls("txtPassword").Text = "helppass"
                               CType(dlg.AcceptButton, Button).PerformClick()
                           End Sub)
                Return True
            End If
        Next
        Return False
    End Function

End Class
