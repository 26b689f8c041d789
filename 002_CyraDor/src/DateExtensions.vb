Imports System.Runtime.CompilerServices

Public Module DateExtensions

    ''' <summary>
    ''' The start of the interval of the given minutes that holds this time.
    ''' </summary>
    <Extension>
    Public Function GetStartOfInterval(value As Date, minutes As Integer) As Date
        Dim intervalTicks As Long = TimeSpan.FromMinutes(minutes).Ticks
        Return New Date(value.Ticks - value.Ticks Mod intervalTicks, value.Kind)
    End Function

    <Extension>
    Public Function IsStartOfInterval(value As Date, minutes As Integer) As Boolean
        Return value = value.GetStartOfInterval(minutes)
    End Function

    ''' <summary>
    ''' Unix time in milliseconds as a local time.
    ''' </summary>
    <Extension>
    Public Function ConvertUnixTimeToDate(value As Long) As Date
        Return DateTimeOffset.FromUnixTimeMilliseconds(value).LocalDateTime
    End Function

End Module
