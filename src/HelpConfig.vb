Imports System.Xml.Linq

''' <summary>
''' Finds the help configuration for one program or add-in, chooses online or local help, and builds
''' topic addresses. Construction can create the help directory and download files. It throws a
''' Fehler.WarningException when no configuration file can be obtained.
''' </summary>
Public Class HelpConfig

    Public Const FilenameHelpconfig As String = "CynoDor_HelpConfig.xml"
    Private Property FileName As String
    Private Property ConfigName As String
    Private Property HelpDirectory As String
    Private Property Version As Integer

    Public Sub New(fName As String, hlpDirectory As String, vers As Integer)
        Me.FileName = fName
        Me.HelpDirectory = hlpDirectory
        Me.Version = vers
        Me.SetFileName()
    End Sub


    ' Stellt sicher, dass FileName einen Wert hat oder eine Exception werfen
    Private Sub SetFileName()
        ' Falls das Hilfeverzeichnis nicht existiert, anlegen
        If Not System.IO.Directory.Exists(Me.HelpDirectory) Then
            System.IO.Directory.CreateDirectory(Me.HelpDirectory)
        End If
        ' Prüfen, ob eine Projekt sCynoDor_Helpconfif.xml existiert
        ' Falls nicht, Datei downloaden
        If Not IO.File.Exists(FileName) Then
            ' Only the main configuration is downloaded under its own name. A missing add-in
            ' configuration falls through to the shared main file below.
            If IO.Path.GetFileName(FileName).ToLower() = FilenameHelpconfig.ToLower() Then
                DownloadHelpConfig(FileName)
            End If
        End If

        ' The entry is looked up by this name, e.g. "Editor_HelpConfig.xml" gives ConfigName
        ' "Editor", whether or not the file exists.
        Me.ConfigName = System.IO.Path.GetFileNameWithoutExtension(Me.FileName)
        If Me.ConfigName.ToLower().EndsWith("_helpconfig") Then
            Me.ConfigName = Me.ConfigName.Substring(0, Me.ConfigName.LastIndexOf("_"))
        End If

        ' Wenn keine sCynoDor_HelpConfig.xml existiert, dann angeschaute Datei ist die eines Addins
        If Not IO.File.Exists(Me.FileName) Then
            Me.FileName = System.IO.Path.Combine(Me.HelpDirectory, FilenameHelpconfig)
        End If

        ' Covers a main file missing from the help directory; the download stores it there
        ' directly.
        If Not IO.File.Exists(Me.FileName) Then
            DownloadHelpConfig(Me.FileName)
        End If

        ' Falls die downgeloadete Datei weiterhin nicht existiert, Warnung werfen
        If Not IO.File.Exists(Me.FileName) Then
            Throw New Fehler.WarningException(String.Format("Die Datei [{0}] ist nicht vorhanden.", Me.FileName))
        End If
    End Sub

    Private _helpConfigDocument As Serializer.HelpConfig
    Private ReadOnly Property HelpConfigDocument As Serializer.HelpConfig
        Get
            If Me._helpConfigDocument Is Nothing Then
                ' The field is set before the refresh, so RefreshOnlineHelpConfig reads this
                ' cached document instead of loading it again here.
                Me._helpConfigDocument = Serializer.HelpConfig.Deserialize(My.Computer.FileSystem.ReadAllText(Me.FileName))

                ' wenn Settings://UseOnlineHelp=true, dann wird geCynoDor_Helpconfig.xml aktualisiert, falls notwendig.
                If Me._helpConfigDocument.Settings.UseOnlineHelp Then
                    ' With online help enabled, the downloaded copy replaces this document, and
                    ' FileName then points into the temp folder.
                    Me.RefreshOnlineHelpConfig()
                End If
            End If
            Return Me._helpConfigDocument
        End Get
    End Property

    Private _helpFile As Serializer.HelpFile
    Public ReadOnly Property HelpFile As Serializer.HelpFile
        Get
            If Me._helpFile Is Nothing Then
                Me._helpFile = HelpConfigDocument.HelpFiles.GetHelpFile(Me.ConfigName)
                ' _helpFile is assigned first because SetUseOnlineHelp reads HelpFile again.
                Me.SetUseOnlineHelp()
            End If

            Return Me._helpFile
        End Get

    End Property

    Private Property UseOnlineHelp As Boolean

    Private _helpRoot As String
    Private ReadOnly Property HelpRoot As String
        Get
            If Me._helpRoot Is Nothing Then
                Me._helpRoot = "http://www.help-portal.example/Help/"
                If Me.Version > 0 Then
                    Me._helpRoot = Helper.UrlCombine(Me._helpRoot, Me.Version.ToString())
                End If
            End If
            Return Me._helpRoot
        End Get
    End Property

    ''' <summary>
    ''' Online help is used only when the settings allow it and the default page can be downloaded
    ''' right now. A WebException is logged and leaves local help in effect; other exceptions
    ''' propagate.
    ''' </summary>
    Private Sub SetUseOnlineHelp()
        Me.UseOnlineHelp = False
        If Me.HelpConfigDocument.Settings.UseOnlineHelp Then
            Using client As System.Net.WebClient = New System.Net.WebClient
                Dim urlLink As String = Helper.UrlCombine(Me.HelpFile.GetWebURL(Me.HelpRoot), Me.HelpFile.GetDefault)
                Try
                    client.DownloadString(urlLink)
                    Me.UseOnlineHelp = True
                Catch ex As System.Net.WebException
                    Fehler.Protocol.Write(New Exception(String.Format("Die Onlinehilfe [{0}] kann nicht geladen werden.", urlLink), ex))
                End Try
            End Using
        End If
    End Sub

    Private Sub RefreshOnlineHelpConfig()
        Try

            If Me.HelpConfigDocument.Settings.UseOnlineHelp Then
                ' Die Onlineversion in "Temp" speichern, weil wir sie downloaden müssen, bevor wir sie benutzen können.
                Dim tempHelpConfig As String = IO.Path.Combine(System.IO.Path.GetTempPath(), IO.Path.GetFileName(Me.FileName))
                ' On download failure DownloadHelpConfig writes the minimal configuration here; the
                ' document is replaced only by a downloaded copy.
                If DownloadHelpConfig(tempHelpConfig) Then
                    Me.FileName = tempHelpConfig
                    Me._helpConfigDocument = Serializer.HelpConfig.Deserialize(My.Computer.FileSystem.ReadAllText(Me.FileName))
                End If

            End If
        Catch ex As Exception
            ' Failures are logged and not rethrown, so the refresh never makes loading the
            ' configuration fail.
            Fehler.Protocol.Write(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The remote name always comes from FileName; destFileName only says where the copy goes.
    ''' Returns False when the download failed and the minimal configuration was written instead.
    ''' </summary>
    Private Function DownloadHelpConfig(destFileName As String) As Boolean
        Dim downloaded As Boolean = False

        ' Die Pfad URL zuammenstellen
        Dim helpConfigUrl As String = Helper.UrlCombine(HelpRoot, IO.Path.GetFileName(Me.FileName))

        ' eventuelle Versionsinfo entfernen
        If Me.Version > 0 Then
            ' The configuration lives at the unversioned root:
            ' ".../Help/3/CynoDor_HelpConfig.xml" becomes ".../Help/CynoDor_HelpConfig.xml".
            helpConfigUrl = helpConfigUrl.Replace(String.Format("/{0}/", Version), "/")
        End If
        ' Versuchen, Datei downzuloaden.
        Try
            Helper.DownloadFile(helpConfigUrl, destFileName)
            downloaded = True
        Catch ex As Exception
            ' falls etwas misslingt, eine Mini-Version der Helpconfig erstellen

            Dim helpConfigDoc As XElement = <HelpConfig/>
            helpConfigDoc.Add(<Settings UseOnlineHelp="true" Version="2"></Settings>)
            helpConfigDoc.Add(<HelpFiles></HelpFiles>)
            helpConfigDoc.Save(destFileName)
        End Try
        ' A copy goes to the help directory only when none exists there, so a local file is never
        ' overwritten. When destFileName is that file, this check skips the copy.
        Dim localHelpConfig As String = System.IO.Path.Combine(Me.HelpDirectory, IO.Path.GetFileName(Me.FileName))
        If Not System.IO.File.Exists(localHelpConfig) Then
            System.IO.File.Copy(destFileName, localHelpConfig)
        End If
        Return downloaded
    End Function

    Public Function GetUri(topicID As Integer) As System.Uri
        ' Reading HelpFile sets UseOnlineHelp, which GetURL reads first.
        Dim loadedHelpFile As Serializer.HelpFile = Me.HelpFile
        Dim urlLink As String = Me.GetURL(topicID)

        ' The whole address is lowercased, path and topic part included.
        Return New System.Uri(urlLink.ToLower())
    End Function


    Private Function GetURL(topicID As Integer) As String
        Dim result As String
        If Me.UseOnlineHelp Then
            Dim defaultFile As String = Me.HelpFile.GetDefault()
            ' The topic file is appended to the default page, e.g. "index.html" + "?" +
            ' "page7.html" under web URL ".../Help/3/Editor" gives
            ' ".../Help/3/Editor/index.html?page7.html".
            If Not String.IsNullOrEmpty(Me.HelpFile.GetURL(topicID, Me.HelpRoot, Me.UseOnlineHelp)) Then
                defaultFile = String.Format("{0}{1}{2}", defaultFile, Me.HelpFile.GetUrlSeparator(), Me.HelpFile.GetURL(topicID, Me.HelpRoot, Me.UseOnlineHelp))

            End If

            result = Helper.UrlCombine(Me.HelpFile.GetWebURL(Me.HelpRoot), defaultFile)


        Else
            Dim localURL As String = Me.GetLocalURL(topicID)
            If String.IsNullOrEmpty(localURL) Then

                ' Setting the flag first makes the recursive call take the online branch. It
                ' recurses once, and later calls stay online.
                Me.UseOnlineHelp = True
                result = Me.GetURL(topicID)
            Else
                result = localURL
            End If

        End If

        Return result
    End Function


    Private Function GetLocalURL(topicID As Integer) As String
        Dim fName As String = Me.HelpFile.GetDefault
        ' Local addresses use the topic file itself, not default page plus separator.
        ' UseOnlineHelp is False here, so topics come from Topic.xml below the help directory.
        If Not String.IsNullOrEmpty(Me.HelpFile.GetURL(topicID, Me.HelpDirectory, Me.UseOnlineHelp)) Then
            fName = Me.HelpFile.GetURL(topicID, Me.HelpDirectory, Me.UseOnlineHelp)
        End If

        Return Me.GetLocalFilePath(fName)

    End Function

    Private Function GetLocalFilePath(fName As String) As String
        Dim result As String
        ' Bei nicht Onlinehilfe kann die Hilfe als File abgrufen werden:
        If IO.Directory.Exists(IO.Path.Combine(Me.HelpDirectory, Me.HelpFile.GetLocalURL())) Then
            Dim localFolder As String = Helper.UrlCombine(Me.HelpDirectory, Me.HelpFile.GetLocalURL)
            result = String.Format("file:///{0}", Helper.UrlCombine(localFolder, fName))
        Else : result = String.Empty
        End If
        Return result
    End Function

End Class
