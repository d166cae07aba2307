' Maps the help configuration XML to objects: a HelpConfig root holding Settings and a HelpFiles
' list, where each HelpFile describes one help set and its topics. The Deserialize methods turn
' text into objects, logging failures and returning Nothing, and the Serialize methods return
' Nothing after a logged failure. HelpFile fills missing attributes through its Get methods. It
' loads Topics from an embedded element, or else from a Topic.xml that is downloaded or read
' locally. HelpFiles.GetHelpFile supplies a bare entry when no configuration name matches.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel

Namespace Serializer
<XmlRoot("HelpConfig")>
Public Class HelpConfig
    <XmlElement("Settings")>
    Public Property Settings As Settings
    <XmlElement("HelpFiles")>
    Public Property HelpFiles As HelpFiles

    Public Shared Function Deserialize(xmlstring As String) As HelpConfig
        Dim result As HelpConfig = Nothing
        If (Not String.IsNullOrEmpty(xmlstring)) Then
            Using sr = New StringReader(xmlstring)
                Using xr = New XmlTextReader(sr)
                    ' With no resolver, parsing fetches no external entities or DTDs.
                    xr.XmlResolver = Nothing
                    Try
                        Dim ser As XmlSerializer = New XmlSerializer(GetType(HelpConfig))
                        ' Any failure, including malformed XML, is logged and leaves result as
                        ' Nothing, so callers get Nothing for both empty input and parse errors.
                        result = DirectCast(ser.Deserialize(xr), HelpConfig)
                    Catch ex As Exception
                        Fehler.Protocol.Write(ex)
                    End Try
                End Using
            End Using
        End If

        Return result
    End Function

    Public Function Serialize() As String
        Using xw = New StringWriter
            Try
                Dim ser As New XmlSerializer(GetType(HelpConfig))
                ser.Serialize(xw, Me)
                Return xw.ToString

            Catch ex As Exception
                Fehler.Protocol.Write(ex)
            End Try
        End Using
        ' Reached only after a logged failure, since success returns inside the Try.
        Return Nothing
    End Function

End Class
<XmlRoot("HelpFile")>
Public Class HelpFile

    <XmlAttribute("Config")>
    Public Property Config As String
    <XmlAttribute("Title")>
    Public Property Title As String
    ''' <summary>
    ''' DefaultValue only lets serialization omit the attribute; it does not set the property on
    ''' read, which is why GetDefault supplies the fallback itself.
    ''' </summary>
    <XmlAttribute("Default"), DefaultValue("index.html")>
    Public Property [Default] As String
    <XmlAttribute("LocalURL")>
    Public Property LocalURL As String
    <XmlAttribute("WebURL")>
    Public Property WebURL As String
    <XmlAttribute("UrlSeparator"), DefaultValue("?")>
    Public Property UrlSeparator As String
    <XmlElement("Topics")>
    Public Property Topics As Topics

    Public Function GetTitle() As String

        If Not String.IsNullOrEmpty(Me.Title) Then
            Return Me.Title
        End If

        ' Without a Title, the config name is shown with spaces, e.g. "My_Tool" gives "My Tool".
        Return Me.Config.Replace("_", " ")

    End Function

    Public Function GetDefault() As String
        Dim result = Me.Default
        If String.IsNullOrEmpty(result) Then
            result = "index.html"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Falls back to the web path, which itself falls back to Config, so an entry with only
    ''' Config="Editor" uses "Editor" as its local folder.
    ''' </summary>
    Public Function GetLocalURL() As String
        Dim result = Me.LocalURL
        If String.IsNullOrEmpty(result) Then
            result = Me.GetWebURL()
        End If
        Return result
    End Function

    Public Function GetUrlSeparator() As String
        Dim result = Me.UrlSeparator
        If String.IsNullOrEmpty(result) Then
            result = "?"
        End If
        Return result
    End Function

    Public Function GetTopics(helpRoot As String, useOnlineHelp As Boolean) As Topics

        Dim result As Topics = Me.Topics
        ' wenn die nicht als internal file beschrieben sind, muß diese von der Website runtergeladen werden.
        If result Is Nothing Then


            Dim tmpPath = IO.Path.Combine(System.IO.Path.GetTempPath(), "Topic.xml")

            ' Deleted first so that the read below sees only what this call downloads, not a
            ' Topic.xml left by another help set.
            If IO.File.Exists(tmpPath) Then
                IO.File.Delete(tmpPath)
            End If

            If useOnlineHelp Then
                Dim topicFileURL As String = Helper.UrlCombine(Me.GetWebURL(helpRoot), "Topic.xml")


                Try
                    Helper.DownloadFile(topicFileURL, tmpPath)
                Catch ex As System.Net.WebException
                    Fehler.Protocol.Write(New Exception(String.Format(My.Resources.HelpCanNotBeLoad, topicFileURL), ex))
                    ' The download failure is logged with its URL and surfaces as an info
                    ' exception; no Topics are returned.
                    Throw New Fehler.InfoException(My.Resources.HelpNotAvailable)
                End Try

            Else
                ' Offline, Topic.xml is read from helpRoot (the help directory for local lookups)
                ' plus the local folder.
                tmpPath = System.IO.Path.Combine(helpRoot, System.IO.Path.Combine(Me.GetLocalURL(), "Topic.xml"))

            End If

            If IO.File.Exists(tmpPath) Then

                ' Topic.xml holds bare Topic elements, so they are wrapped in a Topics root before
                ' deserializing.
                Dim xmlTopicsText As String = String.Format("<?xml version=""1.0"" encoding=""utf-16""?><Topics>{0}</Topics>", My.Computer.FileSystem.ReadAllText(tmpPath))
                result = Topics.Deserialize(xmlTopicsText)
            Else
                ' A missing file yields a Topics document without entries.
                result = Topics.Deserialize("<?xml version=""1.0"" encoding=""utf-16""?><Topics></Topics>")
            End If


        End If


        Return result
    End Function

    Public Function GetWebURL(helpRoot As String) As String
        Dim result As String = Me.GetWebURL()
        ' Absolute addresses (http, https or starting "www") are kept; others are relative to
        ' helpRoot, e.g. "Editor" with root ".../Help/3" gives ".../Help/3/Editor".
        If Not result.StartsWith("http://") AndAlso Not result.StartsWith("https://") AndAlso Not result.StartsWith("www") Then
            result = Helper.UrlCombine(helpRoot, result)
        End If

        Return result
    End Function

    Private Function GetWebURL() As String
        Dim result As String = Me.WebURL
        If String.IsNullOrEmpty(result) Then
            result = Me.Config

        End If
        Return result
    End Function

    Public Function GetURL(topicID As Integer, helpRoot As String, useOnlineHelp As Boolean) As String
        ' A topic resolves only when its ID occurs exactly once; no match or a duplicate returns
        ' an empty string, which callers treat as the default page. Each GetTopics call without a
        ' Topics element fetches or reads Topic.xml anew.
        If Me.GetTopics(helpRoot, useOnlineHelp).TopicList.Where(Function(t) t.ID = topicID).Count() = 1 Then
            Dim result = Me.GetTopics(helpRoot, useOnlineHelp).TopicList.Where(Function(t) t.ID = topicID).First()

            ' A matching topic without FileName is logged, and its empty value is still returned.
            If String.IsNullOrEmpty(result.FileName) Then
                Fehler.Protocol.Write(New Exception(String.Format(My.Resources.InvalidTopic, topicID)))
            End If

            Return result.FileName
        End If

        Return String.Empty
    End Function

    Public Shared Function Deserialize(xmlstring As String) As HelpFile
        Dim result As HelpFile = Nothing
        If (Not String.IsNullOrEmpty(xmlstring)) Then
            Using sr = New StringReader(xmlstring)
                Using xr = New XmlTextReader(sr)
                    xr.XmlResolver = Nothing
                    Try
                        Dim ser As XmlSerializer = New XmlSerializer(GetType(HelpFile))
                        result = DirectCast(ser.Deserialize(xr), HelpFile)
                    Catch ex As Exception
                        Fehler.Protocol.Write(ex)
                    End Try
                End Using
            End Using
        End If

        Return result
    End Function

    Public Function Serialize() As String
        Using xw = New StringWriter
            Try
                Dim ser As New XmlSerializer(GetType(HelpFile))
                ser.Serialize(xw, Me)
                Return xw.ToString

            Catch ex As Exception
                Fehler.Protocol.Write(ex)
            End Try
        End Using
        Return Nothing
    End Function


End Class
<XmlRoot("HelpFiles")>
Public Class HelpFiles
    <XmlElement("HelpFile")>
    Public Property HelpFileList As List(Of HelpFile)

    Public Function GetHelpFile(name As String) As HelpFile

        ' Config names match case-insensitively, and exactly one match is required.
        If Me.HelpFileList.Where(Function(h) h.Config.ToLower() = name.ToLower()).Count = 1 Then
            Return Me.HelpFileList.Where(Function(h) h.Config.ToLower() = name.ToLower()).First()
        End If

        ' Otherwise a HelpFile with only Config set is built through XML, so every other value
        ' comes from the Get fallbacks, e.g. name "Editor" gives page "index.html" and web folder
        ' "Editor".
        Dim localHelpfile As New Xml.Linq.XDocument(New Xml.Linq.XDeclaration("1.0", "utf-16", Nothing))
        localHelpfile.Add(<HelpFile Config=<%= name %>/>)
        Return HelpFile.Deserialize(localHelpfile.ToString())


    End Function
    Public Function Serialize() As String
        Using xw = New StringWriter
            Try
                Dim ser As New XmlSerializer(GetType(HelpFiles))
                ser.Serialize(xw, Me)
                Return xw.ToString

            Catch ex As Exception
                Fehler.Protocol.Write(ex)
            End Try
        End Using
        Return Nothing
    End Function

End Class
<XmlRoot("Settings")>
Public Class Settings
    ''' <summary>
    ''' DefaultValue(True) only affects serialization; a Settings element without this attribute
    ''' deserializes as False.
    ''' </summary>
    <XmlAttribute("UseOnlineHelp")>
    <DefaultValue(True)>
    Public Property UseOnlineHelp As Boolean

    <XmlAttribute("Version")>
    Public Property Version As Double

End Class
<XmlRoot("Topic")>
Public Class Topic
    <XmlAttribute("ID")>
    Public Property ID As Integer
    <XmlAttribute("Name")>
    Public Property Name As String
    <XmlAttribute("FileName")>
    Public Property FileName As String
End Class
<XmlRoot("Topics")>
Public Class Topics
    ''' <summary>
    ''' Topic children sit directly under Topics, with no wrapper element.
    ''' </summary>
    <XmlElement("Topic")>
    Public Property TopicList As List(Of Topic)

    Public Shared Function Deserialize(xmlstring As String) As Topics
        Dim result As Topics = Nothing
        If (Not String.IsNullOrEmpty(xmlstring)) Then
            Using sr = New StringReader(xmlstring)
                Using xr = New XmlTextReader(sr)
                    xr.XmlResolver = Nothing
                    Try
                        Dim ser As XmlSerializer = New XmlSerializer(GetType(Topics))
                        result = DirectCast(ser.Deserialize(xr), Topics)
                    Catch ex As Exception
                        Fehler.Protocol.Write(ex)
                    End Try
                End Using
            End Using
        End If

        Return result
    End Function
End Class

End Namespace
