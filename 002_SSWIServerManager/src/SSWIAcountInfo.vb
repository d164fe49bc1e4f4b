''' <summary>
''' Empty public class; it declares no fields, properties or methods.
''' </summary>
Public Class SSWIAcountInfo
End Class
