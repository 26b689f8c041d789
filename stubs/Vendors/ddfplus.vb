' Stands in for the ddfplus client library (namespace ddfplus): the types genericitems.vb, XtraFormLogin.vb and XtraSetting.vb use.
Namespace ddfplus

    Public Class Client

        Public Class NewQuoteEventArgs
            Inherits EventArgs

            Public Property Quote As Quote
        End Class

    End Class

    Public Class Quote
        Public Property Symbol As String
        Public Property Timestamp As Date
        Public Property Sessions As Session()
    End Class

    Public Class Session
        Public Property Last As Double
    End Class

End Namespace
