Imports System.Globalization

Module GeneralFunctions

	''' <summary>
	''' Dots become the current decimal separator only if the result is numeric. For example, "1.5"
	''' becomes "1,5" under a comma culture, while "a.b" is returned unchanged. Nothing gives
	''' Nothing.
	''' </summary>
	Public Function normalizeDecimalSeparator(txt As String) As String
		' It's required because of the different decimal/thousands separators in different locales
		' "," and "." chars are used as those in cell values and formulas and converted in Excel respectively
		' Here we try to change inputs to the current decimal separator
		Try
			If txt Is Nothing Then Return Nothing

			' Try to replace all possible dots with the current decimal separator
			' in case the user's regional settings use a different separator
			If (IsNumeric(txt.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))) Then
				Return txt.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
			End If

			Return txt
		Catch ex As Exception
			LogMessageToFile(ex)
			Return txt
		End Try
	End Function

	''' <summary>
	''' The numeric check runs first, so "0" is already a Double before the later test. "null" in
	''' any letter case gives 0.0, and other text is returned as given.
	''' </summary>
	Public Function ConvertToAppropriateType(txt As String) As Object
		' Convert the string to a number or any other appropriate type

		If txt Is Nothing Then Return Nothing

		Dim normalizedText As String = normalizeDecimalSeparator(txt) 'Convert decimal separator accordingly

		' Maybe it's a number?
		If (IsNumeric(normalizedText)) Then Return CDbl(normalizedText)

		' Handle empty numbers
		If txt = "0" OrElse txt.ToLower = "null" Then Return 0.0

		' Yes, seems to be a string. Return it
		Return txt

	End Function

	''' <summary>
	''' "-", quoted values and "N/A" are checked before the suffixes. "1.2B" gives 1200000000, "3M"
	''' gives 3000000 and "5%" gives 0.05.
	''' </summary>
	Function FormatResult(myresult As Object) As Object

		myresult = normalizeDecimalSeparator(myresult)

		If myresult.trim = "-" Then Return "-"
		If Left$(myresult, 1) = """" Then
			Return QuotesRemoved(myresult)
		End If

		If Left$(myresult, 3) = "N/A" Then

			Return "N/A"
		End If


		If Right$(myresult.Trim(), 1) = "B" Then
			Dim txt As String = Mid$(myresult.trim(), 1, Len(myresult.trim()) - 1)
			Return If(CultureInfo.CurrentCulture.TwoLetterISOLanguageName <> "en", GetDouble(txt), CDbl(txt)) * 1000000000.0

		ElseIf Right$(myresult.Trim(), 1) = "M" Then
			Dim txt As String = Mid$(myresult.trim(), 1, Len(myresult.trim()) - 1)
			Return If(CultureInfo.CurrentCulture.TwoLetterISOLanguageName <> "en", GetDouble(txt), CDbl(txt)) * 1000000.0

		ElseIf Right$(myresult.Trim(), 1) = "%" Then
			If (CultureInfo.CurrentCulture.TwoLetterISOLanguageName <> "en") Then
				Return GetDouble(Replace(myresult, "%", "")) / 100.0
			Else
				Return CDbl(Replace(myresult, "%", "")) / 100.0
			End If
		Else
			If IsNumeric(myresult) Then
				If (CultureInfo.CurrentCulture.TwoLetterISOLanguageName <> "en") Then
					Return GetDouble(myresult)
				Else
					Return CDbl(myresult)
				End If
			Else
				Return myresult
			End If
		End If

	End Function


	Function QuotesRemoved(withQuotesValue As String) As String
		Dim txt As String = Replace(withQuotesValue, """", "")
		txt = txt.Trim()
		Return txt
	End Function

	''' <summary>
	''' Both "." and "," become the decimal separator. Text that still fails to parse gives 0.
	''' </summary>
	Function GetDouble(doublestring As String) As Double
		Dim decimalseparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
		Dim tmpout As Double
		Double.TryParse(Replace(Replace(doublestring, ".", decimalseparator), ",", decimalseparator), tmpout)
		Return tmpout
	End Function

	''' <summary>
	''' Frame 1 is the caller, so this returns the name of the method that called GetMethodName.
	''' </summary>
	Public Function GetMethodName() As String
		Dim st As New StackFrame(1)
		Return st.GetMethod().Name
	End Function

End Module
