' Stand-in for DevExpress.Utils (appearance settings and the enums the designers set).
Namespace DevExpress.Utils

    ' 0 is the unset default.
    Public Enum DefaultBoolean
        [True] = 1
        [False] = 2
    End Enum

    ' 0 is the unset default.
    Public Enum WordWrap
        Wrap = 1
    End Enum

    Public Class AppearanceObject
        Public Property BackColor As Color
        Public Property BorderColor As Color
        Public Property ForeColor As Color
        Public Property Font As Font
        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions

        ' Copies the colours and font that are switched on to a control.
        Friend Sub ApplyTo(c As Control)
            If Options.UseBackColor Then c.BackColor = BackColor
            If Options.UseForeColor Then c.ForeColor = ForeColor
            If Options.UseFont AndAlso Font IsNot Nothing Then c.Font = Font
        End Sub
    End Class

    Public Class AppearanceOptions
        Public Property UseBackColor As Boolean
        Public Property UseBorderColor As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseFont As Boolean
        Public Property UseTextOptions As Boolean
    End Class

    Public Class TextOptions
        Public Property WordWrap As WordWrap
    End Class

End Namespace
