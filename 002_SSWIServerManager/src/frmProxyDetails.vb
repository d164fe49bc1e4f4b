''' <summary>
''' The proxy details dialog that frmMain creates and never shows.
''' </summary>
Public Class frmProxyDetails
    Inherits System.Windows.Forms.Form
End Class
