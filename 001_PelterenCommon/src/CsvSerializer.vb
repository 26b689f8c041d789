Imports System.IO
Imports System.Data
Imports Microsoft.VisualBasic.FileIO

Public Class CsvSerializer
    Implements ISerializer

    Public Function Deserialize(ByRef oStreamReader As StreamReader) As DataTable Implements ISerializer.Deserialize
        Dim oDT As New DataTable
        Using oTextFieldParser As New TextFieldParser(oStreamReader)
            ' Set file's properties
            oTextFieldParser.TextFieldType = FieldType.Delimited
            oTextFieldParser.Delimiters = New String() {","}

            ' Check for EndOfData to avoid any error while reading empty file
            If oTextFieldParser.EndOfData() Then Return Nothing

            ' Add columns to oDT
            For Each aColumn In oTextFieldParser.ReadFields()
                If String.IsNullOrEmpty(aColumn) AndAlso Not oDT.Columns.Contains(" ") Then aColumn = " "
                Dim oDC As DataColumn = New DataColumn(aColumn, GetType(String))
                oDC.DefaultValue = String.Empty
                oDT.Columns.Add(oDC)
            Next

            While Not oTextFieldParser.EndOfData()

                ' Read fields 
                Dim aFields As String() = oTextFieldParser.ReadFields()
                Dim aNewRow As DataRow = oDT.NewRow()

                ' Replacing empty field with string.Empty, 
                ' Reason: Empty field causes error on Filter expression in DataView
                For i As Integer = 0 To aFields.GetUpperBound(0)
                    Dim cleanuppedOutput = aFields(i).Replace("""", """").Replace("�", "_").Replace(vbLf, Environment.NewLine)
                    aNewRow(i) = If(aFields(i) Is Nothing, String.Empty, cleanuppedOutput)
                Next
                oDT.Rows.Add(aNewRow)
            End While
        End Using
        Return oDT
    End Function

End Class
