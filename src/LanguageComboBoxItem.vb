''' <summary>
''' Holds one entry for a language combo box: display text, an optional image, an arbitrary tag
''' object and an image width value. ToString returns the text, so a combo box that shows items by
''' their string form lists that text. The constructors set the values through the properties and
''' record the image width whenever an image is given.
''' </summary>
Public Class LanguageComboBoxItem
    Private _text As String
    Private _image As Image
    Private _tag As Object

    Private _MaxImageWidth As Integer

    Public Overrides Function ToString() As String
        Return _text
    End Function

#Region "Properties"
    ''' <summary>
    ''' Without arguments the item reads "New Item" and has no image, so MaxImageWidth stays 0.
    ''' </summary>
    Public Sub New()
        Me.New("New Item", Nothing)
    End Sub

    Public Sub New(ByVal text As String)
        Me.New(text, Nothing)
    End Sub

    Public Sub New(ByVal text As String, ByVal image As Image)
        Me.Text = text
        Me.Image = image
        If image IsNot Nothing Then
            ' The field starts at 0 for each new item, so this yields the image's own width; a
            ' 16-pixel-wide image gives 16.
            _MaxImageWidth = Math.Max(_MaxImageWidth, image.Width)
        End If
    End Sub

    Public Sub New(ByVal text As String, ByVal image As Image, ByVal tag As Object)
        Me.Text = text
        Me.Image = image
        Me.Tag = tag
        If image IsNot Nothing Then
            _MaxImageWidth = Math.Max(_MaxImageWidth, image.Width)
        End If
    End Sub

    Public Property MaxImageWidth As Integer
        Get
            Return _MaxImageWidth
        End Get
        Set(ByVal value As Integer)
            _MaxImageWidth = value
        End Set
    End Property

    Public Property Text As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
        End Set
    End Property

    Public Property Image As Image
        Get
            Return _image
        End Get
        Set(ByVal value As Image)
            _image = value
        End Set
    End Property

    Public Property Tag As Object
        Get
            Return _tag
        End Get
        Set(ByVal value As Object)
            _tag = value
        End Set
    End Property
#End Region

End Class
