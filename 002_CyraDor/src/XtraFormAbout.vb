Imports DevExpress.XtraEditors

''' <summary>
''' The add-in's name and the version of its assembly, with a Close button.
''' </summary>
Public Class XtraFormAbout
    Inherits XtraForm

    ''' <summary>
    ''' The controls are built here and laid out by the constructor rather than a designer file;
    ''' WithEvents lets btnClose_Click attach to the button through its Handles clause.
    ''' </summary>
    Friend WithEvents lblName As New LabelControl
    Friend WithEvents lblVersion As New LabelControl
    Friend WithEvents btnClose As New SimpleButton

    Public Sub New()
        Name = "XtraFormAbout"
        Text = "About"
        ClientSize = New Size(300, 140)
        ' A fixed border with no maximize or minimize box keeps the 300 by 140 layout at its set
        ' size.
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen

        lblName.Name = "lblName"
        lblName.Appearance.Font = New Font("Calibri", 16.0!)
        lblName.Appearance.Options.UseFont = True
        lblName.Location = New Point(20, 20)
        lblName.Size = New Size(260, 30)
        lblName.Text = "CyraDor"

        lblVersion.Name = "lblVersion"
        lblVersion.Location = New Point(20, 55)
        lblVersion.Size = New Size(260, 20)
        lblVersion.Text = "Version " & GetType(XtraFormAbout).Assembly.GetName().Version.ToString()

        btnClose.Name = "btnClose"
        btnClose.Location = New Point(200, 95)
        btnClose.Size = New Size(80, 28)
        btnClose.Text = "Close"

        ' Each control is added only after its text, position and size have been set.
        Controls.AddRange(New Control() {lblName, lblVersion, btnClose})
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
