' A plain stand-in for the host editor's interop assembly (Corel.Interop.PhotoPaintCore), made so
' that the docker builds and can be started outside its host. It is not an editor: it keeps only
' the geometry, names and tags that the docker reads and writes, and no pixels. An installation
' of the host brings its own assembly in its place.
' Coordinates are pixels, Y counted upward from the canvas's bottom edge; the position of a mask,
' a layer or a selection is its lower-left corner.

Public Enum cdrUnit
    cdrInch = 1
    cdrMillimeter = 3
    cdrCentimeter = 4
    cdrPixel = 5
End Enum

Public Enum pntMaskMode
    pntMaskNormal
End Enum

Public Enum cdrFlipAxes
    cdrFlipHorizontal
    cdrFlipVertical
    cdrFlipBoth
End Enum

Friend Structure Rect
    Public X As Integer
    Public Y As Integer
    Public Width As Integer
    Public Height As Integer

    Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        Me.X = x
        Me.Y = y
        Me.Width = width
        Me.Height = height
    End Sub
End Structure

Public Class Application
    Private ReadOnly script As New Script()

    Public Property LanguagePath As String = ""
    Public ReadOnly Property ActiveDocument As Document
    Public ReadOnly Property ActiveWindow As New Window()

    Public ReadOnly Property Application As Application
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property ActiveLayer As Layer
        Get
            If ActiveDocument Is Nothing Then Return Nothing
            Return ActiveDocument.ActiveLayer
        End Get
    End Property

    Public Function CorelScript() As Object
        Return script
    End Function

    ''' <summary>
    ''' Opens a new document of the given size in pixels and makes it the active one.
    ''' </summary>
    Public Function OpenDocument(ByVal fileName As String, ByVal width As Integer, ByVal height As Integer, ByVal resolution As Integer, ByVal units As cdrUnit) As Document
        _ActiveDocument = New Document(fileName, width, height, resolution, units)
        Return _ActiveDocument
    End Function
End Class

Public Class Script
    Public ReadOnly Property ActiveTool As Integer

    Public Sub SetActiveTool(ByVal toolID As Integer)
        _ActiveTool = toolID
    End Sub
End Class

Public Class Window
    Public Property Zoom As Double = 100
End Class

Public Class Rulers
    Public Property HUnits As cdrUnit
End Class

Public Class Document
    Friend ActiveLayer As Layer
    Friend Copied As Rect

    Public ReadOnly Property FileName As String
    Public ReadOnly Property SizeWidth As Integer
    Public ReadOnly Property SizeHeight As Integer
    ' Writing the resolution leaves the pixel size as it is.
    Public Property DpiX As Integer
    Public Property DpiY As Integer
    Public ReadOnly Property Rulers As New Rulers()
    Public ReadOnly Property Layers As Layers
    Public ReadOnly Property Mask As Mask
    Public Property Background As Layer
        Get
            Return _Background
        End Get
        Friend Set(ByVal value As Layer)
            _Background = value
        End Set
    End Property
    Private _Background As Layer

    Friend Sub New(ByVal fileName As String, ByVal width As Integer, ByVal height As Integer, ByVal resolution As Integer, ByVal units As cdrUnit)
        _FileName = fileName
        _SizeWidth = width
        _SizeHeight = height
        DpiX = resolution
        DpiY = resolution
        Rulers.HUnits = units
        _Layers = New Layers(Me)
        _Mask = New Mask(Me)
        Background = New Layer(Me, New Rect(0, 0, width, height)) With {.Name = "Background"}
        Background.Activate()
    End Sub

    Public Sub CropToMask()
        Reframe(Mask.Area.X, Mask.Area.Y, Mask.Area.Width, Mask.Area.Height)
    End Sub

    ''' <summary>
    ''' The canvas becomes width x height, with the old canvas's top-left corner at (offsetX,
    ''' offsetY) from the new one's top-left.
    ''' </summary>
    Public Sub PaperSize(ByVal width As Integer, ByVal height As Integer, ByVal offsetX As Integer, ByVal offsetY As Integer)
        Reframe(-offsetX, SizeHeight - height - offsetY, width, height)
    End Sub

    ' The new canvas's lower-left corner is at (x, y) on the old one. Layers and the mask keep
    ' their place on the image, and the background covers the new canvas.
    Private Sub Reframe(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        Call New LayerRange(Me, Layers.Items).Shift(-x, -y)
        Mask.Area.X -= x
        Mask.Area.Y -= y
        _SizeWidth = width
        _SizeHeight = height
        Background.Area = New Rect(0, 0, width, height)
    End Sub
End Class

Public Class Mask
    Private ReadOnly document As Document
    Friend Area As Rect

    Friend Sub New(ByVal document As Document)
        Me.document = document
    End Sub

    Public Property Overlay As Boolean

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Area.Width <= 0 OrElse Area.Height <= 0
        End Get
    End Property

    Public Sub Delete()
        Area = New Rect()
    End Sub

    Public Sub SelectAll()
        Area = New Rect(0, 0, document.SizeWidth, document.SizeHeight)
    End Sub

    Public Property PositionX As Integer
        Get
            Return Area.X
        End Get
        Set(ByVal value As Integer)
            Area.X = value
        End Set
    End Property

    Public Property PositionY As Integer
        Get
            Return Area.Y
        End Get
        Set(ByVal value As Integer)
            Area.Y = value
        End Set
    End Property

    Public Property SizeWidth As Integer
        Get
            Return Area.Width
        End Get
        Set(ByVal value As Integer)
            Area.Width = value
        End Set
    End Property

    ' The top edge stays where it is.
    Public Property SizeHeight As Integer
        Get
            Return Area.Height
        End Get
        Set(ByVal value As Integer)
            Area.Y += Area.Height - value
            Area.Height = value
        End Set
    End Property

    Public Sub SetSize(ByVal width As Integer, ByVal height As Integer)
        SizeWidth = width
        SizeHeight = height
    End Sub
End Class

Public Class Layer
    Private ReadOnly document As Document
    Friend Area As Rect

    Friend Sub New(ByVal document As Document, ByVal area As Rect)
        Me.document = document
        Me.Area = area
    End Sub

    Public Property Name As String = ""
    Public Property URLAddress As String = ""
    Public Property URLComment As String = ""

    Public Property PositionY As Integer
        Get
            Return Area.Y
        End Get
        Set(ByVal value As Integer)
            Area.Y = value
        End Set
    End Property

    Public Sub Activate()
        document.ActiveLayer = Me
        document.Layers.Selection = New LayerRange(document, New List(Of Layer) From {Me})
    End Sub

    Public Sub Delete()
        document.Layers.Items.Remove(Me)
        If document.ActiveLayer Is Me Then document.Background.Activate()
    End Sub

    ''' <summary>
    ''' Takes the masked part of the layer, or all of it without a mask, for the next Paste.
    ''' </summary>
    Public Sub Copy()
        If document.Mask.IsEmpty Then
            document.Copied = Area
            Return
        End If
        Dim mask As Rect = document.Mask.Area
        Dim left As Integer = Math.Max(Area.X, mask.X)
        Dim bottom As Integer = Math.Max(Area.Y, mask.Y)
        Dim right As Integer = Math.Min(Area.X + Area.Width, mask.X + mask.Width)
        Dim top As Integer = Math.Min(Area.Y + Area.Height, mask.Y + mask.Height)
        document.Copied = New Rect(left, bottom, Math.Max(0, right - left), Math.Max(0, top - bottom))
    End Sub

    ' There are no pixels to flip, and the rectangle stays where it is.
    Public Sub Flip(ByVal axes As cdrFlipAxes)
    End Sub

    Public Sub CreateMask(ByVal mode As pntMaskMode)
        document.Mask.Area = Area
    End Sub

    ''' <summary>
    ''' On the background: it becomes the bottom-most, active layer, and a new empty background
    ''' covers the canvas.
    ''' </summary>
    Public Sub ConvertToLayer()
        document.Layers.Items.Add(Me)
        document.Background = New Layer(document, New Rect(0, 0, document.SizeWidth, document.SizeHeight)) With {.Name = Name}
        Activate()
    End Sub
End Class

''' <summary>
''' The layers above the background, Layers(1) the top-most.
''' </summary>
Public Class Layers
    Private ReadOnly document As Document
    Friend ReadOnly Items As New List(Of Layer)

    Friend Sub New(ByVal document As Document)
        Me.document = document
    End Sub

    Public Property Selection As LayerRange
        Get
            Return _Selection
        End Get
        Friend Set(ByVal value As LayerRange)
            _Selection = value
        End Set
    End Property
    Private _Selection As LayerRange

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Layer
        Get
            Return Items(index - 1)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal name As String) As Layer
        Get
            Dim found As Layer = Items.Find(Function(layer) layer.Name = name)
            If found Is Nothing Then Throw New ArgumentException("No layer is named " & name, NameOf(name))
            Return found
        End Get
    End Property

    Public Sub Paste()
        Dim pasted As New Layer(document, document.Copied)
        Items.Insert(0, pasted)
        pasted.Activate()
    End Sub

    ''' <summary>
    ''' Merges every layer into the background.
    ''' </summary>
    Public Sub Merge()
        Items.Clear()
        document.Background.Activate()
    End Sub

    Public Function AllExcluding(ByVal name As String) As LayerRange
        Return New LayerRange(document, Items.FindAll(Function(layer) layer.Name <> name))
    End Function
End Class

''' <summary>
''' A set of layers that move, stretch and merge together.
''' </summary>
Public Class LayerRange
    Private ReadOnly document As Document
    Private ReadOnly members As List(Of Layer)

    Friend Sub New(ByVal document As Document, ByVal members As List(Of Layer))
        Me.document = document
        Me.members = members
    End Sub

    Public Property PositionX As Integer
        Get
            Return members.Min(Function(layer) layer.Area.X)
        End Get
        Set(ByVal value As Integer)
            Shift(value - PositionX, 0)
        End Set
    End Property

    Public Property PositionY As Integer
        Get
            Return members.Min(Function(layer) layer.Area.Y)
        End Get
        Set(ByVal value As Integer)
            Shift(0, value - PositionY)
        End Set
    End Property

    ''' <summary>
    ''' Multiplies each layer's width and height by the scales; the positions stay.
    ''' </summary>
    Public Sub Stretch(ByVal x As Double, ByVal y As Double, ByVal scaleX As Double, ByVal scaleY As Double)
        For Each layer As Layer In members
            layer.Area.Width = CInt(layer.Area.Width * scaleX)
            layer.Area.Height = CInt(layer.Area.Height * scaleY)
        Next
    End Sub

    Friend Sub Shift(ByVal x As Integer, ByVal y As Integer)
        For Each layer As Layer In members
            layer.Area.X += x
            layer.Area.Y += y
        Next
    End Sub

    Public Sub CreateSelection()
        document.Layers.Selection = Me
    End Sub

    ''' <summary>
    ''' Merges these layers into the background.
    ''' </summary>
    Public Sub Merge()
        For Each layer As Layer In members
            document.Layers.Items.Remove(layer)
        Next
        document.Background.Activate()
    End Sub
End Class
