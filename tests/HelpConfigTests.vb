Imports CynoDor.Help
Imports Xunit

Public Class HelpConfigTests

    ''' <summary>
    ''' Each call makes a fresh, uniquely named folder under the temp path, so tests never share
    ''' files; nothing deletes it afterwards.
    ''' </summary>
    Friend Shared Function NewFolder() As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub GetUriWithLocalHelpGivesTopicFileOrDefaultPage()
        Dim helpDirectory = NewFolder()
        ' The help directory's configuration turns online help off and lists one "Editor" entry
        ' with no title, folder or default page.
        IO.File.WriteAllText(IO.Path.Combine(helpDirectory, HelpConfig.FilenameHelpconfig),
            "<HelpConfig><Settings UseOnlineHelp=""false""/><HelpFiles><HelpFile Config=""Editor""/></HelpFiles></HelpConfig>")
        IO.Directory.CreateDirectory(IO.Path.Combine(helpDirectory, "Editor"))
        IO.File.WriteAllText(IO.Path.Combine(helpDirectory, "Editor", "Topic.xml"),
            "<Topic ID=""7"" Name=""Suchen"" FileName=""Page7.html""/><Topic ID=""8"" Name=""Drucken"" FileName=""Page8.html""/>")

        ' The configuration file named here lies in another, empty folder, so the entry must come
        ' from the help directory; without a Title, the Config name is expected as the title.
        Dim config As New HelpConfig(IO.Path.Combine(NewFolder(), "Editor_HelpConfig.xml"), helpDirectory, 3)
        Assert.Equal("Editor", config.HelpFile.GetTitle())

        Dim topic = config.GetUri(7)
        Assert.True(topic.IsFile)
        ' Topic 7's FileName comes from Editor/Topic.xml and appears lower-cased in the address;
        ' topic 9 is not listed, so the default index.html follows.
        Assert.EndsWith("/editor/page7.html", topic.AbsoluteUri)
        Assert.EndsWith("/editor/index.html", config.GetUri(9).AbsoluteUri)
    End Sub

    <Fact>
    Public Sub ExistingConfigurationFileGivesItsEntry()
        Dim fileName = IO.Path.Combine(NewFolder(), "Editor_HelpConfig.xml")
        IO.File.WriteAllText(fileName, "<HelpConfig><Settings UseOnlineHelp=""false""/><HelpFiles>" &
            "<HelpFile Config=""Editor"" Title=""Eigene Hilfe"" LocalURL=""edit"" Default=""start.html""/></HelpFiles></HelpConfig>")
        Dim helpDirectory = NewFolder()
        IO.Directory.CreateDirectory(IO.Path.Combine(helpDirectory, "edit"))

        Dim config As New HelpConfig(fileName, helpDirectory, 3)

        Assert.Equal("Eigene Hilfe", config.HelpFile.GetTitle())
        Assert.EndsWith("/edit/start.html", config.GetUri(7).AbsoluteUri)
    End Sub

End Class
