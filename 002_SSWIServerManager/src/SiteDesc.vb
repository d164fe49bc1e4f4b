''' <summary>
''' Pairs a site's display name with its identifier as two read-write string properties, both filled
''' by the constructor. frmSelectSite binds a list of these to its combo box by the property names
''' SiteName and SiteId, so renaming either property breaks that binding.
''' </summary>
Public Class SiteDesc

    Private mSiteName As String
    Private mSiteId As String

    Public Property SiteName() As String
        Get
            Return mSiteName
        End Get
        Set(ByVal Value As String)
            mSiteName = Value
        End Set
    End Property

    Public Property SiteId() As String
        Get
            Return mSiteId
        End Get
        Set(ByVal Value As String)
            mSiteId = Value
        End Set
    End Property

    Public Sub New(ByVal SiteName As String, ByVal SiteID As String)
        Me.SiteId = SiteID
        Me.SiteName = SiteName
    End Sub

End Class
