Imports TorneRo.Resources.Library.MsSQL
Imports System.Data.SqlClient


Imports System.Text
Imports System.Net
Imports System.Text.RegularExpressions
Imports TorneRo.Resources.Library

Partial Public Class GetData

    Public Function Web_Request2(ByVal url As String, ByVal RegxMatches As String)

        Dim parametro As String = String.Empty

        Try
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Ssl3 Or System.Net.SecurityProtocolType.Tls Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12

            Dim MyWebClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, New Uri(url).Host))

            Dim pageHtml As String = MyWebClient.DownloadString(url)
            _logger.TraceLog("Log", pageHtml)
            Dim d As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(pageHtml, RegxMatches)
            For Each mat As Match In d
                Dim aux As String = mat.Groups(1).Value

                If aux.StartsWith("<") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<script>") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<style>") Then
                    Continue For
                End If

                If aux.Trim <> String.Empty Then
                    parametro += vbNewLine & aux.Trim
                End If
            Next
        Catch ex As Exception
            _errorLog.Add("Erro Get Data Function Web_Request2")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & " Erro Grava Status Mib Function Get Sysdescr: ")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & url)
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & ex.Message)
            _errorLog.Add("Erro Get Data Function Web_Request2")
            GravaLogError()
        End Try

        Return parametro
    End Function

    Public Function Web_Request_With_Java(ByVal url As String, ByVal RegxMatches As String)

        Dim parametro As String = String.Empty

        Try

            Dim MyWebClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, New Uri(url).Host))

            Dim pageHtml As String = MyWebClient.DownloadString(url).Replace("<b>", String.Empty).Replace("</b>", String.Empty).Replace("<center>", String.Empty).Replace("</center>", String.Empty)

            Dim d As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(pageHtml, RegxMatches)
            For Each mat As Match In d
                Dim aux As String = mat.Groups(1).Value

                If aux.Trim <> String.Empty Then
                    parametro += vbNewLine & aux.Trim
                End If
            Next
        Catch ex As Exception
            _errorLog.Add("Erro Get Data Function Web_Request2")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & " Erro Grava Status Mib Function Get Sysdescr: ")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & url)
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & ex.Message)
            _errorLog.Add("Erro Get Data Function Web_Request2")
            GravaLogError()
        End Try

        Return parametro
    End Function


    Public Function Web_Request_https(ByVal url As String, ByVal RegxMatches As String)

        Dim parametro As String = String.Empty

        Try

            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Ssl3 Or System.Net.SecurityProtocolType.Tls Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12

            Dim MyWebClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, New Uri(url).Host))

            Dim pageHtml As String = MyWebClient.DownloadString(url)
            _logger.TraceLog("Log", pageHtml)
            Return pageHtml
        Catch ex As Exception
            _errorLog.Add("Erro Get Data Function Web_Request2")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & " Erro Grava Status Mib Function Get Sysdescr: ")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & url)
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & ex.Message)
            _errorLog.Add("Erro Get Data Function Web_Request2")
            GravaLogError()
        End Try

        Return parametro
    End Function

    Public Function Web_HP(ByVal url As String) As String
        Dim parametro As String

        Try
            Dim MyWebClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, New Uri(url).Host))

            Dim pageHtml As String = MyWebClient.DownloadString(url)

            Dim d As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(pageHtml,
                                                                                                             "<td align=""center"" width=""33%""><font color=""#FFFFFF"">(.*?)</font>")
            For Each mat As Match In d
                Dim aux As String = mat.Groups(1).Value

                If aux.StartsWith("<") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<script>") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<style>") Then
                    Continue For
                End If
                parametro += vbNewLine & aux.Trim

            Next

        Catch ex As Exception
            _errorLog.Add("Erro Get Data Function Web_Request2")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & " Erro Grava Status Mib Function Get Web_HP: ")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & url)
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & ex.Message)
            _errorLog.Add("Erro Get Data Function Web_Request2")
            GravaLogError()
        End Try
        Return parametro
    End Function

    Public Function Web_HP2(ByVal url As String) As String
        Dim parametro As String

        Try
            Dim MyWebClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, New Uri(url).Host))

            Dim pageHtml As String = MyWebClient.DownloadString(url)

            Dim d As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(pageHtml,
                                                                                                             "<td align=""center"" nowrap=""nowrap"" valign=""bottom"" height=""31"">(.*)</td>")
            For Each mat As Match In d
                Dim aux As String = mat.Groups(1).Value

                If aux.StartsWith("<") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<script>") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<style>") Then
                    Continue For
                End If
                parametro += vbNewLine & aux.Trim
            Next
        Catch ex As Exception
            _errorLog.Add("Erro Get Data Function Web_Request2")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & " Erro Grava Status Mib Function Get Web_HP2: ")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & url)
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & ex.Message)
            _errorLog.Add("Erro Get Data Function Web_Request2")
            GravaLogError()
        End Try
        Return parametro
    End Function

    Public Function Web_HP3(ByVal url As String) As String

        Dim parametro As String
        Try
            Dim MyWebClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, New Uri(url).Host))

            Dim pageHtml As String = MyWebClient.DownloadString(url)

            Dim d As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(pageHtml,
                                                                                                                  "<TD bgColor=#687d99 align=middle width=129 height=33 nowrap><B><FONT color=#ffffff size=2 face=Arial,Helvetica,Sans-Serif>(.*?)</font></b></td>")
            For Each mat As Match In d
                Dim aux As String = mat.Groups(1).Value

                If aux.StartsWith("<") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<script>") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<style>") Then
                    Continue For
                End If
                parametro += vbNewLine & aux.Trim
            Next
        Catch ex As Exception
            _errorLog.Add("Erro Get Data Function Web_Request2")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & " Erro Grava Status Mib Function Get Web_HP2: ")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & url)
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & ex.Message)
            _errorLog.Add("Erro Get Data Function Web_Request2")
            GravaLogError()
        End Try
        Return parametro
    End Function

    Public Function Web_HP4(ByVal url As String) As String

        Dim parametro As String
        Try
            Dim MyWebClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, New Uri(url).Host))

            Dim pageHtml As String = MyWebClient.DownloadString(url)

            Dim d As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(pageHtml,
                                                                                                             "<p class=""formplaceholder"">(.*?)</p>")
            For Each mat As Match In d
                Dim aux As String = mat.Groups(1).Value

                If aux.StartsWith("<") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<script>") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<style>") Then
                    Continue For
                End If
                parametro += vbNewLine & aux.Trim
            Next
        Catch ex As Exception
            _errorLog.Add("Erro Get Data Function Web_Request2")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & " Erro Grava Status Mib Function Get Web_HP4: ")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & url)
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & ex.Message)
            _errorLog.Add("Erro Get Data Function Web_Request2")
            GravaLogError()
        End Try
        Return parametro
    End Function

    Public Function Web_Brother(ByVal url As String) As String
        Dim parametro As String

        Try

            Dim MyWebClient As New System.Net.WebClient
            Dim pageHtml As String = MyWebClient.DownloadString(url)

            Dim d As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(pageHtml,
                                                                                                             ">([^<].+?)<")
            For Each mat As Match In d
                Dim aux As String = mat.Groups(1).Value

                If aux.StartsWith("<") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<script>") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<style>") Then
                    Continue For
                End If
                parametro += vbNewLine & aux.Trim
            Next
        Catch ex As Exception
            _errorLog.Add("Erro Get Data Function Web_Request2")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & " Erro Grava Status Mib Function Get Web_Brother: ")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & ex.Message)
            _errorLog.Add("Erro Get Data Function Web_Request2")
            GravaLogError()
        End Try
        Return parametro
    End Function

    Public Function Web_Brother_2(ByVal url As String) As String
        Dim parametro As String

        Try

            Dim MyWebClient As New System.Net.WebClient
            Dim pageHtml As String = MyWebClient.DownloadString(url)

            Dim d As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(pageHtml,
                                                                                                             ">([^<].+?)&nbsp;<")
            For Each mat As Match In d
                Dim aux As String = mat.Groups(1).Value

                If aux.StartsWith("<") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<script>") Then
                    Continue For
                End If

                If aux.ToLower.StartsWith("<style>") Then
                    Continue For
                End If
                parametro += vbNewLine & aux.Trim.Replace("&nbsp;", String.Empty)
            Next
        Catch ex As Exception
            _errorLog.Add("Erro Get Data Function Web_Request2")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & " Erro Grava Status Mib Function Get Web_Brother_2: ")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & ex.Message)
            _errorLog.Add("Erro Get Data Function Web_Request2")
            GravaLogError()
        End Try
        Return parametro
    End Function

    Public Function Web_Brother_3(ByVal url As String) As String

        Dim parametro As String = Nothing

        Try

            Dim MyWebClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, New Uri(url).Host))
            Dim pageHtml As String = MyWebClient.DownloadString(url)

            Dim m As Match = Regex.Match(pageHtml, "page-header"">(.*?)</h1>")
            If m.Success Then
                parametro = m.Groups(1).Value.Trim()
            End If
        Catch ex As Exception
            _errorLog.Add("Erro Get Data Function Web_Request2")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & " Erro Grava Status Mib Function Get Web_Brother: ")
            _errorLog.Add(Format(Date.Now, fmt.DateHourSsFilecacheVbnet) & ": " & ex.Message)
            _errorLog.Add("Erro Get Data Function Web_Request2")
            GravaLogError()
        End Try
        Return parametro
    End Function


    Public Function Web_JSON(ByVal Endereco As String, ByVal Campo As String)
        Return String.Empty
    End Function


End Class
