''' <summary>
''' Builds a BenzingaNewsProvider from the application options and wraps it in a NewsCacheDecorator
''' over the shared cache. Each call creates a new provider, whose constructor requests an API
''' token.
''' </summary>
Public Class NewsFactory

    Private ReadOnly _applicationOptions As IApplicationOptions
    Private ReadOnly _applicationCache As IApplicationCache
    Public Sub New(ByRef applicationOptions As IApplicationOptions, applicationCache As IApplicationCache)
        _applicationOptions = applicationOptions
        _applicationCache = applicationCache
    End Sub

    Public Function CreateBenzingaNewsProvider() As INewsProvider
        Dim baseProvider = New BenzingaNewsProvider(_applicationOptions.BenzingaUserName, _applicationOptions.BenzingaPassword, _applicationOptions.PelterenHost, _applicationOptions.PelterenEncryptedUsername)
        Return New NewsCacheDecorator(baseProvider, _applicationCache)
    End Function
End Class
