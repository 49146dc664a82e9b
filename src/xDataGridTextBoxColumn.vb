''' <summary>
''' The text column of frmConfig's alarm grids. The form uses only the members it inherits from
''' DataGridTextBoxColumn (MappingName, HeaderText, Width, Alignment, NullText, ReadOnly).
''' </summary>
Public Class xDataGridTextBoxColumn
    Inherits System.Windows.Forms.DataGridTextBoxColumn
End Class
