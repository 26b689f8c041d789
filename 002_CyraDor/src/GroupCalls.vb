' Batches data-service requests: callers queue route paths, then RunGroupCall splits the queue
' into groups of up to 100, posts each group concurrently as one JSON request to the GroupCall
' endpoint, and stores each returned key/value pair in publicvars.mycache. The wait list is shared
' module state that RunGroupCall clears after every batching attempt, even a failed one. The
' remaining functions build endpoint URLs with the encoded user name and hand the request to
' WebRequestHelper.
Imports System.IO
Imports System.Web
Imports System.Collections.Concurrent
Imports Newtonsoft.Json
Imports Pelteren.Common

Module GroupCalls

    ''' <summary>
    ''' Holds request paths with the fixed host prefix removed; ApiCallWaitlistAdd skips any path
    ''' already present.
    ''' </summary>
    Public APICallWaitList As List(Of String) = New List(Of String)()
    Private _GroupCallLock As New Object

    ''' <summary>
    ''' Any exception here is swallowed, so a failed add leaves the URL unqueued and unlogged.
    ''' </summary>
    Sub ApiCallWaitlistAdd(url As String)
        Try
            XLLModule.XLLContainer.ShortURL(url)
            If (APICallWaitList.Contains(GetApiUrl(url))) Then Exit Sub
            APICallWaitList.Add(GetApiUrl(url))
        Catch ex As Exception

        End Try

    End Sub

    Private Function GetApiUrl(fullUrl As String)
        Return fullUrl.Replace("http://ds.dataservice.example/", "")
    End Function

    ''' <summary>
    ''' Removes the configured API base, itself stripped of the host prefix, so cache keys are the
    ''' bare route relative to that base.
    ''' </summary>
    Private Function GetCacheUrlFromApiUrl(apiUrl As String)
        Return apiUrl.Replace(GetApiUrl(publicvars.mainurlforapisetting), "")
    End Function

    Function RunGroupCall() As Boolean
        'Run Groupcall when we have calls
        'Store results in cache with url as key and csv as value

        Dim calls = APICallWaitList.ToList().Where(Function(x) Not String.IsNullOrEmpty(x)).ToList()

        Dim totalCallCount = calls.Count()

        If calls Is Nothing Then
            Return False
        End If

        ' A wait list holding only empty entries returns True here, before the Try, so it is not
        ' cleared.
        If calls.Count() < 1 Then
            Return True
        End If


        Try
            Dim groupsize As Integer = 100

            Dim allGroups = New List(Of List(Of String))()

            'Divide the calls into smaller groups
            If totalCallCount <= groupsize Then

                allGroups.Add(calls)
            Else
                ' Example: 250 calls give starts 0, 100 and 200, with counts Min(100, 249, 250) =
                ' 100, then 100, then Min(100, 249, 50) = 50.
                For groupStart = 0 To totalCallCount Step groupsize
                    allGroups.Add(calls.GetRange(groupStart, Math.Min(Math.Min(groupsize, totalCallCount - 1), totalCallCount - groupStart)))
                Next
            End If

            'Tell the cache we are about to store a large amount of data so it should
            'adjust as needed
            ExtendedMemoryCache.ExtraCacheSeconds = CInt(allGroups.Count() * 1.5)
            ' Three groups set the extra cache time above to CInt(4.5) = 4 seconds, because Visual
            ' Basic rounds halves to even; the Finally block resets it to 0.
            GetGroupCallDataAndStoreToCache(allGroups)
            Return True
        Catch ex As Exception
            ' A failure in any group, wrapped by Parallel.ForEach in an AggregateException, lands
            ' here; nothing from the run is cached, because caching starts only after every group
            ' finishes.
            Logging.LogMessageToFile(ex)
            Return False
        Finally
            APICallWaitList.Clear()
            ExtendedMemoryCache.ExtraCacheSeconds = 0
        End Try
    End Function


    Private Sub GetGroupCallDataAndStoreToCache(calls As List(Of List(Of String)))
        Dim queueResults = New ConcurrentQueue(Of List(Of Dictionary(Of String, String)))()
        ' Each group is posted in parallel, and the concurrent queue gathers the results; caching
        ' then runs on this thread.
        Parallel.ForEach(calls, Sub(x)
                                    queueResults.Enqueue(GetGroupCallData(x))
                                End Sub)

        'cache results
        For Each batches In queueResults
            For Each batch In batches
                For Each answer In batch
                    ' The service's key for each answer is reduced to the relative route before it
                    ' becomes the cache key.
                    publicvars.mycache.Add(GetCacheUrlFromApiUrl(answer.Key), answer.Value, True)
                Next
            Next

        Next

    End Sub

    Private Function GetGroupCallData(callUrls As List(Of String)) As List(Of Dictionary(Of String, String))
        Dim packets As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))()

        ' The body has the form {"routes": [...]} and lists every path in this group.
        packets("routes") = callUrls
        Dim postJson = JsonConvert.SerializeObject(packets) 'use JSON serializer for the posting data

        ' ContentLength below must equal this byte count, so the body is encoded once and the same
        ' bytes are used for both.
        Dim byteArray = System.Text.Encoding.Default.GetBytes(postJson)

        ' This sets the protocol for the whole process, not just this request.
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        Dim request As Net.HttpWebRequest = CType(Net.WebRequest.Create(String.Format("{0}GroupCall/{1}", publicvars.mainurlforapisetting, publicvars.MarketXLSEncryptedUsername)), Net.HttpWebRequest)
        request.Method = "POST"
        request.ContentType = "application/json"
        request.ContentLength = byteArray.Length
        request.Timeout = 120000

        Using dataStream = request.GetRequestStream()
            dataStream.Write(byteArray, 0, byteArray.Length)
        End Using

        Dim response As Net.WebResponse = request.GetResponse()
        Dim resultJson As String
        Using reader = New System.IO.StreamReader(response.GetResponseStream())
            resultJson = reader.ReadToEnd()
        End Using

        Dim result As Dictionary(Of String, List(Of Dictionary(Of String, String))) = JsonConvert.DeserializeObject(Of Dictionary(Of String, List(Of Dictionary(Of String, String))))(resultJson)


        ' A reply without a response key gives an empty list, so that group caches nothing instead
        ' of failing.
        If Not result.ContainsKey("response") Then
            Return New List(Of Dictionary(Of String, String))
        End If

        Return result("response")
    End Function

    Public Function PostAndGetValue(Of T)(endPoint As String, ByRef data As Object) As T
        ' The endpoint is encoded as one segment, so any slash or query text in it is escaped
        ' instead of being read as path structure.
        Dim fullUrl = $"{publicvars.mainurlforapisetting}{HttpUtility.UrlEncode(endPoint)}?u={publicvars.MarketXLSEncryptedUsername}"
        Return WebRequestHelper.PostAndGetValue(Of T)(fullUrl, data)
    End Function

    Public Function PostAndGetDataTable(endPoint As String, ByRef data As Object) As DataTable
        Dim fullUrl = $"{publicvars.mainurlforapisetting}{HttpUtility.UrlEncode(endPoint)}?u={publicvars.MarketXLSEncryptedUsername}"
        Return WebRequestHelper.PostAndGetData(fullUrl, data, DefaultSerializers.CsvSerializer)
    End Function

    Public Function PostAndGetStream(endPoint As String, ByRef data As Object) As Stream
        Dim fullUrl = $"{publicvars.mainurlforapisetting}{HttpUtility.UrlEncode(endPoint)}?u={publicvars.MarketXLSEncryptedUsername}"
        Return WebRequestHelper.PostAndGetStream(fullUrl, data)
    End Function

    Public Function GetStream(endPoint As String) As Stream
        Dim fullUrl = $"{publicvars.mainurlforapisetting}{HttpUtility.UrlEncode(endPoint)}?u={publicvars.MarketXLSEncryptedUsername}"
        Return WebRequestHelper.GetStream(fullUrl)
    End Function

    Public Function parsePostResponse(ByVal response As System.Net.WebResponse)
        Dim resultJson As String
        Using reader = New System.IO.StreamReader(response.GetResponseStream())
            resultJson = reader.ReadToEnd()
        End Using

        Return resultJson

    End Function
End Module
