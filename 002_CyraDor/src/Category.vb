''' <summary>
''' Data holder pairing a function category with a description and an Office ribbon image name.
''' </summary>
Public Class Category
    Public Property Id As FunctionCategory
    Public Property Description As String
    Public Property ImageMso As String
End Class
