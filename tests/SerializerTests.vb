Imports CynoDor.Help
Imports Xunit

' The library writes Topic.xml and configuration copies into the temp folder.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class SerializerTests

    <Fact>
    Public Sub ConfigurationIsWrittenAndReadBack()
        ' Two entries, one full and one with only Config, must both survive Serialize and
        ' Deserialize.
        Dim config As New Serializer.HelpConfig With {
            .Settings = New Serializer.Settings With {.UseOnlineHelp = False, .Version = 2},
            .HelpFiles = New Serializer.HelpFiles With {.HelpFileList = New List(Of Serializer.HelpFile) From {
                New Serializer.HelpFile With {.Config = "Editor", .Title = "Editor-Hilfe", .Default = "start.html",
                    .Topics = New Serializer.Topics With {.TopicList = New List(Of Serializer.Topic) From {
                        New Serializer.Topic With {.ID = 7, .Name = "Suchen", .FileName = "Page7.html"}}}},
                New Serializer.HelpFile With {.Config = "Viewer"}}}}

        ' The XML from Serialize is parsed straight back, so a property that is not written would
        ' show up as a default below.
        Dim read = Serializer.HelpConfig.Deserialize(config.Serialize())

        Assert.False(read.Settings.UseOnlineHelp)
        Assert.Equal(2, read.Settings.Version)
        Assert.Equal(2, read.HelpFiles.HelpFileList.Count)
        ' The upper-case name still finds the entry, so lookups ignore case.
        Dim editor = read.HelpFiles.GetHelpFile("EDITOR")
        Assert.Equal("Editor-Hilfe", editor.GetTitle())
        Assert.Equal("start.html", editor.GetDefault())
        ' Topic 7 gives its FileName; absent topic 8 gives an empty string, not the default page.
        Assert.Equal("Page7.html", editor.GetURL(7, "unused", True))
        Assert.Equal("", editor.GetURL(8, "unused", True))
    End Sub

    <Fact>
    Public Sub TextThatIsNoConfigurationGivesNothingAndIsLogged()
        Dim log As New IO.StringWriter()
        ' The listener on the shared Trace list captures the logged error; the Finally block
        ' removes it so other tests do not write into this writer.
        Dim listener As New TextWriterTraceListener(log)
        Trace.Listeners.Add(listener)
        Try
            ' A root other than HelpConfig gives Nothing rather than an exception.
            Assert.Null(Serializer.HelpConfig.Deserialize("<Other/>"))
        Finally
            Trace.Listeners.Remove(listener)
        End Try
        Assert.Contains("InvalidOperationException", log.ToString())
    End Sub

    <Fact>
    Public Sub EntryGivesFallbacksAndKeepsAnAbsoluteWebURL()
        Dim files As New Serializer.HelpFiles With {.HelpFileList = New List(Of Serializer.HelpFile) From {
            New Serializer.HelpFile With {.Config = "Editor", .Title = "Editor-Hilfe", .WebURL = "https://docs.example/Editor"}}}

        Assert.Equal("https://docs.example/Editor", files.GetHelpFile("Editor").GetWebURL("http://root"))

        ' "My_Addin" is not listed, yet an entry comes back with fallbacks: the underscore turned
        ' into a space, index.html, a "?" separator, and the root joined with the Config name.
        Dim entry = files.GetHelpFile("My_Addin")

        Assert.Equal("My Addin", entry.GetTitle())
        Assert.Equal("index.html", entry.GetDefault())
        Assert.Equal("?", entry.GetUrlSeparator())
        Assert.Equal("http://root/My_Addin", entry.GetWebURL("http://root"))
    End Sub

End Class
