''' <summary>
''' Only lblUserReg_Click, which no control raises, uses this form: it gives that caller a dialog
''' and the Key it reads, and nothing more.
''' </summary>
Public Class frmGetEvalLicense
    Inherits System.Windows.Forms.Form

    Public Key As String
End Class
