Imports System.IO
Imports System.Data

Public Interface ISerializer
    ''' <summary>
    ''' Deserialize DataTable from text
    ''' </summary>
    ''' <param name="oStreamReader"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Deserialize(ByRef oStreamReader As StreamReader) As DataTable
End Interface
