' Builds the request chain for a named QuoteMedia function. Each call starts a
' DefaultQuoteMediaRequest and sets its "method" argument directly on it before any wrapper
' exists, so the method name never goes through argument validation. Known functions get a
' matching validation decorator with the license decorator outermost: caller arguments are
' whitelisted and renamed on the way in, and GetData checks the license before anything else runs.
' "HELP" returns an unwrapped help listing, and any other name is sent unvalidated, to be resolved
' by DefaultQuoteMediaRequest among the DataSeller functions.
Imports Pelteren.Common

''' <summary>
''' QuoteMedia request factory
''' </summary>
''' <remarks>Add request to this class as appropriate</remarks>
Public Class QuoteMediaRequestFactory
    Implements IRequestFactory

    Private ReadOnly _dataSeller As DataSeller
    Private ReadOnly _authenticationProvider As IAuthenticationProvider
    Private ReadOnly _applicationOptions As IApplicationOptions
    Private ReadOnly _progressReporter As IProgressReporter
    Private ReadOnly _cancellationToken As Threading.CancellationToken

    Public Sub New(ByRef dataSeller As DataSeller, ByRef authenticationprovider As IAuthenticationProvider, ByRef applicationOptions As IApplicationOptions, ByRef progressReporter As IProgressReporter, ByRef cancellationToken As Threading.CancellationToken)

        _dataSeller = dataSeller
        _authenticationProvider = authenticationprovider
        _applicationOptions = applicationOptions
        _progressReporter = progressReporter
        _cancellationToken = cancellationToken

    End Sub

    ''' <summary>
    ''' Each call returns a new, independent chain, so arguments added to one request never reach
    ''' another.
    ''' </summary>
    Public Function CreateRequest(functionName As String) As IDataSellerRequest Implements IRequestFactory.CreateRequest

        Dim defaultRequest As New DefaultQuoteMediaRequest(_dataSeller, _authenticationProvider, _applicationOptions,
                                                           _progressReporter, _cancellationToken)

        ' Matching ignores case: "gethistory" and "GetHistory" both select GETHISTORY, which sends
        ' the fixed spelling "getHistory" whatever the caller typed.
        Select Case functionName.ToUpper()
            ' Reference data methods
            Case "GETANALYST"
                defaultRequest.WithArgument("method", "getAnalyst")
                Dim cachingRequest As IDataSellerRequest = defaultRequest
                Dim validatingRequest As IDataSellerRequest = New ValidateGetAnalystRequestDecorator(cachingRequest)
                Dim licensedRequest As IDataSellerRequest = New LicenseVerificationRequestDecorator(validatingRequest)
                Return licensedRequest
            Case "GETINTERVALS"
                defaultRequest.WithArgument("method", "getIntervals")
                Dim cachingRequest As IDataSellerRequest = defaultRequest
                Dim validatingRequest As IDataSellerRequest = New ValidateGetIntervalsRequestDecorator(cachingRequest)
                Dim licensedRequest As IDataSellerRequest = New LicenseVerificationRequestDecorator(validatingRequest)
                Return licensedRequest
            Case "GETHISTORY"
                defaultRequest.WithArgument("method", "getHistory")
                Dim cachingRequest As IDataSellerRequest = defaultRequest
                Dim validatingRequest As IDataSellerRequest = New ValidateGetHistoryRequestDecorator(cachingRequest)
                Dim licensedRequest As IDataSellerRequest = New LicenseVerificationRequestDecorator(validatingRequest)
                Return licensedRequest
            Case "GETOPTIONCHAIN"
                defaultRequest.WithArgument("method", "getOptionChain")
                Dim cachingRequest As IDataSellerRequest = defaultRequest
                Dim validatingRequest As IDataSellerRequest = New ValidateGetOptionChainRequestDecorator(cachingRequest)
                Dim licensedRequest As IDataSellerRequest = New LicenseVerificationRequestDecorator(validatingRequest)
                Return licensedRequest
            Case "GETOPTIONQUOTES"
                defaultRequest.WithArgument("method", "getOptionQuotes")
                Dim cachingRequest As IDataSellerRequest = defaultRequest
                Dim validatingRequest As IDataSellerRequest = New ValidateGetOptionQuotesRequestDecorator(cachingRequest)
                Dim licensedRequest As IDataSellerRequest = New LicenseVerificationRequestDecorator(validatingRequest)
                Return licensedRequest
            Case "GETOPTIONS"
                defaultRequest.WithArgument("method", "getOptions")
                Dim cachingRequest As IDataSellerRequest = defaultRequest
                Dim validatingRequest As IDataSellerRequest = New ValidateGetOptionsRequestDecorator(cachingRequest)
                Dim licensedRequest As IDataSellerRequest = New LicenseVerificationRequestDecorator(validatingRequest)
                Return licensedRequest

            ' HELP has no license decorator, so it answers even when AddinModule.CurrentInstance
            ' is not set.
            Case "HELP"
                Return New QuoteMediaHelpRequest(_dataSeller)

            ' Unknown names are sent with the caller's spelling and without a whitelist, so any
            ' argument name is accepted. A name missing from DataSeller.Functions fails only when
            ' GetData runs.
            Case Else
                defaultRequest.WithArgument("method", functionName)
                Dim cachingRequest As IDataSellerRequest = defaultRequest
                Dim licensedRequest As IDataSellerRequest = New LicenseVerificationRequestDecorator(cachingRequest)
                Return licensedRequest
        End Select

    End Function

End Class
