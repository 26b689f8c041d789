' Stand-in for the Excel interop enumerations the add-in uses (Microsoft.Office.Interop.Excel.Xl*).
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlCellType
        xlCellTypeFormulas = -4123
    End Enum

    Public Enum XlFileFormat
        xlCSV = 6
    End Enum

    Public Enum XlLookAt
        xlPart = 2
    End Enum

    Public Enum XlSearchOrder
        xlByRows = 1
    End Enum

End Namespace
