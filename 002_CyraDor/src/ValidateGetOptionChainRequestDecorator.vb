Imports System.Data

''' <summary>
''' Accepts only the listed argument names, ignoring case. Anything else throws before reaching
''' the wrapped request.
''' </summary>
Public Class ValidateGetOptionChainRequestDecorator
    Implements IDataSellerRequest

    ''' <summary>
    ''' The wrapped request; each accepted argument and each GetData call is passed on to it, so
    ''' this decorator keeps no request state of its own.
    ''' </summary>
    Private ReadOnly _originalRequest As IDataSellerRequest

    ' General parameters
    Private _validArguments As String() = {"symbol", "excode", "expire", "callput", "money", "page", "symbolsPerPage", "expireMin",
                                           "expireMax", "strikeMin", "strikeMax", "inclZeroVol", "inclExpired", "timezone", "exclude", "webmasterId",
                                           "prettyPrint", "greeks"}

    ''' <summary>
    ''' The reference is copied into the field once, so reassigning the caller's variable afterwards
    ''' does not change which request is wrapped.
    ''' </summary>
    Public Sub New(ByRef originalRequest As IDataSellerRequest)

        _originalRequest = originalRequest

    End Sub

    Public Sub WithArgument(argumentName As String, value As String) Implements IDataSellerRequest.WithArgument

        Dim validArgumentName As String = GetValidArgumentName(argumentName)

        ' For an unlisted name FirstOrDefault returns Nothing, so the call throws and nothing is
        ' forwarded; the wrapped request is left as it was.
        If String.IsNullOrEmpty(validArgumentName) Then
            Throw New ArgumentException($"Argument {argumentName} is not valid.")
        End If

        ' Forwards the listed casing, for example "STRIKEMIN" becomes "strikeMin".
        _originalRequest.WithArgument(validArgumentName, value)

    End Sub

    ''' <summary>
    ''' GetData does no checking of its own; every argument reaching the wrapped request has already
    ''' passed WithArgument.
    ''' </summary>
    Public Function GetData() As DataTable Implements IDataSellerRequest.GetData

        Return _originalRequest.GetData()

    End Function

    Private Function GetValidArgumentName(name As String) As String

        ' Scans the list in order with an invariant-culture, case-insensitive comparison, so the
        ' result does not depend on the current culture; a Nothing name equals no entry and is
        ' rejected.
        Return _validArguments.FirstOrDefault(Function(x) x.Equals(name, StringComparison.InvariantCultureIgnoreCase))

    End Function

End Class
