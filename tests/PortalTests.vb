Imports System.Net
Imports CynoDor.Help
Imports Xunit

''' <summary>
''' Jobs that go online; they run through stubs/help-portal/run, which serves the portal's files.
''' </summary>
Public Class PortalTests

    ''' <summary>
    ''' The prefix before "_HelpConfig.xml" names the entry, as the Viewer and Report tests show;
    ''' the file itself lies in a new, empty folder.
    ''' </summary>
    Private Shared Function AddinFileName() As String
        Return IO.Path.Combine(HelpConfigTests.NewFolder(), "Editor_HelpConfig.xml")
    End Function

    ''' <summary>
    ''' Reads the stored main configuration straight from disk, bypassing HelpConfig, so tests check
    ''' what was written.
    ''' </summary>
    Private Shared Function ReadConfig(folder As String) As Serializer.HelpConfig
        Return Serializer.HelpConfig.Deserialize(IO.File.ReadAllText(IO.Path.Combine(folder, HelpConfig.FilenameHelpconfig)))
    End Function

    <Fact>
    Public Sub MissingHelpDirectoryIsCreatedWithThePortalsConfiguration()
        ' The "help" subfolder does not exist yet; the constructor is expected to create it and
        ' store the portal's configuration there.
        Dim helpDirectory = IO.Path.Combine(HelpConfigTests.NewFolder(), "help")

        Dim config As New HelpConfig(AddinFileName(), helpDirectory, 3)

        Assert.Equal("Editor-Hilfe", ReadConfig(helpDirectory).HelpFiles.GetHelpFile("Editor").Title)
    End Sub

    <Fact>
    Public Sub MissingMainFileIsDownloadedUnderItsNameAndCopied()
        Dim folder = HelpConfigTests.NewFolder()
        Dim helpDirectory = HelpConfigTests.NewFolder()

        ' The file passed in carries the main configuration name, so the download is expected
        ' beside it and, copied, in the help directory, which then lists two entries.
        Dim config As New HelpConfig(IO.Path.Combine(folder, HelpConfig.FilenameHelpconfig), helpDirectory, 3)

        Assert.Equal("Editor-Hilfe", ReadConfig(folder).HelpFiles.GetHelpFile("Editor").Title)
        Assert.Equal(2, ReadConfig(helpDirectory).HelpFiles.HelpFileList.Count)
    End Sub

    <Fact>
    Public Sub UnreachablePortalGivesTheMinimalConfigurationOrKeepsTheLocalOne()
        Dim helpDirectory = HelpConfigTests.NewFolder()
        Dim localFile = AddinFileName()
        IO.File.WriteAllText(localFile, "<HelpConfig><Settings UseOnlineHelp=""true""/><HelpFiles>" &
            "<HelpFile Config=""Editor"" Title=""Eigene Hilfe""/></HelpFiles></HelpConfig>")
        Dim proxy = WebRequest.DefaultWebProxy
        ' Nothing should answer on loopback port 1, so every portal request fails while this proxy
        ' is set.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:1")
        Try
            Dim config As New HelpConfig(AddinFileName(), helpDirectory, 3)
            Assert.Equal("Eigene Hilfe", New HelpConfig(localFile, HelpConfigTests.NewFolder(), 3).HelpFile.GetTitle())
        Finally
            WebRequest.DefaultWebProxy = proxy
        End Try

        Dim minimal = ReadConfig(helpDirectory)
        ' With the portal out of reach, the help directory gets a configuration that keeps online
        ' help on but has no entries, while the existing local file keeps its own title.
        Assert.True(minimal.Settings.UseOnlineHelp)
        Assert.Empty(minimal.HelpFiles.HelpFileList)
    End Sub

    <Fact>
    Public Sub OnlineHelpGivesPortalAddresses()
        Dim config As New HelpConfig(AddinFileName(), HelpConfigTests.NewFolder(), 3)

        ' Online, topic 7 becomes the default page with its file name after "?", and unknown topic
        ' 9 gives the bare default page.
        Assert.Equal("http://www.help-portal.example/help/3/editor/index.html?page7.html", config.GetUri(7).AbsoluteUri)
        Assert.Equal("http://www.help-portal.example/help/3/editor/index.html", config.GetUri(9).AbsoluteUri)
        Assert.Equal("Editor-Hilfe", config.HelpFile.GetTitle())
    End Sub

    <Fact>
    Public Sub InlineTopicsUseTheEntrysSeparatorAndDefaultPage()
        Dim folder = HelpConfigTests.NewFolder()
        Dim config As New HelpConfig(IO.Path.Combine(folder, "Viewer_HelpConfig.xml"), folder, 3)

        Assert.Equal("Betrachter", config.HelpFile.GetTitle())
        ' The Viewer entry brings its own "#" separator and a start.html default, so topic 1 gives
        ' start.html#open.html.
        Assert.Equal("http://www.help-portal.example/help/3/viewer/start.html#open.html", config.GetUri(1).AbsoluteUri)
    End Sub

    <Fact>
    Public Sub HelpSetMissingOnThePortalFallsBackToLocalHelp()
        Dim helpDirectory = HelpConfigTests.NewFolder()
        Dim fileName = IO.Path.Combine(HelpConfigTests.NewFolder(), "Report_HelpConfig.xml")
        Dim config As New HelpConfig(fileName, helpDirectory, 3)
        Assert.Equal("Report", config.HelpFile.GetTitle())
        ' Without a local Report folder the topic cannot be shown and an InfoException is
        ' expected; once the folder exists, a new HelpConfig gives a file address to its
        ' index.html.
        Assert.Throws(Of Fehler.InfoException)(Function() config.GetUri(1))

        IO.Directory.CreateDirectory(IO.Path.Combine(helpDirectory, "Report"))
        config = New HelpConfig(fileName, helpDirectory, 3)
        Assert.Equal("Report", config.HelpFile.GetTitle())
        Dim topic = config.GetUri(1)
        Assert.True(topic.IsFile)
        Assert.EndsWith("/report/index.html", topic.AbsoluteUri)
    End Sub

End Class
