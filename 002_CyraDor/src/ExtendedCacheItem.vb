<Serializable>
Public Class ExtendedCacheItem
#Disable Warning IDE1006 ' Naming Styles
    Public Property Value As Object
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
    Public Property Expiration As DateTimeOffset
#Enable Warning IDE1006 ' Naming Styles

    ''' <summary>
    ''' Pairs a cached value with the absolute time it expires.
    ''' </summary>
    Public Sub New(value As Object, expiration As DateTimeOffset)
        Me.Value = value
        Me.Expiration = expiration
    End Sub
End Class
