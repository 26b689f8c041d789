Imports Microsoft.Office.Interop

''' <summary>
''' Shared helpers that validate worksheet ranges and convert their values to Double arrays.
''' </summary>
Public Class TechnicalCommonMethods


    '<summary>
    'Converts the OHLC data to double format
    '</summary>
    '<param name="data">Current instance of the OHLC data</param>
    '<returns>returns the double array</returns>
    Public Shared Function OHLCDoubleData(ByVal data As Object) As Array

        Dim objUI As Excel._Application = AddinModule.CurrentInstance.ExcelApp
        ' Sized from the lengths, so a 1-based range value array and a 0-based array both give the
        ' same 0-based rows and columns for the linear copy. Array.Copy throws if an element cannot
        ' be stored as Double.
        Dim dblDat(data.GetLength(0) - 1, data.GetLength(1) - 1) As Double

        Array.Copy(data, dblDat, data.Length)
        Return dblDat
    End Function

    '<summary>
    'Converts the close data to double format
    '</summary>
    '<param name="data">Current instance of the close data</param>
    '<returns>returns the double array</returns>
    Public Shared Function CloseDoubleData(ByVal Data As Object) As Array

        Dim objUI As Excel._Application = AddinModule.CurrentInstance.ExcelApp
        Dim rng As String = My.Settings.OHLCDataRange
        Dim xlRange As Object

        ' In MultiMode the argument is ignored and column 4 of the configured OHLC range on the
        ' data sheet is read. Otherwise the passed data must pass InputCheckASeries.
        If My.Settings.MultiMode Then

            xlRange = objUI.Sheets(My.Settings.DataSheetName).Range(rng)
            xlRange = xlRange.Columns(4).Value
        Else
            xlRange = Data
            If InputCheckASeries(xlRange) Then
                xlRange = xlRange
            Else
                Throw New Exception("Incorrect inputs, try again")
            End If
        End If

        Dim dblDat(xlRange.GetLength(0) - 1, xlRange.GetLength(1) - 1) As Double

        Array.Copy(xlRange, dblDat, xlRange.Length)
        Return dblDat
    End Function

    '<summary>
    'Converts the volume data to double format
    '</summary>
    '<param name="data">Current instance of the volume data</param>
    '<returns>returns the double array</returns>
    Public Shared Function VolumeDoubleData(ByVal Data As Object) As Array

        Dim objUI As Excel._Application = AddinModule.CurrentInstance.ExcelApp
        Dim xlRange As Object
        If My.Settings.MultiMode Then

            ' In MultiMode the configured volume range replaces Data.
            xlRange = objUI.Sheets(My.Settings.DataSheetName).Range(My.Settings.VolumeDataRange)
            xlRange = xlRange.Value
        Else
            xlRange = Data
            If InputCheckASeries(xlRange) Then
                xlRange = xlRange
            Else
                Throw New Exception("Incorrect inputs, try again")
            End If
        End If
        ' Requires a two-dimensional Object array, so any other shape throws here.
        Dim xlValues(,) As Object = xlRange
        Dim dblDat(xlValues.GetLength(0) - 1, xlValues.GetLength(1) - 1) As Double

        Array.Copy(xlValues, dblDat, xlValues.Length)
        Return dblDat

    End Function

    '<summary>
    'Converts the random data to double format
    '</summary>
    '<param name="data">Current instance of the data</param>
    '<returns>returns the double array</returns>
    Public Shared Function AnySeriesDoubleData(ByVal Data As Object) As Array

        Dim objUI As Excel._Application = AddinModule.CurrentInstance.ExcelApp
        Dim xlRange As Object

        Dim rng As String
        If My.Settings.MultiMode Then

            rng = My.Settings.OHLCDataRange

            xlRange = objUI.Sheets(My.Settings.DataSheetName).Range(rng)
            xlRange = xlRange.Columns(4).Value
        Else
            xlRange = Data
            If InputCheckASeries(xlRange) Then
                xlRange = xlRange
            Else
                Throw New Exception("Incorrect inputs. Try again.")
            End If
        End If

        Dim xlValues(,) As Object = xlRange
        Dim dblDat(xlValues.GetLength(0) - 1, xlValues.GetLength(1) - 1) As Double

        Array.Copy(xlValues, dblDat, xlValues.Length)
        Return dblDat

    End Function

    Public Shared Function InputCheckASeries(ByVal MyRange As Object) As Boolean
        'here, MyRange is a double array(dim as obj)
        If MyRange.length < 15 Then
            'and it will also handle empty rng.
            Throw New Exception("Selected data is very less, more appropriate data needed.")
        End If
        Dim dblDat(MyRange.GetLength(0) - 1, MyRange.GetLength(1) - 1) As Double
        ' A trial copy turns an element that cannot convert to Double into False instead of an
        ' exception.
        Try
            Array.Copy(MyRange, dblDat, MyRange.Length)
        Catch ex As Exception

            Return False
        End Try

        Array.Copy(MyRange, dblDat, MyRange.Length)
        ' Width is the second-dimension upper bound plus one, and only 1 (a single series) or 4
        ' (OHLC) is accepted.
        If UBound(dblDat, 2) + 1 = 4 Or UBound(dblDat, 2) + 1 = 1 Then
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Unlike InputCheckASeries, problems are shown in a message box and reported as False. Exactly
    ''' four columns are required.
    ''' </summary>
    Public Shared Function InputCheckOHLC(ByVal myRange As Object) As Boolean

        Try
            ' A value without a length member, such as a single cell, fails here and is caught as
            ' False.
            If myRange.length < 15 Then
                'and it will also handle empty rng.
                MsgBox("Selected data is very less, more appropriate data needed.", vbExclamation, "NorriRia")

                Return False
            End If
        Catch ex As Exception

            Return False
        End Try


        Dim dblDat(myRange.GetUpperBound(0) - 1, myRange.GetUpperBound(1) - 1) As Double
        Try
            Array.Copy(myRange, dblDat, myRange.Length)
        Catch ex As Exception

            Return False
        End Try

        Array.Copy(myRange, dblDat, myRange.Length)
        If UBound(dblDat, 2) + 1 <> 4 Then
            MsgBox("Expecting four columns of data, try again.", vbExclamation, "QuoteMedia")

            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Switches to single-range mode so the helpers use the passed data instead of the settings
    ''' ranges. Save keeps the change across sessions.
    ''' </summary>
    Public Shared Sub SetupEnvForSingle()
        My.Settings.PlaceHeadersOnTechResults = True
        My.Settings.MultiMode = False
        My.Settings.UseDefaultValuesforTech = False
        My.Settings.Save()
    End Sub
End Class
