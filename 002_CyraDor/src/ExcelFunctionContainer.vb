''' <summary>
''' Tracks, for each calling worksheet cell and function name, whether that call still needs user
''' approval, in a dictionary shared by the whole module. Both public methods ask the add-in for the
''' caller cell and build an uppercase key from its A1 address and the function name. A pair counts
''' as needing approval until SetApprovalStatus stores another value.
''' </summary>
Public Module ExcelFunctionContainer

    Private _functions As New Dictionary(Of String, Boolean)

    Public Function NeedUserApproval(functionName As String) As Boolean
        Dim xlApp As Microsoft.Office.Interop.Excel._Application = AddinModule.CurrentInstance.ExcelApp
        Try
            Dim reference As AddinExpress.MSO.ADXExcelRef = TryCast(AddinExpress.MSO.ADXXLLModule.CurrentInstance.CallWorksheetFunction(AddinExpress.MSO.ADXExcelWorksheetFunction.Caller), AddinExpress.MSO.ADXExcelRef)
            Dim cellAddress As String = reference.ConvertToA1Style()

            Dim key As String = GetKey(cellAddress, functionName)
            If _functions.ContainsKey(key) Then
                Return _functions(key)
            End If

            ' The first call for a pair records True, so later calls keep answering True until the
            ' status is changed.
            _functions.Add(key, True)
            Return True
        Catch ex As Exception
            ' Any failure answers False, including a call made outside a worksheet function, where
            ' Caller gives no cell reference.
            Return False
        End Try
    End Function

    Public Sub SetApprovalStatus(functionName As String, needApproval As Boolean)
        Dim xlApp As Microsoft.Office.Interop.Excel._Application = AddinModule.CurrentInstance.ExcelApp
        Try
            Dim reference As AddinExpress.MSO.ADXExcelRef = TryCast(AddinExpress.MSO.ADXXLLModule.CurrentInstance.CallWorksheetFunction(AddinExpress.MSO.ADXExcelWorksheetFunction.Caller), AddinExpress.MSO.ADXExcelRef)
            Dim cellAddress As String = reference.ConvertToA1Style()

            Dim key As String = GetKey(cellAddress, functionName)

            If _functions.ContainsKey(key) Then
                _functions(key) = needApproval
            Else
                _functions.Add(key, needApproval)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Function GetKey(address As String, functionName As String) As String
        ' For example, address A1 and function myFunc give A1_MYFUNC, so keys ignore case.
        Return String.Format("{0}_{1}", address, functionName).ToUpper
    End Function

End Module
