' Appends timestamped lines to a daily text file per title, kept in a Log folder beside the
' running assembly. The folder and a header line are created on first use, and any I/O error is
' discarded.
Imports System.IO

Public Class EmailTrace
     Dim MyDoc As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)


    Public Sub TraceLog(ByVal TextTitle As String, ByVal Texto As String)
        Try
            ' Dots become hyphens, so the title "App.Core" logs to "Log\App-Core_yyyyMMdd.txt"
            ' with the current day's date.
            Dim NewTitle As String = TextTitle.Replace(".", "-")

            ' This local hides the class-level MyDoc, so logs go into the Log subfolder and not
            ' into the assembly folder itself.
            Dim MyDoc As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\Log"


            If System.IO.Directory.Exists(MyDoc) = False Then
                Directory.CreateDirectory(MyDoc)
            End If

            If File.Exists(MyDoc & "\" & NewTitle & "_" & DateTime.Now.ToString("yyyyMMdd") & ".txt") = False Then
                Dim sw As System.IO.StreamWriter
                sw = System.IO.File.CreateText(MyDoc & "\" & NewTitle & "_" & DateTime.Now.ToString("yyyyMMdd") & ".txt")
                sw.WriteLine("[INICIO: " & DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss.ffff") & "] - Criação de Arquivo de Log para o módulo: " & NewTitle)
                sw.Close()
            End If

            Dim MyTrace As New StreamWriter(MyDoc & "\" & NewTitle & "_" & DateTime.Now.ToString("yyyyMMdd") & ".txt", True)
            MyTrace.WriteLine("[" & DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss.ffff") & "] - " & Texto)
            MyTrace.Close()

        Catch ex As Exception

        End Try

    End Sub

End Class
