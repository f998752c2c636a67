Partial Class SnP_Tool
    Inherits System.Windows.Forms.Form

End Class
