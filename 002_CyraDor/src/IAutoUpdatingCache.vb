''' <summary>
''' A disposable keyed cache whose keys are subscribed and unsubscribed individually, with updating
''' started and stopped separately.
''' </summary>
Public Interface IAutoUpdatingCache(Of TKey, TValue)
    Inherits IDisposable

    Function GetValue(key As TKey) As TValue

    Function Contains(key As TKey) As Object

    Sub Subscribe(key As TKey)

    Sub Unsubscribe(key As TKey)

    Sub StartUpdate()

    Sub StopUpdate()

End Interface
