Imports System.Collections

''' <summary>
''' Declares a string cache keyed by URL or key, with optional overwrite or an expiration time on
''' insert. It offers lookup by key or by datasellerShortName, symbol and metric, and clearing
''' everything, listed keys, keys by prefix or one dataseller's keys. It also supports file save,
''' load and clear, plus a Hashtable view.
''' </summary>
Public Interface IApplicationCache

#Region "Methods"

    Sub Add(url As String, data As String, Optional shouldOverwrite As Boolean = True)

    ''' <summary>
    ''' With expiration time 
    ''' </summary>
    ''' <param name="url"></param>
    ''' <param name="data"></param>
    ''' <param name="expireTime"></param>
    ''' <remarks></remarks>
    Sub Add(url As String, data As String, expireTime As DateTime)


    Function GetCacheValue(key As String) As String

    Function GetDatasellerKey(datasellerShortName As String, symbol As String, metric As String) As Object

    Sub ClearFile()

    Sub Clear()

    Sub ClearDatasellerKeys(datasellerShortName As String)

    Sub ClearKeys(ParamArray keys() As String)

    Sub ClearKeysStartingWith(pattern As String)

    Sub SaveToFile()

    Sub LoadFromFile()

    Function ShowContents() As Hashtable

#End Region

End Interface
