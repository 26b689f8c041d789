' Styling contract for an Excel interop Range, passed ByRef so an implementation can reassign the
' caller's variable.
Imports Microsoft.Office.Interop.Excel

Public Interface IRangeStyle
    Sub Apply(ByRef range As Range)
End Interface
