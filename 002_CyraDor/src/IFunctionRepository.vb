' Two interfaces with identical signatures, each listing FunctionRepo entries for a given
' container type.
Imports System.Collections.Generic

Public Interface IFRepo
    Function GetFunctions(xllContainerType As Type) As ICollection(Of FunctionRepo)
End Interface

Public Interface IFunctionRepository
    Function GetFunctions(xllContainerType As Type) As ICollection(Of FunctionRepo)
End Interface
