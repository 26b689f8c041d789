' Serves live worksheet values through Excel's RTD mechanism. Three topics are told apart by their
' first string (RealTime, RealTimeTech, RealTimeIndicator), and the other strings are wildcards.
' RealTime cells read the shared publicvars.QuoteMedia service and its cache, RealTimeTech cells
' ask genericitems, and RealTimeIndicator cells build an indicator through IndicatorContainer.
' Numeric-looking results become Double, and Option Strict Off lets the code assign topic strings
' straight to Integer variables.
Option Strict Off
Option Explicit On

Imports AddinExpress.RTD
Imports AddinExpress.MSO
Imports System.Runtime.CompilerServices
Imports System.Net.WebSockets

<Runtime.InteropServices.ProgId("CyraDor.quotestrtd")>
<Runtime.InteropServices.Guid("0e89b8ad-83b4-465a-b2c1-4202caeba7e4")>
Public Class quotestrtd
    Inherits AddinExpress.RTD.ADXRTDServerModule

    Private components As System.ComponentModel.IContainer

#Region " ADX RTD Topic Start "

    Private WithEvents AdxrtdTopic1 As AddinExpress.RTD.ADXRTDTopic
    Private WithEvents AdxrtdTopic2 As AddinExpress.RTD.ADXRTDTopic
    Private WithEvents TechnicalIndicatorAdxrtdTopic As AddinExpress.RTD.ADXRTDTopic

#End Region

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base module dispose even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region " RTD Technical Indicators "

    ''' <summary>
    ''' CyraDor function 
    ''' </summary>
    ''' <returns></returns>
    Private Function AdxrtdTopic1_RefreshData(sender As Object) As Object Handles AdxrtdTopic1.RefreshData
        ' The strings after the topic name are symbol, metric and a data seller code.
        Dim adxTopic As ADXRTDTopic = TryCast(sender, ADXRTDTopic)

        ' An unset Date has year 1, so this applies only once a message time has been recorded.
        ' For example, a last message at 10:00:00 and a refresh at 10:05:01 give 301 seconds,
        ' which is over the limit.
        If (publicvars.qmTimeOfLastMessage.Year > 1 And (Date.Now() - publicvars.qmTimeOfLastMessage).TotalSeconds > 300) Then
            Call AddinModule.CurrentInstance.RefreshAllVBA()
            Return "Connection Lost"

        End If

        ' Gather Input Parameters
        Dim symbol As String = adxTopic.String02.ToUpper()
        Dim metric As String = adxTopic.String03.ToUpper()
        ' A fourth argument that is not numeric leaves sellerCode as Nothing, so no data is
        ' fetched below.
        Dim sellerCode As Integer? = If(IsNumeric(adxTopic.String04), adxTopic.String04, Nothing)
        ' Stays Nothing unless the seller code is QuoteMedia; comparing a Nothing sellerCode
        ' yields Nothing, which the If treats as false.
        Dim result As Object

        If sellerCode = DataSellerCode.QuoteMedia Then
            ' Gather Output Data
            result = GetQuoteMediaData(symbol, metric)
        End If

        ' Return Output
        If IsNumeric(result) Then
            ' Text such as "12.5" is returned as a Double so Excel can calculate with it; Nothing
            ' passes through unchanged.
            Return CDbl(result)
        Else
            Return result
        End If
    End Function

    ''' <summary>
    ''' Helper function 
    ''' </summary>
    ''' <param name="symbol">ticker code</param>
    ''' <param name="metric">metric name</param>
    ''' <returns>metric value</returns>
    Private Function GetQuoteMediaData(symbol As String, metric As String) As Object
        If publicvars.QuoteMedia Is Nothing Then
            Return "QuoteMedia service is down"
        End If

        ' The status is read before SubmitRequest, which runs on every refresh, so this refresh is
        ' judged by the symbol's state before the new request.
        Dim symbolStatus As SymbolStatus = publicvars.QuoteMedia.GetRtdSymbolStatus(symbol)

        publicvars.QuoteMedia.SubmitRequest(symbol)

        ' During a bulk refresh the status is ignored, and the cell shows Please Refresh until the
        ' cache holds the metric.
        If publicvars.QuoteMedia.IsRefreshingRTDSymbols Then
            Dim metricValue = publicvars.QuoteMedia.RTDCacheGet(symbol, metric)
            If (metricValue Is Nothing) Then
                metricValue = "Please Refresh"
            End If
            Return metricValue
        End If

        Select Case symbolStatus
            Case SymbolStatus.Invalid
                Return "NA"
            Case SymbolStatus.Online
                Dim metricValue = publicvars.QuoteMedia.RTDCacheGet(symbol, metric)
                If (metricValue Is Nothing) Then
                    metricValue = "NA"
                End If
                Return metricValue
            Case SymbolStatus.Rejected
                Return "Symbols limit is exceeded"
            Case SymbolStatus.Offline
                Dim metricValue = publicvars.QuoteMedia.RTDCacheGet(symbol, metric)
                If (metricValue Is Nothing) Then
                    metricValue = "Please Refresh"
                End If
                Return metricValue
        End Select

        ' A status not matched above returns the cached value as is, which may be Nothing.
        Return publicvars.QuoteMedia.RTDCacheGet(symbol, metric)
    End Function

    ''' <summary>
    ''' CyraDor Indicator function
    ''' </summary>
    ''' <returns></returns>
    Private Function AdxrtdTopic2_RefreshData(sender As Object) As Object Handles AdxrtdTopic2.RefreshData
        Dim adxTopic As ADXRTDTopic = TryCast(sender, ADXRTDTopic)

        ' Gather Input Parameters
        Dim symbol As String = adxTopic.String02.ToUpper()
        Dim indicatorCode As String = adxTopic.String03.ToUpper()
        Dim period As String = adxTopic.String04.ToUpper()

        ' CInt throws on a non-numeric period and rounds halves to even, so "2.5" becomes 2 and
        ' "3.5" becomes 4; any exception is shown in a message box, and the cell reads check.
        Try
            ' Gather Output Data
            Dim result As Object = genericitems.IndicatorValue(symbol, indicatorCode, CInt(period))

            ' Return Output
            If IsNumeric(result) Then
                Return CDbl(result)
            Else
                Return result
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return "check"
    End Function

    Private Sub AdxrtdTopic2_Connect(sender As Object, e As EventArgs)

    End Sub

    Private Function TechnicalIndicatorAdxrtdTopic_RefreshData(sender As Object) As Object Handles TechnicalIndicatorAdxrtdTopic.RefreshData
        ' The strings are the indicator name, the period, and three parameters passed together to
        ' IndicatorContainer.
        Dim adxTopic As ADXRTDTopic = TryCast(sender, ADXRTDTopic)

        Dim indicatorName = adxTopic.String02
        ' The implicit conversion throws on non-numeric text, and no Try surrounds it.
        Dim period As Integer = adxTopic.String03
        Dim parameters = {adxTopic.String04, adxTopic.String05, adxTopic.String06}

        Dim indicator As IIndicator = IndicatorContainer.GetIndicator(indicatorName, parameters)

        If indicator Is Nothing Then
            Return "NA"
        End If

        Dim result As Object = indicator.GetValue(period)
        If IsNumeric(result) Then
            Return CDbl(result)
        Else
            Return result
        End If
    End Function

    ''' <summary>
    ''' When there is no inner exception, its message and stack trace render as blanks in the text.
    ''' </summary>
    Private Sub marketXLSrtd_OnError(ByVal e As AddinExpress.RTD.ADXErrorEventArgs) Handles Me.OnError
        MsgBox(String.Format("{0}{1}{2}{3}{4}", e.ADXError.Message, Environment.NewLine, e.ADXError.InnerException?.Message, Environment.NewLine, e.ADXError.InnerException?.StackTrace))
        e.Handled = True
    End Sub


#End Region

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.AdxrtdTopic1 = New AddinExpress.RTD.ADXRTDTopic(Me.components)
        Me.AdxrtdTopic2 = New AddinExpress.RTD.ADXRTDTopic(Me.components)
        Me.TechnicalIndicatorAdxrtdTopic = New AddinExpress.RTD.ADXRTDTopic(Me.components)
        '
        'AdxrtdTopic1
        '
        Me.AdxrtdTopic1.String01 = "RealTime"
        Me.AdxrtdTopic1.String02 = "*"
        Me.AdxrtdTopic1.String03 = "*"
        Me.AdxrtdTopic1.String04 = "*"
        Me.AdxrtdTopic1.Tag = ""
        '
        'AdxrtdTopic2
        '
        Me.AdxrtdTopic2.String01 = "RealTimeTech"
        Me.AdxrtdTopic2.String02 = "*"
        Me.AdxrtdTopic2.String03 = "*"
        Me.AdxrtdTopic2.String04 = "*"
        Me.AdxrtdTopic2.Tag = ""
        '
        'TechnicalIndicatorAdxrtdTopic
        '
        Me.TechnicalIndicatorAdxrtdTopic.String01 = "RealTimeIndicator"
        Me.TechnicalIndicatorAdxrtdTopic.String02 = "*"
        Me.TechnicalIndicatorAdxrtdTopic.String03 = "*"
        Me.TechnicalIndicatorAdxrtdTopic.String04 = "*"
        Me.TechnicalIndicatorAdxrtdTopic.String05 = "*"
        Me.TechnicalIndicatorAdxrtdTopic.String06 = "*"
        Me.TechnicalIndicatorAdxrtdTopic.Tag = ""
        '
        'quotestrtd
        '
        Me.Interval = 10

    End Sub

    ''' <summary>
    ''' Set up container of components
    ''' </summary>
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        ' Creates the container on demand, so callers get one even before InitializeComponent has
        ' run.
        If Me.components Is Nothing Then
            Me.components = New System.ComponentModel.Container()
        End If
        Return Me.components
    End Function

    <System.Runtime.InteropServices.ComRegisterFunctionAttribute()>
    Public Shared Sub RTDServerRegister(ByVal t As Type)
        AddinExpress.RTD.ADXRTDServerModule.ADXRTDServerRegister(t)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunctionAttribute()>
    Public Shared Sub RTDServerUnregister(ByVal t As Type)
        AddinExpress.RTD.ADXRTDServerModule.ADXRTDServerUnregister(t)
    End Sub

    Public Shared ReadOnly Property CurrentInstance() As quotestrtd
        Get
            ' The base value is narrowed to quotestrtd implicitly, which Option Strict Off allows.
            Return AddinExpress.RTD.ADXRTDServerModule.CurrentInstance
        End Get
    End Property
End Class
