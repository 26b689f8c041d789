' Defines the shared base for market data sellers that feed an Excel add-in. Subclasses supply
' identity, endpoints, function definitions and the list and group-call logic, while this class
' provides the common helpers. Tabular results go from a DataTable either into a 2D object array
' for cells, with a time column reformatted and nulls turned into Excel error values, or into a
' client-side ADO recordset. JSON replies are searched recursively for properties named by a
' DataSellerFunction. Cached values are keyed by Prefix, symbol and metric, and APICallWaitList
' collects symbols per metric until APICallWaitListReset discards them.
Imports Newtonsoft.Json.Linq
Imports System.Reflection
Imports System.Runtime.Caching
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports MarketXls.Utilities
Imports Excel = Microsoft.Office.Interop.Excel

Public MustInherit Class DataSeller
    Public MustOverride Property Code As Integer
    Public MustOverride Property Name As String
    Public MustOverride Property Prefix As String
    Public MustOverride Property ApiUrl As String
    Public MustOverride Property AuthUrl As String
    Public MustOverride Property MaxSymbolsPerCall As Integer
    Public MustOverride Property Functions As DataSellerFunction()
    Public MustOverride ReadOnly Property IsActive As Boolean
    Public MustOverride Function RunGroupCall() As Boolean
    Public MustOverride Function GetList(Method As String, ParamArray Args() As String) As DataTable
    Public Property ExpectingCacheValue As Boolean
    ''' <summary>
    ''' Maps each metric to the distinct symbols waiting for it; it is filled by APICallWaitListAdd
    ''' and replaced, not cleared, by APICallWaitListReset.
    ''' </summary>
    Public APICallWaitList As New Dictionary(Of String, List(Of String))

#Region "Generic Functions"
    ''' <summary>
    ''' Copies a DataTable into an Object(,) indexed by row and then column, ready to write to
    ''' cells. Values in column timecol go through datetimevalue, so a timecol outside the column
    ''' range leaves every column as it is. DBNull cells become the xlErrNull error value. The table
    ''' itself is not modified.
    ''' </summary>
    Private Function ConvertDataTableToArray(ByRef data As DataTable, timecol As Integer) As Object(,)
        Dim ReturnArray(data.Rows.Count, data.Columns.Count - 1) As Object

        ' One error wrapper is created up front and shared by every null cell.
        Dim Errval As Object = CVErr(ADXxlCVError.xlErrNull)

        For i As Integer = 0 To data.Rows.Count - 1
            Dim row As DataRow = data.Rows(i)
            For j As Integer = 0 To data.Columns.Count - 1
                If j = timecol Then
                    ReturnArray(i, j) = datetimevalue(row(j).ToString)
                Else
                    ReturnArray(i, j) = If(IsDBNull(row(j)), Errval, row(j))
                End If
            Next
        Next

        Return ReturnArray
    End Function
    ''' <summary>
    ''' Replaces each Nothing element of a two-dimensional array with the xlErrNull error, so empty
    ''' slots show as an error rather than blank; the array is changed in place and also returned.
    ''' </summary>
    Private Function InsertValuesWhereEmpty(theArray As Array)
        For i As Integer = 0 To theArray.GetUpperBound(0)
            For j As Integer = 0 To theArray.GetUpperBound(1)
                If theArray(i, j) Is Nothing Then
                    theArray(i, j) = CVErr(ADXxlCVError.xlErrNull)
                End If
            Next
        Next

        Return theArray
    End Function
    ''' <summary>
    ''' Writes a 0-based 2D array into a block whose top-left cell is two rows below the top-left of
    ''' the current selection; rows and columns set the block size and should match the array's
    ''' dimensions.
    ''' </summary>
    Private Sub ArrayToSelection(arr As Object, rows As Integer, columns As Integer)
        Dim myarr(,) As Object = arr ' array is 0-based

        ' Get active cell starting coords
        Dim StartCell As Excel.Range = AddinModule.CurrentInstance.ExcelApp.Selection.Offset(2, 0)
        Dim EndCell As Excel.Range = StartCell.Offset(rows - 1, columns - 1)


        ' Set values for the entire range at once
        AddinModule.CurrentInstance.ExcelApp.Range(EndCell, StartCell).Value2 = myarr
        ' Explicit release frees the two Range wrappers now instead of waiting for garbage
        ' collection to drop the Excel references.
        Marshal.ReleaseComObject(EndCell)
        Marshal.ReleaseComObject(StartCell)
    End Sub
    ''' <summary>
    ''' Builds an Excel cell error: ErrorWrapper marshals to COM as an error code, formed by adding
    ''' the enum value to a fixed base.
    ''' </summary>
    Public Function CVErr(ByVal xlError As ADXxlCVError) As Object
        Return New ErrorWrapper(-2146828288 + CInt(xlError))
    End Function

    ''' <summary>
    ''' Normalizes a parseable date string to month/day/year with 24-hour time in the invariant
    ''' culture; parsing itself uses the current culture, and text that does not parse comes back
    ''' unchanged.
    ''' </summary>
    Public Function datetimevalue(datetimestring As String) As Object
        Dim myDate As Date
        If Date.TryParse(datetimestring, myDate) = True Then
            Return myDate.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
        Else
            Return datetimestring
        End If
    End Function
    ''' <summary>
    ''' Builds a disconnected ADO recordset with one field per DataTable column, in column order,
    ''' then copies every row. Fields must be appended before Open, and the client-side cursor lets
    ''' the recordset exist without a connection.
    ''' </summary>
    Public Function ConvertToRecordSet(ByVal inTable As System.Data.DataTable) As ADODB.Recordset
        ' Create a new ADO recordset and open a data reader to populate its Field objects
        Dim result As New ADODB.RecordsetClass
        result.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        With result
            With .Fields
                ' Create field objects
                Dim column As System.Data.DataColumn
                For Each column In inTable.Columns
                    ' Field type comes from TranslateType; columns that allow DBNull get nullable
                    ' fields so null values can be stored.
                    .Append(column.ColumnName, TranslateType(column.DataType), column.MaxLength, If(column.AllowDBNull, ADODB.FieldAttributeEnum.adFldIsNullable, ADODB.FieldAttributeEnum.adFldUnspecified))
                Next column
            End With

            ' Open recordset
            .Open(CursorType:=ADODB.CursorTypeEnum.adOpenForwardOnly, LockType:=ADODB.LockTypeEnum.adLockOptimistic, Options:=0)

            ' Store fields in recordset
            Dim dataRow As System.Data.DataRow
            For Each dataRow In inTable.Rows
                .AddNew()
                Dim ordinal As Integer = 0
                Dim upperBound As Integer = inTable.Columns.Count - 1
                ordinal = 0
                Do While ordinal <= upperBound
                    ' Values are copied by ordinal, which lines up because fields were appended in
                    ' the same column order.
                    .Fields(ordinal).Value = dataRow(ordinal)
                    ordinal += 1
                Loop
            Next dataRow
        End With

        Return result
    End Function
    ''' <summary>
    ''' Matches on the full .NET type name; Decimal maps to the ADO currency type, and every
    ''' unlisted type, String included, maps to adVarChar.
    ''' </summary>
    Private Shared Function TranslateType(ByVal columnDataType As System.Reflection.IReflect) As ADODB.DataTypeEnum
        ' Provide a translation between System data types and ADO data types
        Select Case columnDataType.UnderlyingSystemType.ToString()

            Case "System.Boolean"
                Return ADODB.DataTypeEnum.adBoolean

            Case "System.Byte"
                Return ADODB.DataTypeEnum.adUnsignedTinyInt

            Case "System.Char"
                Return ADODB.DataTypeEnum.adChar

            Case "System.DateTime"
                Return ADODB.DataTypeEnum.adDate

            Case "System.Decimal"
                Return ADODB.DataTypeEnum.adCurrency

            Case "System.Double"
                Return ADODB.DataTypeEnum.adDouble

            Case "System.Int16"
                Return ADODB.DataTypeEnum.adSmallInt

            Case "System.Int32"
                Return ADODB.DataTypeEnum.adInteger

            Case "System.Int64"
                Return ADODB.DataTypeEnum.adBigInt

            Case "System.SByte"
                Return ADODB.DataTypeEnum.adTinyInt

            Case "System.Single"
                Return ADODB.DataTypeEnum.adSingle

            Case "System.UInt16"
                Return ADODB.DataTypeEnum.adUnsignedSmallInt

            Case "System.UInt32"
                Return ADODB.DataTypeEnum.adUnsignedInt

            Case "System.UInt64"
                Return ADODB.DataTypeEnum.adUnsignedBigInt

            Case Else
                Return ADODB.DataTypeEnum.adVarChar

        End Select
    End Function
#End Region

#Region "Parsing Functions"
    ''' <summary>
    ''' Each path in RelevantNodes, such as "a/b", is first checked for existence. The first path
    ''' that resolves triggers one full scan of the object for property names in
    ''' RelevantAttributes. On any error this returns Nothing, not an empty array.
    ''' </summary>
    Public Function GetRelevantJProperties(jsonObj As JObject, func As DataSellerFunction) As JProperty()
        Try
            Dim result As New List(Of JProperty)
            For Each node In func.RelevantNodes
                ' Navigation is late-bound through Object so the indexer can be applied at each
                ' level; a missing key yields Nothing and ends the walk for that path.
                Dim nodeNavigate = CType(jsonObj, Object)
                For Each singlenode In node.Split("/"c)
                    nodeNavigate = nodeNavigate(singlenode)
                    If nodeNavigate Is Nothing Then
                        Exit For
                    End If
                Next
                If Not nodeNavigate Is Nothing Then
                    ' The scan starts from the root's top-level properties, not from the node the
                    ' path reached.
                    For Each currentNode In jsonObj.Children(Of JProperty).ToArray
                        GetRelevantJProperties(currentNode, func, result)
                    Next
                    Exit For
                End If
            Next

            Return result.ToArray
        Catch ex As Exception
            LogMessageToFile(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds the property when its name is listed in RelevantAttributes, then descends into its
    ''' value. The shared list is filled in place, so matches appear in walk order, and matches
    ''' nested under a matched property are added as well.
    ''' </summary>
    Private Sub GetRelevantJProperties(jsonObj As JProperty, func As DataSellerFunction, ByRef list As List(Of JProperty))
        If Not jsonObj.Name Is Nothing AndAlso func.RelevantAttributes.Contains(jsonObj.Name) Then list.Add(jsonObj)
        If jsonObj.Count > 0 Then
            For Each child In jsonObj.Children(Of JToken).ToArray
                GetRelevantJProperties(child, func, list)
            Next
            For Each child In jsonObj.Children(Of JProperty).ToArray
                GetRelevantJProperties(child, func, list)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Walks a value token: properties of an object go to the JProperty overload, and other
    ''' children, such as array items, are walked again by this overload.
    ''' </summary>
    Private Sub GetRelevantJProperties(jsonObj As JToken, func As DataSellerFunction, ByRef list As List(Of JProperty))
        If jsonObj.Count > 0 Then
            For Each child In jsonObj.Children(Of JProperty).ToArray
                GetRelevantJProperties(child, func, list)
            Next
            ' Property children were visited by the loop above; only the others (values, array
            ' items) are visited here, so each property is reached once.
            For Each child In jsonObj.Children(Of JToken).Where(Function(x) Not TypeOf x Is JProperty).ToArray
                GetRelevantJProperties(child, func, list)
            Next
        End If
    End Sub
#End Region

#Region "CacheFunctions"
    Public ReadOnly Property CacheKeyBase As String
        Get
            Return String.Format("DataSeller_{0}", Prefix)
        End Get
    End Property
    ''' <summary>
    ''' Delegates key building to mycache together with this seller's Prefix, so sellers with
    ''' different prefixes keep separate entries.
    ''' </summary>
    Private Function GetCacheKey(Symbol As String, Metric As String)
        Return mycache.GetDatasellerKey(Prefix, Symbol, Metric)
    End Function
    Public Sub AddToCache(Symbol As String, Metric As String, Value As Object)
        ' Symbol and metric are upper-cased both here and in GetFromCache, which makes lookups
        ' case-insensitive.
        mycache.Add(GetCacheKey(Symbol.ToUpper, Metric.ToUpper), Value, True)
    End Sub
    Public Overridable Function GetFromCache(Symbol As String, Metric As String) As Object
        Return ConvertToAppropriateType(mycache.GetCacheValue(GetCacheKey(Symbol.ToUpper, Metric.ToUpper)))
    End Function
    ''' <summary>
    ''' Removes entries whose key starts with "DATASELLER_" plus the upper-cased Prefix and returns
    ''' True, or logs the error and returns False. The test is a plain prefix match, so keys of a
    ''' seller whose Prefix begins with this one's also match.
    ''' </summary>
    Public Function ClearOwnCache()
        Try
            Dim removedCount As Short = 0
            Dim ownCacheCriteria As String = "DATASELLER_" + Prefix.ToUpper
            For Each item In From l In mycache Where l.Key.StartsWith(ownCacheCriteria)
                mycache.Remove(item.Key)
                removedCount += 1
            Next

            Debug.WriteLine(String.Format("Cleared {0} items from {1} cache.", removedCount, ownCacheCriteria))
            Return True
        Catch ex As Exception
            LogMessageToFile(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Records that a symbol needs a metric, creating the list when the key is absent or holds
    ''' Nothing. Repeats are ignored using case-sensitive comparison: adding AAA under PRICE twice
    ''' and then BBB leaves PRICE mapped to AAA and BBB.
    ''' </summary>
    Public Sub APICallWaitListAdd(symbol As String, Optional metric As String = "none")
        If APICallWaitList.ContainsKey(metric) = False OrElse APICallWaitList.Item(metric) Is Nothing Then APICallWaitList.Item(metric) = New List(Of String)
        If APICallWaitList.Item(metric).Contains(symbol) = False Then APICallWaitList.Item(metric).Add(symbol)
    End Sub
    Public Sub APICallWaitListReset()
        ' A new dictionary replaces the old one, so any reference obtained earlier still sees the
        ' previous contents.
        APICallWaitList = New Dictionary(Of String, List(Of String))
    End Sub

#End Region

    ''' <summary>
    ''' Uses the same parsing as datetimevalue but keeps only the date part and drops the time.
    ''' </summary>
    Public Function datetimevalueNew(datetimestring As String) As Object
        Dim myDate As Date
        If Date.TryParse(datetimestring, myDate) = True Then
            Return myDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Else
            Return datetimestring
        End If
    End Function
    Public Function ConvertSyntaxString(str As String) As String
        ' Applies the options conversion, then currencies, then international; each is an identity
        ' here, and subclasses override the ones their symbol syntax needs.
        Return ConvertInternationalString(ConvertCurrenciesString(ConvertOptionsString(str)))
    End Function
    Public Overridable Function ConvertCurrenciesString(currencies As String) As String
        Return currencies
    End Function
    Public Overridable Function ConvertOptionsString(options As String) As String
        Return options
    End Function
    Public Overridable Function ConvertInternationalString(international As String) As String
        Return international
    End Function
End Class
