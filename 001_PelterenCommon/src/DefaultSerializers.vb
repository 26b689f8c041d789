''' <summary>
''' Exposes two shared ISerializer instances, one CsvSerializer and one SafeCsvSerializer, for
''' callers to reuse.
''' </summary>
Public Module DefaultSerializers

    Public ReadOnly Property CsvSerializer As ISerializer = New CsvSerializer()

    Public ReadOnly Property SafeCsvSerializer As ISerializer = New SafeCsvSerializer()

End Module
