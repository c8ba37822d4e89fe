' Loads the ModelosValidados entries from Printers.GetData into a grid when the form opens, and
' shows the printer library DLL's file version; any exception shows a message box instead.
Imports System.Management

Public Class PrinterModelsForm
    Sub New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub PrinterModelsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.ModelsGrid.Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        ' Clears existing rows so the grid holds only the entries added below.
        Me.ModelsGrid.Rows.Clear()
        Try
            Dim ClassLibrary As New Printers.GetData()
            ClassLibrary.InfoLibrary()
            ' If the DLL is missing from the application folder, GetVersionInfo throws, the Catch
            ' runs, and no rows are added.
            Dim VersionLib As FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\Ricoh.Printers.Library.dll")
            Me.VersionLabel.Text = "Versión Librería : " & VersionLib.FileVersion
            ' Each item becomes one row, so an empty list leaves the grid empty.
            For index As Integer = 0 To ClassLibrary.ModelosValidados.Count - 1
                Me.ModelsGrid.Rows.Add(ClassLibrary.ModelosValidados(index))
            Next
        Catch ex As Exception
            MsgBox("Erro al Leer Información " & ex.Message, MsgBoxStyle.Information, "Visor")
        End Try
    End Sub

    Private Sub GroupBox13_Enter(sender As Object, e As EventArgs) Handles GroupBox13.Enter

    End Sub
End Class
