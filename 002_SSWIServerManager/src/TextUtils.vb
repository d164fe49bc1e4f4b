''' <summary>
''' Licence keys are encrypted with a cipher that this project does not hold. This decodes
''' nothing: decryptString returns "" for every text, so checkKey refuses every key and no key
''' can be entered here.
''' </summary>
Public Class TextUtils
    Public Shared Function decryptString(ByVal value As String) As String
        Return ""
    End Function
End Class
