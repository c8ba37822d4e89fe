' Stand-in for the EMFSpoolfileReader library: counts the pages of a Windows EMF spool file.
' Windows keeps a job's settings in <job>.SHD and its drawing data in the .SPL of the same name. An EMF
' spool file (MS-EMFSPOOL) is a header record (version &H10000, its size) followed by records of an
' ID and a data size; each page is one page-content record. Only the member that SynoNo calls is here.
Imports System.IO

Namespace EMFSpoolfileReader
    Public Class EMFSpoolfileReader
        ' EMRI_METAFILE, EMRI_FORM_METAFILE, EMRI_BW_METAFILE, EMRI_BW_FORM_METAFILE, EMRI_METAFILE_DATA
        Private Shared ReadOnly PageRecords As Integer() = {&H1, &H9, &HA, &HB, &HC}

        ''' <summary>
        ''' Pages in the spool data of the given .SHD (or .SPL) file; 0 when the .SPL is missing,
        ''' not EMF (RAW data) or unreadable.
        ''' </summary>
        Public Function GetTruePageCount(ByVal SpoolFilename As String) As Integer
            Dim pages As Integer = 0
            Try
                Using reader As New BinaryReader(File.OpenRead(Path.ChangeExtension(SpoolFilename, ".SPL")))
                    Dim length As Long = reader.BaseStream.Length
                    If length < 8 OrElse reader.ReadInt32() <> &H10000 Then Return 0
                    Dim headerSize As Integer = reader.ReadInt32()
                    If headerSize < 8 OrElse headerSize > length Then Return 0
                    reader.BaseStream.Position = headerSize
                    While reader.BaseStream.Position + 8 <= length
                        Dim id As Integer = reader.ReadInt32()
                        Dim size As Integer = reader.ReadInt32()
                        If size < 0 OrElse reader.BaseStream.Position + size > length Then Return 0
                        If Array.IndexOf(PageRecords, id) >= 0 Then pages += 1
                        reader.BaseStream.Position += size
                    End While
                End Using
            Catch ex As IOException
                Return 0
            Catch ex As UnauthorizedAccessException
                Return 0
            End Try
            Return pages
        End Function
    End Class
End Namespace
