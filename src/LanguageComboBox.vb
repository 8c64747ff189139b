''' <summary>
''' This control is like an ImageComboBox.
''' </summary>
Public Class LanguageComboBox

    ' default fields
    Private _ShowImages As Boolean
    Private _ScaleImages As Boolean
    Private _Items As LanguageComboBoxItemCollection

    ' enum for item image alignment
    Public Enum ImageAlignment
        Left
        Right
    End Enum

    ' default field for image alignment
    Private _ImageAlignment As ImageAlignment = ImageAlignment.Left

    ' standard constructor to set defaults
    Public Sub New()
        Me.DrawMode = DrawMode.OwnerDrawFixed
        Me.DropDownStyle = ComboBoxStyle.DropDownList
        _ShowImages = True
        _ImageAlignment = ImageAlignment.Left
        ' The collection needs this control so it can copy its items into the base list.
        _Items = New LanguageComboBoxItemCollection(Me)
    End Sub

    ''' <summary>
    ''' Makes the designer serialize the items inside the collection rather than the collection
    ''' object itself.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Shadows ReadOnly Property Items() As LanguageComboBoxItemCollection
        Get
            Return _Items
        End Get
    End Property

    ' readonly property for internal base items
    Private ReadOnly Property baseItems() As ComboBox.ObjectCollection
        Get
            ' Only the collection overrides should change this list. Adding to it directly makes
            ' it differ from Items, and drawing would then pick the wrong entry for an index.
            Return MyBase.Items()
        End Get
    End Property

    ' selected item property returns / sets the selected ImageComboBoxItem of the ImageComboBox
    Public Shadows Property SelectedItem() As LanguageComboBoxItem
        Get
            Return MyBase.SelectedItem
        End Get

        Set(ByVal value As LanguageComboBoxItem)
            MyBase.SelectedItem = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never), _
     System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property DrawMode() As System.Windows.Forms.DrawMode
        Get
            ' Always reports OwnerDrawFixed and ignores the value passed, because OnDrawItem only
            ' runs in owner-draw mode.
            Return System.Windows.Forms.DrawMode.OwnerDrawFixed
        End Get

        Set(ByVal value As System.Windows.Forms.DrawMode)
            MyBase.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        End Set
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.EditorBrowsable(Componentmodel.EditorBrowsableState.Never), _
     System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.DefaultValue(ComboBoxStyle.DropDownList)> _
    Public Shadows Property DropDownStyle() As ComboBoxStyle
        Get
            ' Always DropDownList, so the user cannot type text. Selecting by text goes through
            ' SelectByText.
            Return ComboBoxStyle.DropDownList
        End Get

        Set(ByVal value As ComboBoxStyle)
            MyBase.DropDownStyle = ComboBoxStyle.DropDownList
        End Set
    End Property

    ' returns or sets a value indicating whether the specified image for the item is displayed beside the text
    <System.ComponentModel.DefaultValue(True), _
     System.ComponentModel.Description("Indicates whether the " _
       + "specified image for each LanguageComboBoxItem of the ImageComboBox is" _
       + " displayed beside the item text.")> Public Property ShowImages() As Boolean
        Get
            Return _ShowImages
        End Get

        Set(ByVal value As Boolean)
            ' Repaints only when the value actually changes.
            If _ShowImages <> value Then
                _ShowImages = value
                Me.Invalidate()
            End If
        End Set
    End Property

    ' returns or sets if the image should be scaled to the height of the first item
    <System.ComponentModel.DefaultValue(False), _
     System.ComponentModel.Description("Indicates whether the image" _
       + "s should be scaled to 'ItemHeight'.")> Public Property ScaleImages() As Boolean
        Get
            Return _ScaleImages
        End Get

        Set(ByVal value As Boolean)
            If _ScaleImages <> value Then
                _ScaleImages = value
                Me.Invalidate()
            End If
        End Set
    End Property

    ' returns or sets the alignment of the image for each item
    <System.ComponentModel.DefaultValue(GetType(ImageAlignment), "Left"), _
     System.ComponentModel.Description("Gets or sets a value indica" _
      + "ting the alignment of the image for each item in the ImageComboBox.")> Public Property ImageAlign() As ImageAlignment
        Get
            Return _ImageAlignment
        End Get

        Set(ByVal value As ImageAlignment)
            ' An enum variable can hold any integer. Values other than Left and Right are ignored
            ' and the alignment stays unchanged.
            If (([Enum].IsDefined(GetType(ImageAlignment), value))) Then
                _ImageAlignment = value
                Me.Invalidate()
            End If
        End Set
    End Property

    ' override to OnDrawItem to do the actual drawing of our ImageComoboBox
    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)

        e.DrawBackground()
        e.DrawFocusRectangle()
        Dim r As Rectangle = e.Bounds

        ' Index is -1 when nothing is selected, so only the background and focus rectangle are
        ' drawn then.
        If (((e.Index >= 0) AndAlso (e.Index < Me.Items.Count))) Then

            ' get item at current index 
            Dim item As LanguageComboBoxItem = Items.Item(e.Index)

            If Not (item Is Nothing) Then
                ' One brush for this item's text, released at the end.
                Dim objBrush As New SolidBrush(e.ForeColor)
                ' set some properies for g
                e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                ' check if images should be drawn
                If ((ShowImages) AndAlso Not (item.Image Is Nothing)) Then

                    ' get text size
                    Dim ySize As System.Drawing.SizeF = e.Graphics.MeasureString(item.Text, e.Font)

                    Dim yHeight As Single = ySize.Height
                    Dim yHeightOffset As Int32 = 0

                    If (item.Image.Height < e.Bounds.Height) Then
                        ' A smaller image is centred vertically: bounds 20 high and an image 16
                        ' high give an offset of 2. An image as tall as the bounds or taller is
                        ' drawn from the top.
                        yHeightOffset = (e.Bounds.Height - item.Image.Height) \ 2
                    Else
                        yHeightOffset = 0
                    End If

                    ' check for Image alignment
                    Select Case ImageAlign
                        Case ImageAlignment.Left

                            e.Graphics.DrawImage(item.Image, e.Bounds.Left, e.Bounds.Top + yHeightOffset)
                            ' The text starts after this item's own MaxImageWidth, not after the
                            ' widest image in the list. For images 16 and 24 pixels wide, set
                            ' MaxImageWidth to 24 on both so their text lines up.
                            e.Graphics.DrawString(item.Text, e.Font, objBrush, r.Left + item.MaxImageWidth, (r.Top + (r.Height - yHeight) / 2))
                            Exit Select
                        Case ImageAlignment.Right

                            e.Graphics.DrawString(item.Text, e.Font, objBrush, r.Left, (r.Top + (r.Height - yHeight) / 2))
                            e.Graphics.DrawImage(item.Image, e.Bounds.Right - item.Image.Width, e.Bounds.Top + yHeightOffset)
                            Exit Select
                        Case Else

                            e.Graphics.DrawString(item.Text, e.Font, objBrush, e.Bounds.Left, e.Bounds.Top)
                            Exit Select
                    End Select

                Else

                    ' draw only text
                    e.Graphics.DrawString(item.Text, e.Font, objBrush, r.Left, r.Top)
                End If
                objBrush.Dispose()
            End If
        End If

        ' The base call raises DrawItem, so handlers attached to that event still run after the
        ' custom drawing.
        MyBase.OnDrawItem(e)
    End Sub

    Public Sub SelectByText(ByVal strText As String)
        ' Errors are swallowed here. The first item whose text starts with strText is selected,
        ' and with no match the selection stays as it was.
        On Error Resume Next
        Dim i As Integer

        If strText Is Nothing Then Exit Sub
        For i = 0 To Items.Count - 1
            ' StartsWith with one string argument compares case-sensitively using the current
            ' culture.
            If Items.Item(i).Text?.StartsWith(strText) Then
                MyBase.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

    ' inner sub class of Language ComboBox
    ' same as in ImageComboBox, with some changes to initialize with baseItems
    Public Class LanguageComboBoxItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of LanguageComboBoxItem)

        ' default field for link the collection to the ImageComboBox class
        Private _comboBox As LanguageComboBox

        ' standard costructor to init this item collection
        Public Sub New(ByVal comboBox As LanguageComboBox)
            _comboBox = comboBox
        End Sub

        ' used to add a new and default ImageComboBoxItem 
        Public Function Add() As LanguageComboBoxItem
            Return Add("New Item", Nothing)
        End Function

        ' used to add a new ImageComboBoxItem by the specified string
        Public Function Add(ByVal text As String) As LanguageComboBoxItem
            Return Add(text, Nothing)
        End Function

        ' used to add a new ImageComboBoxItem by the specified string and image
        Public Function Add(ByVal text As String, ByVal image As Image) As LanguageComboBoxItem
            ' ScaleImages is read only when an item is added, so switching it later does not
            ' rescale items already in the list.
            If (_comboBox.ScaleImages = True) Then ScaleImage(image, _comboBox.ItemHeight, _comboBox.ItemHeight)
            Dim v As New LanguageComboBoxItem(text, image)
            InsertItem(Items.Count, v)
            Return v
        End Function

        ' used to add a new ImageComboBoxItem by the specified string, image and tag
        Public Function Add(ByVal text As String, ByVal image As Image, ByVal tag As Object) As LanguageComboBoxItem
            If (_comboBox.ScaleImages = True) Then ScaleImage(image, _comboBox.ItemHeight, _comboBox.ItemHeight)
            Dim v As New LanguageComboBoxItem(text, image)
            v.Tag = tag
            InsertItem(Items.Count, v)
            Return v
        End Function

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _comboBox.baseItems.Clear()
        End Sub

        ''' <summary>
        ''' Every change goes to this collection first and is then copied into the ComboBox's own
        ''' list at the same index. This keeps both lists in the same order and count, which
        ''' OnDrawItem relies on when it looks up e.Index here. If the base call throws, the
        ''' ComboBox list is left untouched.
        ''' </summary>
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As LanguageComboBoxItem)
            MyBase.InsertItem(index, item)
            _comboBox.baseItems.Insert(index, item)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            _comboBox.baseItems.RemoveAt(index)
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As LanguageComboBoxItem)
            MyBase.SetItem(index, item)
            _comboBox.baseItems.Item(index) = item
        End Sub

        Public Shadows Sub AddRange(ByVal items As System.Collections.Generic.IEnumerable(Of LanguageComboBoxItem))
            Dim i As LanguageComboBoxItem
            For Each i In items
                ' Each item goes through InsertItem, so it is appended to both lists.
                InsertItem(Me.Items.Count, i)
            Next
        End Sub

    End Class
End Class

Public Class LanguageComboBoxItem

    ' default variables for our ImageComboBoxItem
    Private _text As String
    Private _image As Image
    Private _tag As Object
    ''' <summary>
    ''' Starts at 0 and is set only from this item's own image, so no value is shared between items.
    ''' </summary>
    Private _MaxImageWidth As Int32

    ' overwrite default ToString to just return the item text
    Public Overrides Function ToString() As String
        ' ComboBox members that work with display text, such as FindString, use this value.
        Return _text
    End Function

    Public Sub New()
        Me.New("New Item", Nothing)
    End Sub

    ' used to create a new ImageComboBoxItem by the specified string
    Public Sub New(ByVal text As String)
        Me.New(text, Nothing)
    End Sub

    ' used to create a new ImageComboBoxItem by the specified string and image
    Public Sub New(ByVal text As String, ByVal image As Image)
        MyBase.New()
        Me.Text = text
        Me.Image = image
        If Not (image Is Nothing) Then
            _MaxImageWidth = Math.Max(_MaxImageWidth, Image.Width)
        End If

    End Sub

    ' used to create a new ImageComboBoxItem by the specified string, image and tag
    Public Sub New(ByVal text As String, ByVal image As Image, ByVal tag As Object)
        MyBase.New()
        Me.Text = text
        Me.Image = image
        Me.Tag = tag
        If Not (image Is Nothing) Then
            _MaxImageWidth = Math.Max(_MaxImageWidth, Image.Width)
        End If
    End Sub

    Public Property MaxImageWidth() As Int32
        Get
            Return _MaxImageWidth
        End Get
        Set(ByVal value As Int32)
            _MaxImageWidth = value
        End Set
    End Property


    ' returns or sets the text for this ImageComboBoxItem
    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
        End Set
    End Property

    ' returns or sets the image for this ImageComboBoxItem
    Public Property Image() As Image
        Get
            Return _image
        End Get
        Set(ByVal value As Image)
            _image = value
        End Set
    End Property

    ' returns or sets the tag for this ImageComboBoxItem
    Public Property Tag() As Object
        Get
            Return _tag
        End Get
        Set(ByVal value As Object)
            _tag = value
        End Set
    End Property

End Class
