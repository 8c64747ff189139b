''' <summary>
''' Holds one entry for an image combo box: display text, an optional image, an arbitrary tag object
''' and a width figure. The constructors chain down to the text-and-image form, so the parameterless
''' one gives "New Item" with no image. Only the constructors set MaxImageWidth from the image;
''' changing Image later leaves it unchanged.
''' </summary>
Public Class ImageComboBoxItem
    Private _text As String
    Private _image As Image
    Private _tag As Object
    Private _MaxImageWidth As Integer

    ''' <summary>
    ''' List controls show an item through ToString, so the entry appears by its text alone.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _text
    End Function

    Public Sub New()
        Me.New("New Item", Nothing)
    End Sub

    Public Sub New(text As String)
        Me.New(text, Nothing)
    End Sub

    Public Sub New(text As String, image As Image)
        Me.Text = text
        Me.Image = image

        If image IsNot Nothing Then
            ' A new instance starts at 0, so this makes MaxImageWidth equal to the image width,
            ' e.g. 16 for a 16-pixel-wide image; with no image it stays 0.
            _MaxImageWidth = Math.Max(_MaxImageWidth, image.Width)
        End If
    End Sub

    ''' <summary>
    ''' Does not chain to the two-argument constructor, so it repeats the width step itself.
    ''' </summary>
    Public Sub New(text As String, image As Image, tag As Object)
        Me.Text = text
        Me.Image = image
        Me.Tag = tag

        If image IsNot Nothing Then
            _MaxImageWidth = Math.Max(_MaxImageWidth, image.Width)
        End If
    End Sub

    Public Property MaxImageWidth() As Integer
        Get
            Return _MaxImageWidth
        End Get
        Set(value As Integer)
            _MaxImageWidth = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return _image
        End Get
        Set(value As Image)
            _image = value
        End Set
    End Property


    Public Property Tag() As Object
        Get
            Return _tag
        End Get
        Set(value As Object)
            _tag = value
        End Set
    End Property
End Class
