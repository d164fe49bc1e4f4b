''' <summary>
''' The wait dialog that frmMain creates (showWaitDialog, which nothing calls, would show it).
''' </summary>
Public Class frmContactingCW
    Inherits System.Windows.Forms.Form
End Class
