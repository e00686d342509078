Partial Public Class frmDTransVal
    Inherits TeldaRix.frmDataGridEditorBasic

End Class
