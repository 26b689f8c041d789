' Stand-in for DevExpress.LookAndFeel, DevExpress.Skins and DevExpress.UserSkins: skins are accepted and do nothing.
Namespace DevExpress.LookAndFeel

    Public Class DefaultLookAndFeel
        Inherits Component

        Public ReadOnly Property LookAndFeel As New UserLookAndFeel

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
    End Class

    Public Class UserLookAndFeel
        Public Property SkinName As String
    End Class

End Namespace

Namespace DevExpress.Skins

    Public Class SkinManager
        ''' <summary>
        ''' Empty here; in DevExpress this turns on skinned form title bars.
        ''' </summary>
        Public Shared Sub EnableFormSkins()
        End Sub

        Public Shared Sub EnableMdiFormSkins()
        End Sub
    End Class

End Namespace

Namespace DevExpress.UserSkins

    Public Class BonusSkins
        Public Shared Sub Register()
        End Sub
    End Class

End Namespace
