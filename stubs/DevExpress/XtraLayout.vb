' Stand-in for DevExpress.XtraLayout on plain WinForms: each layout item places its control (and its caption) at the item's place.
Imports DevExpress.Utils

Namespace DevExpress.XtraLayout

    Public Class OptionsView
        Public Property UseDefaultDragAndDropRendering As Boolean
    End Class

    Public Class OptionsPrint
        Public ReadOnly Property AppearanceGroupCaption As New AppearanceObject
        Public ReadOnly Property AppearanceItemCaption As New AppearanceObject
    End Class

    Public Class BaseLayoutItem
        Implements ISupportInitialize

        Public Property Name As String
        Public Property Location As Point
        Public Property Size As Size
        Public Property Text As String
        Public Property TextSize As Size
        Public Property TextVisible As Boolean = True
        Public Property AllowHotTrack As Boolean = True
        Public ReadOnly Property AppearanceItemCaption As New AppearanceObject
        Public ReadOnly Property OptionsPrint As New OptionsPrint

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Public Property Control As Control
    End Class

    Public Class EmptySpaceItem
        Inherits BaseLayoutItem
    End Class

    Public Class SimpleSeparator
        Inherits BaseLayoutItem
    End Class

    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public ReadOnly Property Items As New List(Of BaseLayoutItem)
        Public Property EnableIndentsWithoutBorders As DefaultBoolean
        Public Property GroupBordersVisible As Boolean = True
    End Class

    ' Item places are relative to the root group, which sits Indent pixels inside the control;
    ' each item keeps ItemPadding pixels around its contents and TextGap between caption and control.
    ' Captions and separators become labels of their own, so they scale with the form.
    Public Class LayoutControl
        Inherits Control
        Implements ISupportInitialize

        Private Const Indent As Integer = 10
        Private Const ItemPadding As Integer = 2
        Private Const TextGap As Integer = 3

        Private ReadOnly _added As New List(Of Label)
        Private _placed As Boolean

        Public Property Root As LayoutControlGroup
        Public ReadOnly Property HiddenItems As New List(Of BaseLayoutItem)
        Public ReadOnly Property OptionsView As New OptionsView

        ' The layout itself takes no focus; its controls do.
        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ' The designer sets every item before this call, and the form scales afterwards.
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            PlaceItems()
        End Sub

        Protected Overrides Sub OnCreateControl()
            If Not _placed Then PlaceItems()
            FitCaptions()
            MyBase.OnCreateControl()
        End Sub

        ' Once the form is scaled, captions too narrow for their text in the font at hand all
        ' widen by the same amount, and their controls give up that width.
        Private Sub FitCaptions()
            Dim extra = 0
            For Each caption In _added
                If caption.Tag IsNot Nothing Then extra = Math.Max(extra, TextRenderer.MeasureText(caption.Text, caption.Font).Width - caption.Width)
            Next
            If extra <= 0 Then Return
            For Each caption In _added
                If caption.Tag Is Nothing Then Continue For
                Dim captioned = CType(caption.Tag, Control)
                caption.Width += extra
                captioned.Left += extra
                captioned.Width -= extra
            Next
        End Sub

        Private Sub PlaceItems()
            _placed = True
            For Each label In _added
                Controls.Remove(label)
                label.Dispose()
            Next
            _added.Clear()
            If Root Is Nothing Then Return

            For Each item In Root.Items
                Dim bounds As New Rectangle(Indent + item.Location.X, Indent + item.Location.Y, item.Size.Width, item.Size.Height)
                If TypeOf item Is SimpleSeparator Then
                    AddSeparator(item, bounds)
                    Continue For
                End If
                Dim controlItem = TryCast(item, LayoutControlItem)
                If controlItem Is Nothing OrElse controlItem.Control Is Nothing Then Continue For

                bounds.Inflate(-ItemPadding, -ItemPadding)
                If item.TextVisible Then
                    Dim caption As New Label With {.Text = item.Text, .AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft, .Tag = controlItem.Control}
                    item.AppearanceItemCaption.ApplyTo(caption)
                    Dim textWidth = item.TextSize.Width
                    If textWidth = 0 Then textWidth = TextRenderer.MeasureText(caption.Text, caption.Font).Width
                    caption.Bounds = New Rectangle(bounds.X, bounds.Y, textWidth, bounds.Height)
                    AddLabel(caption)
                    bounds.X += textWidth + TextGap
                    bounds.Width -= textWidth + TextGap
                End If

                If controlItem.Control.Parent IsNot Me Then Controls.Add(controlItem.Control)
                controlItem.Control.Bounds = bounds
            Next
        End Sub

        ' A one-pixel line across the middle of the separator's item.
        Private Sub AddSeparator(item As BaseLayoutItem, bounds As Rectangle)
            Dim line As New Label With {.AutoSize = False, .BackColor = SystemColors.ControlDark}
            If item.AppearanceItemCaption.Options.UseBorderColor Then line.BackColor = item.AppearanceItemCaption.BorderColor
            If bounds.Width >= bounds.Height Then
                line.Bounds = New Rectangle(bounds.X, bounds.Y + bounds.Height \ 2, bounds.Width, 1)
            Else
                line.Bounds = New Rectangle(bounds.X + bounds.Width \ 2, bounds.Y, 1, bounds.Height)
            End If
            AddLabel(line)
        End Sub

        Private Sub AddLabel(label As Label)
            _added.Add(label)
            Controls.Add(label)
        End Sub
    End Class

End Namespace
