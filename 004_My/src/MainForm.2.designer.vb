Partial Public NotInheritable Class MainForm
    Inherits System.Windows.Forms.Form

End Class
