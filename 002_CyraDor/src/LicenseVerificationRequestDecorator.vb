' Wraps another request so that data is fetched only while AddinModule.CurrentInstance is set.
' Arguments pass straight through, and the check runs on every GetData call, throwing
' NotLicensedException before the inner request is touched.
Imports System.Data
Imports Pelteren.Common

''' <summary>
''' QuoteMedia license verification
''' </summary>
Public Class LicenseVerificationRequestDecorator
    Implements IDataSellerRequest

    Private ReadOnly _originalRequest As IDataSellerRequest

    Public Sub New(ByRef originalRequest As IDataSellerRequest)

        _originalRequest = originalRequest

    End Sub

    Public Sub WithArgument(argumentName As String, value As String) Implements IDataSellerRequest.WithArgument

        _originalRequest.WithArgument(argumentName, value)

    End Sub

    Public Function GetData() As DataTable Implements IDataSellerRequest.GetData

        ThrowIfNotLicensed()
        Return _originalRequest.GetData()

    End Function

    Private Sub ThrowIfNotLicensed()

        If AddinModule.CurrentInstance Is Nothing Then
            Throw New NotLicensedException("error")
        End If

    End Sub

End Class
