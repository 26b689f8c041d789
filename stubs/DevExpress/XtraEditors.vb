' Stand-in for DevExpress.XtraEditors on plain WinForms: XtraForm, TextEdit, SimpleButton, LabelControl, GroupControl, XtraMessageBox.
Imports DevExpress.Utils

Namespace DevExpress.XtraEditors

    ' 0 is the unset default.
    Public Enum LabelAutoSizeMode
        Vertical = 1
    End Enum

    ' 0 is the unset default.
    Public Enum LineLocation
        Right = 1
    End Enum

    ' 0 is the unset default.
    Public Enum LabelLineOrientation
        Horizontal = 1
    End Enum

    Public Class XtraForm
        Inherits Form

        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property InactiveGlowColor As Color

        ' Runs before Load, once the designer has set the appearance.
        Protected Overrides Sub OnCreateControl()
            ' Appearance is copied once, when the handle is created; unlike DevExpress, changes
            ' made after that are not shown.
            Appearance.ApplyTo(Me)
            MyBase.OnCreateControl()
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Implements ISupportInitialize

        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property PasswordChar As Char

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class TextEdit
        Inherits TextBox

        Public ReadOnly Property Properties As New RepositoryItemTextEdit
        ''' <summary>
        ''' Stored only; unlike DevExpress, where a style controller gives its appearance to the
        ''' editor, nothing reads it here.
        ''' </summary>
        Public Property StyleController As Object

        Public Property EditValue As Object
            Get
                ' Always gives back the text as a string, unlike DevExpress, whose EditValue keeps
                ' the object that was set, such as an integer.
                Return Text
            End Get
            Set(value As Object)
                Text = If(value Is Nothing, "", value.ToString())
            End Set
        End Property

        Protected Overrides Sub OnCreateControl()
            If Properties.PasswordChar <> ChrW(0) Then PasswordChar = Properties.PasswordChar
            Properties.Appearance.ApplyTo(Me)
            MyBase.OnCreateControl()
        End Sub
    End Class

    Public Class SimpleButton
        Inherits Button

        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property StyleController As Object

        ' A button keeps its own colours instead of taking the form's.
        Public Sub New()
            BackColor = SystemColors.Control
            ForeColor = SystemColors.ControlText
            UseVisualStyleBackColor = True
        End Sub

        Private _pressed As Boolean

        Protected Overrides Sub OnCreateControl()
            Appearance.ApplyTo(Me)
            MyBase.OnCreateControl()
        End Sub

        ' Mono leaves out a caption taller than the button's inner area, so the face and the
        ' caption are drawn here.
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim state = ButtonState.Normal
            If _pressed Then state = ButtonState.Pushed
            If Not Enabled Then state = ButtonState.Inactive
            ControlPaint.DrawButton(e.Graphics, ClientRectangle, state)
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, If(Enabled, ForeColor, SystemColors.GrayText),
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
            If Focused AndAlso ShowFocusCues Then ControlPaint.DrawFocusRectangle(e.Graphics, Rectangle.Inflate(ClientRectangle, -4, -4))
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then _pressed = True : Invalidate()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            _pressed = False
            Invalidate()
            MyBase.OnMouseUp(e)
        End Sub
    End Class

    Public Class LabelControl
        Inherits Label

        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property AutoSizeMode As LabelAutoSizeMode
        Public Property LineColor As Color
        Public Property LineLocation As LineLocation
        Public Property LineOrientation As LabelLineOrientation
        ''' <summary>
        ''' The line settings are stored but never drawn here; DevExpress draws the line when it is
        ''' visible.
        ''' </summary>
        Public Property LineVisible As Boolean
        Public Property StyleController As Object

        ' Vertical keeps the width and wraps the text.
        Protected Overrides Sub OnCreateControl()
            Appearance.ApplyTo(Me)
            ' This only turns off auto-sizing, so the height stays fixed, whereas DevExpress's
            ' Vertical mode grows the height to fit the wrapped text.
            If AutoSizeMode = LabelAutoSizeMode.Vertical Then AutoSize = False
            MyBase.OnCreateControl()
        End Sub
    End Class

    ' A panel with a caption strip on top; child controls dock below it.
    Public Class GroupControl
        Inherits Panel
        Implements ISupportInitialize

        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property AppearanceCaption As New AppearanceObject

        Private ReadOnly Property CaptionFont As Font
            Get
                If AppearanceCaption.Options.UseFont AndAlso AppearanceCaption.Font IsNot Nothing Then Return AppearanceCaption.Font
                Return Font
            End Get
        End Property

        Private ReadOnly Property CaptionHeight As Integer
            Get
                Return CaptionFont.Height + 8
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Return New Rectangle(2, CaptionHeight, Math.Max(0, Width - 4), Math.Max(0, Height - CaptionHeight - 2))
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnCreateControl()
            Appearance.ApplyTo(Me)
            MyBase.OnCreateControl()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim caption As New Rectangle(0, 0, Width, CaptionHeight)
            e.Graphics.FillRectangle(SystemBrushes.Control, caption)
            TextRenderer.DrawText(e.Graphics, Text, CaptionFont, New Rectangle(6, 0, Width - 12, CaptionHeight), SystemColors.ControlText, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
        End Sub
    End Class

    Public Class XtraMessageBox
        Public Shared Function Show(text As String, caption As String) As DialogResult
            Return MessageBox.Show(text, caption)
        End Function
    End Class

End Namespace
