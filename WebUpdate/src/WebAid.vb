Imports System.IO
Imports System.Net

Public Class WebAid
    ''' <summary>
    ''' Prüft welcher Dateiname aus einer gegebenen URL hervorgeht.
    ''' </summary>
    ''' <param name="url">die URL aus der der Dateiname entnommen werden soll</param>
    ''' <returns>Gibt den Namen der Datei aus der URL zurück.</returns>
    Public Shared Function FileNameFromURL(ByVal url As String) As String
        Dim s() As String = url.Split("/"c)
        Return s(s.GetUpperBound(0))
    End Function

    ''' <summary>
    ''' Prüft welche Dateiendung aus einer gegebenen URL hervorgeht und gibt die Dateiendung zurück.
    ''' Spielt keine Rolle ob die Datei in der URL eine gültige Dateiendung hat, es wird alls als Dateiendung bewertet, was hinter dem letzten Punkt steht.
    ''' </summary>
    ''' <param name="url">Die URL aus der die Dateiendung entnommen werden soll.</param>
    ''' <returns>gibt die Dateiendung aus der URL zurück.</returns>
    Public Shared Function FileExtFromURL(ByVal url As String) As String
        Dim s() As String
        Dim ss() As String
        Dim ext As String
        s = url.Split("/"c)
        Dim lastdir As String = s(s.GetUpperBound(0))
        ss = lastdir.Split("."c)
        ' Only the part after the last dot counts, e.g. "a.tar.gz" gives ".gz". A name without
        ' a dot gives "." plus the whole name, e.g. "readme" gives ".readme".
        ext = "." & ss(ss.GetUpperBound(0))
        Return ext
    End Function

    ''' <summary>
    ''' Prüft ob eine bestimmte Url erreicht werden kann
    ''' </summary>
    ''' <param name="sURL">die URL, die geprüft werden soll</param>
    ''' <returns>Status</returns>
    Public Shared Function IsWebAvailable(Optional ByVal sURL As String = "http://www.w3.org") As Boolean
        Try
            ' A URL that is not HTTP or HTTPS fails the cast. An error status code makes
            ' GetResponse throw. Both end in False.
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(sURL), HttpWebRequest)
            request.Proxy = WebRequest.GetSystemWebProxy()
            ' Default credentials let the request pass proxies that need Windows
            ' authentication.
            request.Proxy.Credentials = CredentialCache.DefaultCredentials
            Dim response As WebResponse = request.GetResponse()
            response.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Prüft auf die Verfügbarkeit des Internets.
    ''' </summary>
    Public Shared Function InternetAvailable() As Boolean
        Dim output As Boolean
        If My.Computer.Network.IsAvailable Then
            Try
                ' The ping waits at most 500 ms. Where ICMP is blocked, this returns False
                ' even though web access may work.
                output = My.Computer.Network.Ping("www.w3.org", 500)
            Catch
                output = False
            End Try
        Else
            Return False
        End If
        Return output
    End Function

    ''' <summary>
    ''' Lädt den Inhalt einer Datei aus dem Internet und gibt den Inhalt zurück.
    ''' </summary>
    ''' <param name="url">Die URL der Datei.</param>
    Public Shared Function ReadInternetFile(ByVal url As String) As String
        Dim request As WebRequest = WebRequest.Create(url)
        request.Proxy = WebRequest.GetSystemWebProxy()
        request.Proxy.Credentials = CredentialCache.DefaultCredentials
        request.Method = "GET"
        ' There is no error handling here, so network and HTTP errors reach the caller as
        ' exceptions.
        Dim response As WebResponse = request.GetResponse()
        Dim data As StreamReader = New StreamReader(response.GetResponseStream())
        Dim strResponse As String
        Try
            strResponse = data.ReadToEnd()
        Finally
            data.Close()
            response.Close()
        End Try
        Return strResponse
    End Function

    ''' <summary>
    ''' Überprüft die Dateigröße einer Datei im Internet und gibt die Größe in Bytes zurück.
    ''' </summary>
    ''' <param name="sURL">Die URL der Datei.</param>
    Public Shared Function WebFileSize(ByVal sURL As String) As Long
        ' -1 is returned when the request fails. ContentLength is also -1 when the server
        ' sends no Content-Length header.
        Dim UrlFileSize As Long = -1
        Try
            Dim request As WebRequest = WebRequest.Create(sURL)
            request.Proxy = WebRequest.GetSystemWebProxy()
            request.Proxy.Credentials = CredentialCache.DefaultCredentials
            ' HEAD asks only for the headers, so the file itself is not downloaded.
            request.Method = "HEAD"
            Dim response As WebResponse = request.GetResponse()
            UrlFileSize = response.ContentLength
            response.Close()
        Catch ex As Exception
        End Try
        Return UrlFileSize
    End Function

    ''' <summary>
    ''' Konvertiert eine Dateigröße in Bytes in eine lesbare Zeichenkette.
    ''' </summary>
    ''' <param name="FileSize">Die Bytes.</param>
    ''' <param name="Digits">Die zu berücksichtigenden Nachkommastellen.</param>
    Public Shared Function FileSizeToString(ByVal FileSize As Integer, ByVal Digits As Integer) As String
        ' FileSize is an Integer, so a Long from WebFileSize must be narrowed, which limits
        ' sizes to about 2 GB.
        Dim dbl As Double = FileSize
        Dim output As String
        ' Sizes below 1 MiB are shown in kB, e.g. 1536 bytes with one digit give "1.5 kB", and
        ' 3145728 bytes give "3 MB". The decimal separator follows the current culture.
        If dbl < 1024 * 1024 Then
            dbl = Math.Round(dbl / 1024, Digits)
            output = dbl.ToString & " kB"
        Else
            dbl = Math.Round(dbl / 1024 / 1024, Digits)
            output = dbl.ToString & " MB"
        End If
        Return output
    End Function

End Class
