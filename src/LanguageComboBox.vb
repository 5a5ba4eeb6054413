''' <summary>
''' A ComboBox of LanguageComboBoxItem entries that draws each item's image before its text.
''' Items.Add(text, image, tag) adds one; SelectedItem is that item, so its Tag is the culture name.
''' </summary>
Public Class LanguageComboBox
    Inherits ComboBox

    Public Sub New()
        ' Owner drawing makes OnDrawItem paint every row, and each row is ItemHeight (18 pixels)
        ' tall.
        DrawMode = DrawMode.OwnerDrawFixed
        DropDownStyle = ComboBoxStyle.DropDownList
        ItemHeight = 18
        ' Items wraps the base collection, so entries added through it land in the list the
        ' control draws.
        Items = New LanguageItems(MyBase.Items)
    End Sub

    Public Shadows ReadOnly Property Items As LanguageItems

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        e.DrawBackground()
        ' An index of -1 (no item, as in an empty list) gets only the background and the focus
        ' rectangle.
        If e.Index >= 0 Then
            Dim item As LanguageComboBoxItem = MyBase.Items(e.Index)
            Dim x As Integer = e.Bounds.Left + 2
            If item.Image IsNot Nothing Then
                ' The image is centred in the row: a 16-pixel image in an 18-pixel row starts 1
                ' pixel below the top, and the text then starts 4 pixels after the image.
                e.Graphics.DrawImage(item.Image, x, e.Bounds.Top + (e.Bounds.Height - item.Image.Height) \ 2)
                x += item.Image.Width + 4
            End If
            TextRenderer.DrawText(e.Graphics, item.Text, e.Font, New Point(x, e.Bounds.Top + 1), e.ForeColor)
        End If
        e.DrawFocusRectangle()
        MyBase.OnDrawItem(e)
    End Sub

    Public Class LanguageItems
        Private ReadOnly _items As ObjectCollection

        Friend Sub New(ByVal items As ObjectCollection)
            _items = items
        End Sub

        Public Function Add(ByVal text As String, ByVal image As Image, ByVal tag As Object) As Integer
            Return _items.Add(New LanguageComboBoxItem(text, image, tag))
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
    End Class

End Class
