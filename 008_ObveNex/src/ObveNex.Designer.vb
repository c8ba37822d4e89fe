<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ObveNex
    Inherits System.ServiceProcess.ServiceBase

    'Serviço substituiu o método Dispose para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' O ponto de entrada principal para o processo
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New ObveNex}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'O Designer de Componentes requer o seguinte procedimento
    'Pode ser modificado usando o Designer de Componentes.
    'Não o modifique usando o editor de códigos.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'ObveNex
        '
        Me.ServiceName = "ObveNex"

    End Sub

End Class
