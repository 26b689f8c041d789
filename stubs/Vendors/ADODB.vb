' Stands in for ADODB (Microsoft ActiveX Data Objects): the disconnected recordset DataSeller.ConvertToRecordSet builds, held in memory as rows.
Namespace ADODB

    Public Enum CursorLocationEnum
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenForwardOnly = 0
    End Enum

    Public Enum LockTypeEnum
        adLockOptimistic = 3
    End Enum

    Public Enum FieldAttributeEnum
        adFldUnspecified = -1
        adFldIsNullable = &H20
    End Enum

    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDate = 7
        adBoolean = 11
        adTinyInt = 16
        adUnsignedTinyInt = 17
        adUnsignedSmallInt = 18
        adUnsignedInt = 19
        adBigInt = 20
        adUnsignedBigInt = 21
        adChar = 129
        adVarChar = 200
    End Enum

    Public Class Recordset
        Friend ReadOnly Rows As New List(Of Object())
        Friend CurrentRow As Object()

        Public Sub New()
            Fields = New Fields(Me)
        End Sub

        Public Property CursorLocation As CursorLocationEnum

        Public ReadOnly Property Fields As Fields

        ''' <summary>In memory: nothing to open.</summary>
        Public Sub Open(CursorType As CursorTypeEnum, LockType As LockTypeEnum, Options As Integer)
        End Sub

        ''' <summary>Adds an empty row, one value per field, and makes it the current one.</summary>
        Public Sub AddNew()
            CurrentRow = New Object(Fields.Count - 1) {}
            Rows.Add(CurrentRow)
        End Sub
    End Class

    Public Class RecordsetClass
        Inherits Recordset
    End Class

    Public Class Fields
        Private ReadOnly recordset As Recordset
        Private ReadOnly list As New List(Of Field)

        Friend Sub New(recordset As Recordset)
            Me.recordset = recordset
        End Sub

        Friend ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public Sub Append(Name As String, Type As DataTypeEnum, DefinedSize As Integer, Attrib As FieldAttributeEnum)
            ' Name, Type, DefinedSize and Attrib are ignored here, so a field can be reached only
            ' by its position; ADODB keeps them and also indexes Fields by name.
            list.Add(New Field(recordset, list.Count))
        End Sub

        Default Public ReadOnly Property Item(Index As Integer) As Field
            Get
                Return list(Index)
            End Get
        End Property
    End Class

    Public Class Field
        Private ReadOnly recordset As Recordset
        Private ReadOnly ordinal As Integer

        Friend Sub New(recordset As Recordset, ordinal As Integer)
            Me.recordset = recordset
            Me.ordinal = ordinal
        End Sub

        ''' <summary>The value of this field in the current row.</summary>
        Public Property Value As Object
            Get
                Return recordset.CurrentRow(ordinal)
            End Get
            Set(value As Object)
                recordset.CurrentRow(ordinal) = value
            End Set
        End Property
    End Class

End Namespace
