' Builds the list of spreadsheet functions by reflection: each public method of the given type
' that carries FunctionDescriptionAttribute becomes a FunctionRepo holding its name, description,
' category and example. The list is built once and kept in a shared field, so every later call
' returns that same list.
Imports System.Reflection
Imports System.ComponentModel

Public Class FunctionRepo
    Public Property Name As String
    Public Property Description As String
    Public Property Category As FunctionCategory
    Public Property Example As String
End Class

Public Class FunctionCategoryAttribute : Inherits Attribute
    Public Property Description As String
    Public Property ImageMso As String
End Class

Friend Class FunctionDescriptionAttribute : Inherits Attribute
    Public Property Description As String
    Public Property Category As FunctionCategory
    Public Property Example As String
End Class

Friend Class FunctionModel
    Public Property Name As String
    Public Property Description As String
    Public Property Category As String
    Public Property Example As String
End Class

Public Class FunctionRepository
    ''' <summary>
    ''' Filled on the first GetFunctions call; later calls return it even when they pass a different
    ''' type.
    ''' </summary>
    Private Shared Functions As ICollection(Of FunctionRepo)
    Public Shared Function GetFunctions(xllContainerType As Type) As ICollection(Of FunctionRepo)
        If Functions IsNot Nothing Then
            Return Functions
        End If

        ' GetMethods returns public instance and shared methods, inherited ones included; passing
        ' False when reading attributes ignores attributes declared on overridden base methods.
        Dim methods As IEnumerable(Of MethodInfo) = xllContainerType.GetMethods()
        Dim filteredMethods As IEnumerable(Of MethodInfo) = methods.Where(Function(x) x.GetCustomAttributes(GetType(FunctionDescriptionAttribute), False).Any())
        Dim repos As IEnumerable(Of FunctionRepo) = filteredMethods.Select(Function(x)
                                                                               Dim descriptionAttr = DirectCast(x.GetCustomAttributes(GetType(FunctionDescriptionAttribute), False).FirstOrDefault(), FunctionDescriptionAttribute)
                                                                               Dim repo = New FunctionRepo()
                                                                               repo.Name = x.Name
                                                                               ' Only attributed methods reach this point, so the
                                                                               ' attribute is always found; the fallbacks cover
                                                                               ' properties left Nothing, e.g. a method Price with
                                                                               ' no Example gets =Price("MSFT").
                                                                               repo.Description = If(descriptionAttr?.Description, x.Name)
                                                                               repo.Category = If(descriptionAttr?.Category, FunctionCategory.Reference)
                                                                               repo.Example = If(descriptionAttr?.Example, String.Format("={0}(""MSFT"")", x.Name))
                                                                               Return repo
                                                                           End Function)

        Functions = repos.ToList()
        Return Functions
    End Function
End Class
