Partial Class SnP_Tool
    Inherits System.Windows.Forms.Form

    Friend WithEvents ColumnA2 As DataGridViewTextBoxColumn
    Friend WithEvents ColumnA3 As DataGridViewTextBoxColumn
    Friend WithEvents ColumnA4 As DataGridViewTextBoxColumn

    Friend WithEvents ColumnA9 As DataGridViewTextBoxColumn
    Friend WithEvents ColumnA10 As DataGridViewTextBoxColumn


End Class
