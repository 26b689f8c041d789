' Stand-in for System.Runtime.InteropServices.Marshal.ReleaseComObject as the add-in calls it: Mono's version throws
' ArgumentException for objects that are not COM wrappers, such as this library's Excel objects. The add-in's root
' namespace is CyraDor, so its unqualified Marshal finds this module before the imported System.Runtime.InteropServices.
Namespace CyraDor

    Public Module Marshal

        Public Function ReleaseComObject(o As Object) As Integer
            If System.Runtime.InteropServices.Marshal.IsComObject(o) Then Return System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
            Return 0
        End Function

    End Module

End Namespace
