''' <summary>
''' Joins URL parts and downloads files; a failed download is retried once, after the user may have
''' been asked for proxy credentials.
''' </summary>
Public Class Helper


    Public Shared Function UrlCombine(url1 As String, url2 As String) As String

        If url1.EndsWith("/") Then
            url1 = url1.Substring(0, url1.LastIndexOf("/"))
        End If

        If url2.StartsWith("/") Then
            url2 = url2.Substring(1)
        End If

        Return String.Format("{0}/{1}", url1, url2)
    End Function

    ''' <summary>
    ''' The two-argument DownloadFile overload does not overwrite, so the existing target is deleted
    ''' first.
    ''' </summary>
    Public Shared Sub DownloadFile(address As String, destinationFileName As String)

        ' Zielfile löschen, falls noch existiert
        If System.IO.File.Exists(destinationFileName) Then
            System.IO.File.Delete(destinationFileName)
        End If

        ' Datei downloaden
        Try
            My.Computer.Network.DownloadFile(address, destinationFileName)
        Catch ex As Net.WebException
            ' 407 für Basic Auth
            SetDefaultWebProxy(ex)

            ' This retry runs after every WebException, whether or not credentials were set; a
            ' second failure goes to the caller.
            My.Computer.Network.DownloadFile(address, destinationFileName)
        End Try

    End Sub

    ''' <summary>
    ''' Changes the process-wide default proxy credentials only for an HTTP 407 response and only
    ''' when the dialog is confirmed with OK.
    ''' </summary>
    Private Shared Sub SetDefaultWebProxy(webEx As System.Net.WebException)

        If webEx.Status <> Net.WebExceptionStatus.ProtocolError Then
            Return
        End If

        If Not TypeOf webEx.Response Is System.Net.HttpWebResponse Then
            Return
        End If

        Dim response As Net.HttpWebResponse = CType(webEx.Response, Net.HttpWebResponse)



        If response.StatusCode <> Net.HttpStatusCode.ProxyAuthenticationRequired Then
            Return
        End If

        Dim dlg As New UserPasswordDLG
        If dlg.ShowDialog() = DialogResult.OK Then
            System.Net.WebRequest.DefaultWebProxy.Credentials = New System.Net.NetworkCredential(dlg.txtUser.Text, dlg.txtPassword.Text)
            System.Net.ServicePointManager.Expect100Continue = False
        End If

    End Sub


End Class
