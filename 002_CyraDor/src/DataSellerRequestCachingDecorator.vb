Imports System.Collections.Generic
Imports System.Data
''' <summary>
''' Records each argument and passes it on to the wrapped request unchanged. GetData is
''' forwarded as is.
''' </summary>
Public Class DataSellerRequestCachingDecorator
    Implements IDataSellerRequest

    Private ReadOnly _originalRequest As IDataSellerRequest

    'Knowing exact arguments name is important as we will cache data based on the name/value arguments pair 
    Private _arguments As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

    Public Sub New(ByRef originalRequest As IDataSellerRequest)

        _originalRequest = originalRequest

    End Sub

    Public Sub WithArgument(argumentName As String, value As String) Implements IDataSellerRequest.WithArgument

        ' Add throws ArgumentException on a duplicate name (ignoring case) before the argument
        ' reaches the wrapped request.
        _arguments.Add(argumentName, value)
        _originalRequest.WithArgument(argumentName, value)

    End Sub

    Public Function GetData() As DataTable Implements IDataSellerRequest.GetData

        Return _originalRequest.GetData()

    End Function

End Class
