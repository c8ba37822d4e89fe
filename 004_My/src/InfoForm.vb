' The server list window that MainForm opens (ShowInfoDialog). MainForm writes the licence label
' into the text of its menu item.
Public Class InfoForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly _menu As New MenuStrip()
    Private ReadOnly _listServersMenuItem As New ToolStripMenuItem()

    Public Sub New()
        _menu.Items.Add(_listServersMenuItem)
        Me.Controls.Add(_menu)
        Me.MainMenuStrip = _menu
        Me.Text = "Servers"
    End Sub

    Public Function GetListServersMenuItem() As ToolStripMenuItem
        Return _listServersMenuItem
    End Function

End Class
