' Declares private name, email, CWRef, and license count, expiry and type fields.
Imports SSWI2.Config
Public Class ServerManager

#Region " Private Members "
    Private mName As String
    Private mEmail As String
    Private mCWRef As String
    Private mLicenseCount As Integer
    Private mLicenseExpires As Date
    Private mLicenseType As String


#End Region
End Class
