''' <summary>
''' Defines a check that reports pass or fail plus its errors, and a checker that is itself a check,
''' collects others and can be cleared.
''' </summary>
Public Interface IConsistencyCheck
#Region "Methods"

    Function IsOk() As Boolean

    Function GetErrors() As ConsistencyException()

#End Region
End Interface

Public Interface IConsistencyChecker
    Inherits IConsistencyCheck

#Region "Methods"

    Sub AddCheck(ByRef consistencyCheck As IConsistencyCheck)

    Sub Clear()

#End Region
End Interface
