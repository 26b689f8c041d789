' Runs one QuoteMedia XML API call and flattens the reply into a DataTable. Arguments gathered by
' WithArgument, "method" included, become the query string. GetData looks that method up among the
' DataSeller functions, downloads the reply with the provider's current sid, turns a fault string
' into an exception and parses the nodes the function names. When the reply carries a "nextpage"
' attribute, a fresh request with the same collaborators and arguments fetches the next page, and
' its rows are merged in; this repeats until no page is announced. The cancellation token is
' checked before and after each download, and a cancelled page returns an empty table.
Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports System.Net
Imports System.Web
Imports System.Xml
Imports Pelteren.Common

''' <summary>
''' Default request - used as a wrapper around original QuoteMedia web request
''' </summary>
Public Class DefaultQuoteMediaRequest
    Implements IDataSellerRequest

    Private ReadOnly _dataSeller As DataSeller
    Private ReadOnly _authenticationProvider As IAuthenticationProvider
    Private ReadOnly _applicationOptions As IApplicationOptions
    Private ReadOnly _progressReporter As IProgressReporter
    Private ReadOnly _cancellationToken As Threading.CancellationToken

    ''' <summary>
    ''' Names are unique ignoring case, so adding "Symbol" after "symbol" makes Add throw instead of
    ''' overwriting. Insertion order is the order used in the URL and when arguments are copied to
    ''' the next page.
    ''' </summary>
    Private _arguments As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

    Public Sub New(ByRef dataSeller As DataSeller, ByRef authenticationProvider As IAuthenticationProvider, ByRef applicationOptions As IApplicationOptions, ByRef progressReporter As IProgressReporter, ByRef cancellationToken As Threading.CancellationToken)

        _dataSeller = dataSeller
        _authenticationProvider = authenticationProvider
        _applicationOptions = applicationOptions
        _progressReporter = progressReporter
        _cancellationToken = cancellationToken

    End Sub

    Public Sub WithArgument(argumentName As String, value As String) Implements IDataSellerRequest.WithArgument

        _arguments.Add(argumentName, value)

    End Sub

    Public Function GetData() As DataTable Implements IDataSellerRequest.GetData

        ' On cancellation an empty table comes back. During paging that empty table is merged into
        ' the previous page, so rows already fetched are kept and no further pages are requested.
        If _cancellationToken.IsCancellationRequested Then
            Return New DataTable
        End If

        Dim method = _arguments("method")

        ' The indexer above throws when no "method" was added. Names match ignoring case, and the
        ' URL path is built from the stored function name rather than the caller's spelling; First
        ' throws if no function matches.
        Dim dataSellerFunction = _dataSeller.Functions.Where(Function(x) x.Name.ToUpper() = method.ToUpper()).First

        Dim requestUrl = GetRequestUrl(dataSellerFunction.Name)
        _progressReporter.Init($"Processing {dataSellerFunction.Name} request")
        _progressReporter.SetProgress(0)

        Dim response = WebRequestHelper.GetString(requestUrl)

        If _cancellationToken.IsCancellationRequested Then
            Return New DataTable
        End If
        _progressReporter.SetProgress(0)

        Dim xmlDocument = New XmlDocument()
        xmlDocument.LoadXml(response)

        ' A fault element aborts the whole call with a status-500 WebRequestException carrying the
        ' first fault's text, before any parsing or paging happens.
        Dim errorNodes = xmlDocument.SelectNodes("/results/error/faultstring")
        If errorNodes IsNot Nothing AndAlso errorNodes.Count > 0 Then
            Throw New WebRequestException(HttpStatusCode.InternalServerError, errorNodes(0).FirstChild.Value)
        End If

        Dim result As DataTable = ParseResponse(xmlDocument, dataSellerFunction)

        Dim resultNode = xmlDocument.SelectSingleNode("/results")

        If resultNode IsNot Nothing AndAlso resultNode.Attributes("nextpage") IsNot Nothing Then
            ' Get the next page right away
            Dim nextPageRequest As New DefaultQuoteMediaRequest(_dataSeller, _authenticationProvider, _applicationOptions,
                                                                _progressReporter, _cancellationToken)
            ' An explicit "page" of "2" gives 3, and without one the reply's pagenumber, e.g. "1",
            ' gives 2. Arguments are copied in order with only "page" replaced, and "page" is
            ' appended afterwards if it was missing.
            Dim pageNumber As Integer
            If _arguments.ContainsKey("page") Then
                pageNumber = Integer.Parse(_arguments("page")) + 1
            Else
                pageNumber = resultNode.Attributes("pagenumber").Value + 1
            End If

            For Each argument As KeyValuePair(Of String, String) In _arguments
                If argument.Key.Equals("page", StringComparison.InvariantCultureIgnoreCase) Then
                    nextPageRequest.WithArgument("page", pageNumber.ToString())
                Else
                    nextPageRequest.WithArgument(argument.Key, argument.Value)
                End If
            Next

            If Not _arguments.ContainsKey("page") Then
                nextPageRequest.WithArgument("page", pageNumber.ToString())
            End If

            ' Each further page nests one more GetData call, and Init and Done on the progress
            ' reporter run for every page. Merge appends the rows because the parsed table never
            ' gets a primary key.
            Dim nextPageDataTable = nextPageRequest.GetData()
            result.Merge(nextPageDataTable)
        End If

        _progressReporter.Done()

        Return result

    End Function

    Private Function GetRequestUrl(method As String) As String

        Dim args = String.Empty
        ' Arguments go into the URL in dictionary order, "method" included, each value URL-encoded.
        ' For example: ...getHistory.xml?webmasterId=W&sid=S&method=getHistory&symbol=X
        For Each argument As KeyValuePair(Of String, String) In _arguments
            args += $"&{argument.Key}={HttpUtility.UrlEncode(argument.Value)}"
        Next

        Dim sid = _authenticationProvider.GetSid()

        Return $"{_applicationOptions.QuoteMediaApiUrl}{method}.xml?webmasterId={_applicationOptions.QuoteMediaWebMasterId}&sid={sid}{args}"

    End Function

    ''' <summary>
    ''' RelevantNodes holds XPath expressions. Each match of the first one becomes a new row, and
    ''' the nth match of any later expression writes into existing row n, which must already exist.
    ''' A column is created the first time it is seen, with the type of the value
    ''' ConvertToAppropriateType returns, and that type is then fixed for the rest of the table.
    ''' </summary>
    Private Function ParseResponse(ByRef xmlResponse As XmlDocument, ByRef func As DataSellerFunction) As DataTable

        Dim xmlRows = func.RelevantNodes

        Dim resultTable As New DataTable

        Dim counter = 0
        While counter < xmlRows.Length
            Dim currentMainXmlRowStr As String = xmlRows(counter)
            Dim xmlNodeRows = xmlResponse.SelectNodes(currentMainXmlRowStr)
            Dim matchIndex As Integer = 0
            Dim currentDatatableRow As DataRow
            For Each xmlNode As XmlNode In xmlNodeRows
                If currentMainXmlRowStr = func.RelevantNodes(0) Then
                    currentDatatableRow = resultTable.NewRow()
                End If

                For Each attributeName In func.RelevantAttributes
                    ' Attributes are looked up on the node and then on its parent, so a value held
                    ' on a wrapping element repeats on each row beneath it. For later expressions
                    ' only the column is added, not the value.
                    Dim attribute = xmlNode.Attributes(attributeName)
                    If attribute Is Nothing Then
                        attribute = xmlNode.ParentNode.Attributes(attributeName)
                    End If
                    If attribute IsNot Nothing Then
                        Dim columnName = attribute.Name
                        Dim columnValue = GeneralFunctions.ConvertToAppropriateType(attribute.Value)
                        If Not resultTable.Columns.Contains(columnName) Then
                            resultTable.Columns.Add(columnName, columnValue.GetType())
                        End If

                        If currentMainXmlRowStr = func.RelevantNodes(0) Then
                            currentDatatableRow(columnName) = columnValue
                        End If
                    End If
                Next

                ' Each child becomes a column. The loop follows first children until one has a
                ' value, so <a><b>5</b></a> yields column "a" = 5, and a bare text child takes the
                ' row node's own name.
                For Each xmlSubNode As XmlNode In xmlNode.ChildNodes
                    Dim xmlSubNodeValueNode = xmlSubNode
                    While xmlSubNodeValueNode.Value Is Nothing AndAlso xmlSubNodeValueNode.HasChildNodes
                        xmlSubNodeValueNode = xmlSubNodeValueNode.FirstChild
                    End While

                    Dim columnName = If(xmlSubNode.Name = "#text", xmlNode.Name, xmlSubNode.Name)
                    Dim columnValue = GeneralFunctions.ConvertToAppropriateType(xmlSubNodeValueNode.Value)
                    If Not resultTable.Columns.Contains(columnName) Then
                        resultTable.Columns.Add(columnName, columnValue.GetType())
                    End If
                    If currentMainXmlRowStr = func.RelevantNodes(0) Then
                        currentDatatableRow(columnName) = columnValue
                    Else
                        resultTable.Rows(matchIndex)(columnName) = columnValue
                    End If
                Next
                matchIndex += 1
                If currentMainXmlRowStr = func.RelevantNodes(0) Then
                    resultTable.Rows.Add(currentDatatableRow)
                End If
            Next
            counter = counter + 1
        End While


        Return resultTable
    End Function

End Class
