' Adds a WPF docker to Corel PHOTO-PAINT with three tools for the active document: setting a new
' resolution (Resize), cropping to a centred mask of typed size (Crop), and adding a mirrored or
' stretched border around the image (Stretch). The constructor loads localized strings from
' StringData.xml into the Prep_and_Stretch_* lists, and every caption, tooltip and unit label
' reads them by fixed index. Mouse entry into the docker and the three tab buttons call
' updateCurrentImage, which re-reads the document into shared fields (pixel size, resolution,
' ruler unit, stretch depth) before the controls of the tab named by currentTab are switched on. A
' stretch is recorded in the document itself through marker values on two layers.
' updateCurrentImage reads those markers to report the unstretched size, and ClearStretch uses
' them to undo the stretch before a crop or a new stretch.
Imports Corel.Interop
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Xml
Imports System.IO
Imports System.Reflection
Partial Public Class DockerPP : Inherits System.Windows.Controls.UserControl
    ''' <summary>
    ''' Application object handed to the constructor; every document, layer, mask, window and tool
    ''' call in the class goes through it.
    ''' </summary>
    Public WithEvents CorelPP As PhotoPaintCore.Application
    Private _ShowAlways As Boolean

    Public Property ShowAlways As Boolean
        Get
            Return _ShowAlways
        End Get
        Set(ByVal value As Boolean)
            _ShowAlways = value
        End Set
    End Property

    Public oldDrawingOriginX As Double
    Public oldDrawingOriginY As Double
    ''' <summary>
    ''' Ruler unit code taken from ActiveDocument.Rulers.HUnits and stored by setUnitsAndResolution,
    ''' then passed to toPixels, fromPixels and calculateFromResolution; the horizontal unit is used
    ''' for both axes.
    ''' </summary>
    Public currentUnit As Integer
    ''' <summary>
    ''' Pixel size of the image without any stretch border, set by updateCurrentImage from the
    ''' displayed sizes. A 1200-pixel-wide document carrying a 100-pixel stretch gives imageWidth
    ''' 1000. The resize limits, crop centring and maximum bleed depth all derive from these two
    ''' values.
    ''' </summary>
    Public imageHeight As Integer
    Public imageWidth As Integer
    ''' <summary>
    ''' Document resolutions captured by updateCurrentImage and used to turn mask sizes back into
    ''' display units in the crop code.
    ''' </summary>
    Public documentResolutionX As Integer
    Public documentResolutionY As Integer
    ''' <summary>
    ''' Tool ID last passed to SetActiveTool from this control, so a switch to the tool already
    ''' recorded is skipped; it changes only through this class.
    ''' </summary>
    Public currentSetTool As Integer

    ''' <summary>
    ''' True from ajustCropButton_Click until the pointer next enters the docker, while the
    ''' application runs tool 34509 on the crop mask.
    ''' </summary>
    Public ajustSizeInProgress As Boolean

    ''' <summary>
    ''' StretchOn is set by updateCurrentImage when a layer carries the stretch marker.
    ''' StretchTypeOn holds MirrorOption or BleedOption and picks StretchMirror or StretchBleed in
    ''' applyBleed.
    ''' </summary>
    Public StretchOn As Boolean
    Public StretchTypeOn As String
    Public CurrentUILang As String

    ''' <summary>
    ''' Crop size in pixels, filled by cropPreview from the two crop boxes just before the mask is
    ''' resized.
    ''' </summary>
    Public CropSizeWidth As Double = 0
    Public CropSizeHeight As Double = 0

    ''' <summary>
    ''' Tab restored on mouse entry: Resize, Crop or Stretch, as set by the three tab buttons.
    ''' </summary>
    Public currentTab As String = "Stretch"
    ''' <summary>
    ''' FileName of the document last shown. updateCurrentImage compares it with the active document
    ''' to decide whether to reset the tab's inputs or keep what the user typed; it stays empty
    ''' until the first refresh made with a tab grid visible.
    ''' </summary>
    Public currentActiveDocument As String = ""
    ''' <summary>
    ''' Holds the full path of the chosen StringData.xml file, not only a folder.
    ''' </summary>
    Private pathToLanguageFolder As String = ""
    ''' <summary>
    ''' Localized label of the current ruler unit, appended to the range tooltips.
    ''' </summary>
    Public currentUnitCode As String = ""

    ''' <summary>
    ''' Allowed stretch depth in ruler units, recomputed by each updateCurrentImage call: the
    ''' minimum is half an inch at the document resolution and the maximum is half the shorter image
    ''' side.
    ''' </summary>
    Public minBleedDepth As Double = 0
    Public maxBleedDepth As Double = 0

    ''' <summary>
    ''' Resize range strings in ruler units, rebuilt on each edit in the resize size boxes and cut
    ''' to six characters for the tooltips.
    ''' </summary>
    Public resizeWidthMax As String = ""
    Public resizeWidthMin As String = ""

    Public resizeHeightMax As String = ""
    Public resizeHeightMin As String = ""


    ''' <summary>
    ''' Brushes put back when a button loses focus: tab and secondary buttons use
    ''' originalBackgroundColor, and the three apply buttons use the fixed brush built in the
    ''' constructor.
    ''' </summary>
    Public originalBackgroundColor As System.Windows.Media.Brush
    Public originalBackgroundButtonColor As New System.Windows.Media.SolidColorBrush
    ''' <summary>
    ''' Localized strings by category, filled in file order by initUILang. Code reads them by fixed
    ''' index, so each category in StringData.xml needs at least as many entries as its highest
    ''' index used plus one: for example 22 tooltips, since indexes up to 21 are read.
    ''' </summary>
    Public Prep_and_Stretch_title As New List(Of String)
    Public Prep_and_Stretch_label As New List(Of String)
    Public Prep_and_Stretch_Tooltip As New List(Of String)
    Public Prep_and_Stretch_button As New List(Of String)
    Public Prep_and_Stretch_Objects As New List(Of String)
    Public Prep_and_Stretch_units As New List(Of String)
    Public Prep_and_Stretch_Docker_UI As New List(Of String)

    ''' <summary>
    ''' Builds the docker for the application object passed in. initUILang must run before any
    ''' caption is set, because every caption below indexes the lists it fills.
    ''' </summary>
    Public Sub New(ByVal paint As Object)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.CorelPP = CType(paint, PhotoPaintCore.Application)
        ' Brush that the three apply buttons return to when they lose focus.
        originalBackgroundButtonColor = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#FFDDDDDD"))
        initUILang()

        ' Long translations get a smaller font or a wider control so they fit; a resize tab
        ' caption longer than 32 characters drops to 11.5 points.
        If Prep_and_Stretch_title(1).Length > 32 Then
            enableReSize.FontSize = 11.5R
        End If

        ' Title entries 0 to 3 supply the image heading and the three tab buttons.
        CurrentImageLabel.Content = Prep_and_Stretch_title(0)
        enableReSize.Content = Prep_and_Stretch_title(1)
        enableCrop.Content = Prep_and_Stretch_title(2)
        enableBleedLabel.Content = Prep_and_Stretch_title(3)

        ' A bleed label longer than 12 characters uses size 10, exactly 12 uses 11, and shorter
        ' keeps the XAML size; the unit label beside it is given the same size.
        If Prep_and_Stretch_label(2).Length > 12 Then
            BleedSizeLabel.FontSize = 10
            bleedUnitType.FontSize = 10
        ElseIf Prep_and_Stretch_label(2).Length > 11 Then
            BleedSizeLabel.FontSize = 11
            bleedUnitType.FontSize = 11
        End If
        ' Label entries 0 and 1 are shared by the current-size, crop and resize rows.
        WidthLabel.Content = Prep_and_Stretch_label(0)
        CropWidthLabel.Content = Prep_and_Stretch_label(0)
        ResizeWidthLabel.Content = Prep_and_Stretch_label(0)

        HeightLabel.Content = Prep_and_Stretch_label(1)
        CropHeightLabel.Content = Prep_and_Stretch_label(1)
        ResizeHeightLabel.Content = Prep_and_Stretch_label(1)

        BleedSizeLabel.Content = Prep_and_Stretch_label(2)

        ' Tooltip entries 0 to 18 are assigned here; entries 20 and 21 are used later as the
        ' prefixes for the minimum and maximum in range tooltips.
        ResizeIconResolution.ToolTip = Prep_and_Stretch_Tooltip(0)
        IconResolution.ToolTip = Prep_and_Stretch_Tooltip(0)
        IconStretchDepth.ToolTip = Prep_and_Stretch_Tooltip(1)

        ReSizeButton.ToolTip = Prep_and_Stretch_Tooltip(2)
        CropButton.ToolTip = Prep_and_Stretch_Tooltip(3)
        BleedButton.ToolTip = Prep_and_Stretch_Tooltip(4)


        imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5)
        newImageSizeX.ToolTip = Prep_and_Stretch_Tooltip(5)
        newImageSizeY.ToolTip = Prep_and_Stretch_Tooltip(6)
        imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6)
        imageResolution.ToolTip = Prep_and_Stretch_Tooltip(7)
        newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)
        clearlImageReSize.ToolTip = Prep_and_Stretch_Tooltip(9)
        imageReSizeButton.ToolTip = Prep_and_Stretch_Tooltip(10)
        ajustCropButton.ToolTip = Prep_and_Stretch_Tooltip(11)
        clearlCropImage.ToolTip = Prep_and_Stretch_Tooltip(12)
        cropImageButton.ToolTip = Prep_and_Stretch_Tooltip(13)
        StretchTypeMirror.ToolTip = Prep_and_Stretch_Tooltip(14)
        StretchTypeBleed.ToolTip = Prep_and_Stretch_Tooltip(15)
        bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16)
        clearlBleedButton.ToolTip = Prep_and_Stretch_Tooltip(17)
        applyBleedButton.ToolTip = Prep_and_Stretch_Tooltip(18)


        ' Button widths step with caption length: 15 or more characters gives 110, 14 gives 100,
        ' 12 or 13 gives 90, 10 or 11 gives 80, and shorter captions keep the XAML width. The crop
        ' and bleed buttons use the same steps but stop at 100.
        If Prep_and_Stretch_button(0).Length > 14 Then
            imageReSizeButton.Width = 110
        ElseIf Prep_and_Stretch_button(0).Length > 13 Then
            imageReSizeButton.Width = 100
        ElseIf Prep_and_Stretch_button(0).Length > 11 Then
            imageReSizeButton.Width = 90
        ElseIf Prep_and_Stretch_button(0).Length > 9 Then
            imageReSizeButton.Width = 80
        End If

        If Prep_and_Stretch_button(1).Length > 13 Then
            cropImageButton.Width = 100
        ElseIf Prep_and_Stretch_button(1).Length > 11 Then
            cropImageButton.Width = 90
        ElseIf Prep_and_Stretch_button(1).Length > 9 Then
            cropImageButton.Width = 80
        End If
        If Prep_and_Stretch_button(2).Length > 13 Then
            applyBleedButton.Width = 100
        ElseIf Prep_and_Stretch_button(2).Length > 11 Then
            applyBleedButton.Width = 90
        ElseIf Prep_and_Stretch_button(2).Length > 9 Then
            applyBleedButton.Width = 80
        End If

        imageReSizeButton.Content = Prep_and_Stretch_button(0)
        cropImageButton.Content = Prep_and_Stretch_button(1)
        applyBleedButton.Content = Prep_and_Stretch_button(2)


        ' Every tool control starts disabled. currentSetTool is still 0 at this point, so cropOff
        ' also switches the application to tool 34501 and records it.
        cropOff()
        bleedOff()
        resizeOff()

        currentSetTool = 34501
        ajustSizeInProgress = False
        ' Mirror is the default stretch type; its button is disabled to show that it is the one
        ' selected.
        StretchTypeMirror.IsEnabled = False
        StretchTypeOn = "MirrorOption"
        StretchOn = False

        currentTab = "Stretch"

        ' With a document open, its values are read and the Stretch tab is brought up. Without
        ' one, all three tab buttons stay disabled until a later mouse entry or tab click finds a
        ' document.
        If CorelPP.ActiveDocument IsNot Nothing Then
            updateCurrentImage()
            If currentTab = "Resize" Then
                cropOff()
                bleedOff()
                resizeOn()
                ReSizeButton.IsEnabled = False
                CropButton.IsEnabled = True
                BleedButton.IsEnabled = True
            ElseIf currentTab = "Crop" Then
                cropOn()
                bleedOff()
                resizeOff()

                CropButton.IsEnabled = False
                ReSizeButton.IsEnabled = True
                BleedButton.IsEnabled = True
            ElseIf currentTab = "Stretch" Then
                cropOff()
                bleedOn()
                resizeOff()

                BleedButton.IsEnabled = False
                ReSizeButton.IsEnabled = True
                CropButton.IsEnabled = True
                If StretchTypeOn = "MirrorOption" Then
                    StretchTypeMirror.IsEnabled = False
                    StretchTypeBleed.IsEnabled = True
                Else

                    StretchTypeMirror.IsEnabled = True
                    StretchTypeBleed.IsEnabled = False
                End If
            End If

        Else
            cropOff()
            bleedOff()
            resizeOff()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = False

        End If

    End Sub

    ''' <summary>
    ''' Asks the user to confirm a merge of the document's layers. Only Cancel returns False. The
    ''' message is built from Prep_and_Stretch_Objects entries 2 and 3, so those must already be
    ''' loaded.
    ''' </summary>
    Function MergeLayersOK() As Boolean
        Dim result As System.Windows.Forms.DialogResult
        result = System.Windows.Forms.MessageBox.Show(Prep_and_Stretch_Objects(2) + " Prep and Stretch, " + Prep_and_Stretch_Objects(3), "Corel PHOTO-PAINT", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Cancel Then

            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Fills the Prep_and_Stretch_* lists from StringData.xml. The file is looked for first in a
    ''' subfolder next to this assembly named by the last two characters of the application's
    ''' LanguagePath, and then in the assembly folder itself, so LanguagePath must be at least two
    ''' characters long. A second call would append a further copy of every string; the indexes used
    ''' elsewhere would still point to the first copy.
    ''' </summary>
    Public Function initUILang() As Integer
        Dim uiLangCode As String
        Dim uiLangPath As String

        'Where this assembly is located. Should be the same folder where string data file resides unless PAS not registered
        Dim pathToCurrentAssembly As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        'Get the UI language code from the language path of the application
        uiLangPath = CorelPP.Application.LanguagePath

        ' For example, a LanguagePath ending in EN gives the subfolder EN.
        uiLangCode = uiLangPath.Substring(uiLangPath.Length - 2, 2)

        'Combine path
        Dim defaultFolder As String = System.IO.Path.Combine(pathToCurrentAssembly, uiLangCode, "StringData.xml")

        'Safeguard in case string data file was not found. Will use english in this case
        Dim backupDefaultFolder As String = System.IO.Path.Combine(pathToCurrentAssembly, "StringData.xml")

        'Check to see if string data file exists
        If System.IO.File.Exists(defaultFolder) Then
            pathToLanguageFolder = defaultFolder
        ElseIf System.IO.File.Exists(backupDefaultFolder) Then
            pathToLanguageFolder = backupDefaultFolder
        End If

        ' If neither file exists, pathToLanguageFolder keeps its initial value, XmlReader.Create
        ' has no file to open, and the constructor fails. Each pass moves to the next category
        ' element and compares its key attribute. After the last category, ReadToFollowing leaves
        ' the reader at the end, the key reads as Nothing and matches no branch, and the next Read
        ' ends the loop. Categories with other keys are skipped.
        Using reader As XmlReader = XmlReader.Create(pathToLanguageFolder)
            While reader.Read()
                reader.ReadToFollowing("category")
                If reader("key") = "Prep_and_Stretch_title" Then
                    Dim categoryxmlReader As System.Xml.XmlReader
                    ' ReadSubtree limits reading to this category, so ReadToDescendant cannot
                    ' reach string elements of the next one, and closing it leaves the outer
                    ' reader at the category's end. Only nodes carrying a value attribute are
                    ' added, so list positions follow the order of string entries in the file.
                    categoryxmlReader = reader.ReadSubtree()

                    While categoryxmlReader.Read()
                        categoryxmlReader.ReadToDescendant("string")

                        If categoryxmlReader("value") IsNot Nothing Then
                            Prep_and_Stretch_title.Add(categoryxmlReader("value"))
                        End If
                    End While
                    categoryxmlReader.Close()
                ElseIf reader("key") = "Prep_and_Stretch_label" Then
                    Dim categoryxmlReader As System.Xml.XmlReader
                    categoryxmlReader = reader.ReadSubtree()

                    While categoryxmlReader.Read()
                        categoryxmlReader.ReadToDescendant("string")

                        If categoryxmlReader("value") IsNot Nothing Then
                            Prep_and_Stretch_label.Add(categoryxmlReader("value"))
                        End If
                    End While
                    categoryxmlReader.Close()
                ElseIf reader("key") = "Prep_and_Stretch_Tooltip" Then
                    Dim categoryxmlReader As System.Xml.XmlReader
                    categoryxmlReader = reader.ReadSubtree()

                    While categoryxmlReader.Read()
                        categoryxmlReader.ReadToDescendant("string")

                        If categoryxmlReader("value") IsNot Nothing Then
                            Prep_and_Stretch_Tooltip.Add(categoryxmlReader("value"))
                        End If
                    End While
                    categoryxmlReader.Close()
                ElseIf reader("key") = "Prep_and_Stretch_button" Then
                    Dim categoryxmlReader As System.Xml.XmlReader
                    categoryxmlReader = reader.ReadSubtree()

                    While categoryxmlReader.Read()
                        categoryxmlReader.ReadToDescendant("string")

                        If categoryxmlReader("value") IsNot Nothing Then
                            Prep_and_Stretch_button.Add(categoryxmlReader("value"))
                        End If
                    End While
                    categoryxmlReader.Close()
                ElseIf reader("key") = "Prep_and_Stretch_Objects" Then
                    Dim categoryxmlReader As System.Xml.XmlReader
                    categoryxmlReader = reader.ReadSubtree()

                    While categoryxmlReader.Read()
                        categoryxmlReader.ReadToDescendant("string")

                        If categoryxmlReader("value") IsNot Nothing Then
                            Prep_and_Stretch_Objects.Add(categoryxmlReader("value"))
                        End If
                    End While
                    categoryxmlReader.Close()
                ElseIf reader("key") = "Prep_and_Stretch_units" Then
                    Dim categoryxmlReader As System.Xml.XmlReader
                    categoryxmlReader = reader.ReadSubtree()

                    While categoryxmlReader.Read()
                        categoryxmlReader.ReadToDescendant("string")

                        If categoryxmlReader("value") IsNot Nothing Then
                            Prep_and_Stretch_units.Add(categoryxmlReader("value"))
                        End If
                    End While
                    categoryxmlReader.Close()
                ElseIf reader("key") = "Prep_and_Stretch_Docker_UI" Then
                    Dim categoryxmlReader As System.Xml.XmlReader
                    categoryxmlReader = reader.ReadSubtree()

                    While categoryxmlReader.Read()
                        categoryxmlReader.ReadToDescendant("string")

                        If categoryxmlReader("value") IsNot Nothing Then
                            Prep_and_Stretch_Docker_UI.Add(categoryxmlReader("value"))
                        End If
                    End While
                    categoryxmlReader.Close()
                End If
            End While

        End Using
        Return 0
    End Function
    ''' <summary>
    ''' Re-reads the active document into the display boxes and shared fields, then refreshes the
    ''' inputs of whichever tab grid is visible. It reads ActiveDocument without a null check, so it
    ''' may only run while a document is open. It returns the fixed string done.
    ''' </summary>
    Function updateCurrentImage() As String

        ' Document size in pixels, converted to the ruler unit, with the horizontal unit used for
        ' both axes. The TextChanged handlers of these boxes cut the text to six characters.
        imageSizeX.Text = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, CorelPP.ActiveDocument.SizeWidth, CorelPP.ActiveDocument.DpiX)
        imageSizeY.Text = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, CorelPP.ActiveDocument.SizeHeight, CorelPP.ActiveDocument.DpiY)

        setUnitsAndResolution(CorelPP.ActiveDocument.Rulers.HUnits)

        ' Only the horizontal resolution is shown.
        imageResolution.Text = CorelPP.ActiveDocument.DpiX


        ' Stretch state is cleared and rebuilt from the layers on every call, so it reflects the
        ' document's layers as they are now rather than what the docker did last.
        StretchOn = False
        imageStretchValue.Text = 0
        If CorelPP.ActiveDocument.Layers.Count > 0 Then
            Dim layerCount As Integer

            ' Looks for the layer marked by applyBleed, whose URLComment holds the stretch depth
            ' in pixels; if reading the name of the application's active layer throws, the marker
            ' check for that pass is skipped. The displayed size then loses twice the depth,
            ' giving the image without its border: 1200 by 900 pixels with a 100-pixel stretch
            ' shows 1000 by 700. The subtraction works on the box text through Visual Basic's
            ' string-to-number conversion.
            For layerCount = 1 To CorelPP.ActiveDocument.Layers.Count
                Dim ActiveLayerError As Boolean = False
                Dim newname As String
                Try
                    newname = CorelPP.ActiveLayer.Name.ToString()
                Catch ex As Exception
                    ActiveLayerError = True
                End Try
                If ActiveLayerError = False Then
                    If CorelPP.ActiveDocument.Layers(layerCount).URLAddress = "ThisIsTheStretch" Then
                        imageStretchValue.Text = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, CorelPP.ActiveDocument.Layers(layerCount).URLComment, CorelPP.ActiveDocument.DpiX)
                        bleedValue.Text = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, CorelPP.ActiveDocument.Layers(layerCount).URLComment, CorelPP.ActiveDocument.DpiX)
                        StretchOn = True
                        imageSizeX.Text -= (2 * imageStretchValue.Text)
                        imageSizeY.Text -= (2 * imageStretchValue.Text)
                        Exit For
                    End If
                End If

            Next
        End If

        ' Pixel size rebuilt from the trimmed display text, and therefore the unstretched size.
        ' Trimming can cost precision in inches: 1250 px at 300 dpi shows 4.1666, which converts
        ' back to 1249.98 and is rounded to 1250 when assigned to the Integer field.
        imageWidth = toPixels(currentUnit, imageSizeX.Text, CorelPP.ActiveDocument.DpiX)
        imageHeight = toPixels(currentUnit, imageSizeY.Text, CorelPP.ActiveDocument.DpiY)
        documentResolutionX = CorelPP.ActiveDocument.DpiX
        documentResolutionY = CorelPP.ActiveDocument.DpiY


        ' The deepest allowed border is half the shorter side: for 1000 by 800 pixels at 300 dpi
        ' that is 400 pixels, shown as 1.3333 in inches.
        If imageWidth < imageHeight Then
            maxBleedDepth = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, imageWidth / (2), CorelPP.ActiveDocument.DpiX)
        Else
            maxBleedDepth = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, imageHeight / (2), CorelPP.ActiveDocument.DpiX)
        End If


        ' The shallowest allowed border is half an inch in every unit: at 300 dpi that is 150
        ' pixels, 0.5 in, 12.7 mm or 1.27 cm.
        minBleedDepth = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, CorelPP.ActiveDocument.DpiX / (2), CorelPP.ActiveDocument.DpiX)


        ' Each tab refreshes only its own inputs. The first call, or a change of FileName, resets
        ' them; the same FileName keeps what the user typed.
        If ResizeGrid.Visibility = System.Windows.Visibility.Visible Then

            ' Any mask is dropped on every Resize refresh, even when the document has not changed.
            If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                CorelPP.ActiveDocument.Mask.Delete()
            End If
            If currentActiveDocument = "" Then
                currentActiveDocument = CorelPP.ActiveDocument.FileName
                imageReSizeY.Text = imageSizeY.Text
                imageReSizeX.Text = imageSizeX.Text
                newImageResolution.Text = imageResolution.Text

            ElseIf currentActiveDocument = CorelPP.ActiveDocument.FileName Then

            Else
                currentActiveDocument = CorelPP.ActiveDocument.FileName
                imageReSizeY.Text = imageSizeY.Text
                imageReSizeX.Text = imageSizeX.Text
                newImageResolution.Text = imageResolution.Text
            End If

        ElseIf CropGrid.Visibility = Windows.Visibility.Visible Then

            ' Crop and Stretch work only while both sides are under 14250 pixels; larger images
            ' switch that tab's controls off.
            If imageWidth < 14250 And imageHeight < 14250 Then
                ' The first document seen starts with empty crop boxes and loses its mask. Moving
                ' to a different document instead takes an existing mask as the crop size and
                ' enables cropping.
                If currentActiveDocument = "" Then
                    currentActiveDocument = CorelPP.ActiveDocument.FileName
                    newImageSizeX.Text = ""
                    newImageSizeY.Text = ""
                    cropImageButton.IsEnabled = False
                    If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                        CorelPP.ActiveDocument.Mask.Delete()
                    End If

                ElseIf currentActiveDocument = CorelPP.ActiveDocument.FileName Then

                Else
                    currentActiveDocument = CorelPP.ActiveDocument.FileName
                    If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                        newImageSizeX.Text = fromPixels(currentUnit, CorelPP.ActiveDocument.Mask.SizeWidth, documentResolutionX)
                        newImageSizeY.Text = fromPixels(currentUnit, CorelPP.ActiveDocument.Mask.SizeHeight, documentResolutionY)
                        cropImageButton.IsEnabled = True

                    Else
                        newImageSizeX.Text = ""
                        newImageSizeY.Text = ""
                    End If
                End If

            Else
                cropOff()

            End If

        ElseIf BleedGrid.Visibility = Windows.Visibility.Visible Then

            If imageWidth < 14250 And imageHeight < 14250 Then

                ' Within the size limit, any mask is removed on every Stretch refresh.
                If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                    CorelPP.ActiveDocument.Mask.Delete()
                End If

                If currentActiveDocument = "" Then
                    currentActiveDocument = CorelPP.ActiveDocument.FileName

                    ' The depth box starts from the existing stretch depth with the apply button
                    ' enabled, or from 0 with the apply button disabled.
                    If StretchOn Then
                        bleedValue.Text = imageStretchValue.Text
                        applyBleedButton.IsEnabled = True

                    Else
                        bleedValue.Text = 0
                        applyBleedButton.IsEnabled = False
                    End If

                ElseIf currentActiveDocument = CorelPP.ActiveDocument.FileName Then

                Else
                    currentActiveDocument = CorelPP.ActiveDocument.FileName
                    If StretchOn Then
                        bleedValue.Text = imageStretchValue.Text
                        applyBleedButton.IsEnabled = True

                    Else
                        bleedValue.Text = 0
                        applyBleedButton.IsEnabled = False
                    End If
                End If
            Else
                bleedOff()
            End If
        End If

        Return "done"
    End Function

    ''' <summary>
    ''' Mouse entry is the docker's refresh point: it re-reads the document, re-applies the state of
    ''' currentTab, and completes a pending mask adjustment. Only inch, millimetre, centimetre and
    ''' pixel rulers are handled. Any other unit, or no document, disables every tool control and
    ''' tab button.
    ''' </summary>
    Private Sub Docker_stage_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Docker_stage.MouseEnter

        If CorelPP.ActiveDocument IsNot Nothing Then
            ' HUnits is read on every entry, so a ruler unit changed in the application is picked
            ' up here.
            Select Case CorelPP.ActiveDocument.Rulers.HUnits
                Case PhotoPaintCore.cdrUnit.cdrInch, PhotoPaintCore.cdrUnit.cdrMillimeter, PhotoPaintCore.cdrUnit.cdrCentimeter, PhotoPaintCore.cdrUnit.cdrPixel
                    updateCurrentImage()
                    ' Unlike Crop and Stretch, the Resize tab has no pixel size limit.
                    If currentTab = "Resize" Then
                        cropOff()
                        bleedOff()
                        resizeOn()
                        ReSizeButton.IsEnabled = False
                        CropButton.IsEnabled = True
                        BleedButton.IsEnabled = True
                    ElseIf currentTab = "Crop" Then
                        ' Over the 14250-pixel limit, the Crop tab keeps its tab button states but
                        ' leaves all tool controls off; the Stretch tab below does the same.
                        If imageWidth > 14250 Or imageHeight > 14250 Then


                            cropOff()
                            bleedOff()
                            resizeOff()

                            CropButton.IsEnabled = False
                            ReSizeButton.IsEnabled = True
                            BleedButton.IsEnabled = True
                        Else

                            cropOn()
                            bleedOff()
                            resizeOff()

                            CropButton.IsEnabled = False
                            ReSizeButton.IsEnabled = True
                            BleedButton.IsEnabled = True
                        End If
                    ElseIf currentTab = "Stretch" Then
                        If imageWidth > 14250 Or imageHeight > 14250 Then

                            cropOff()
                            bleedOff()
                            resizeOff()

                            BleedButton.IsEnabled = False
                            ReSizeButton.IsEnabled = True
                            CropButton.IsEnabled = True

                        Else

                            cropOff()
                            bleedOn()
                            resizeOff()

                            BleedButton.IsEnabled = False
                            ReSizeButton.IsEnabled = True
                            CropButton.IsEnabled = True
                            If StretchTypeOn = "MirrorOption" Then
                                StretchTypeMirror.IsEnabled = False
                                StretchTypeBleed.IsEnabled = True
                            Else

                                StretchTypeMirror.IsEnabled = True
                                StretchTypeBleed.IsEnabled = False
                            End If

                        End If

                    End If

                    ' This is reached only on the Crop tab within the size limit, because every
                    ' other branch above calls cropOff, which clears ajustSizeInProgress. The mask
                    ' size is read back into the crop boxes in display units, and the docker's own
                    ' tool is restored.
                    If ajustSizeInProgress Then
                        ajustSizeInProgress = False

                        ajustCropButton.IsEnabled = True
                        ' Writing the width box remakes the mask from the boxes, so the height is read first.
                        Dim maskHeight = CorelPP.ActiveDocument.Mask.SizeHeight
                        newImageSizeX.Text = fromPixels(currentUnit, CorelPP.ActiveDocument.Mask.SizeWidth, documentResolutionX)
                        newImageSizeY.Text = fromPixels(currentUnit, maskHeight, documentResolutionY)
                        If Not currentSetTool = 34501 Then
                            SetActiveTool(34501)
                            currentSetTool = 34501
                        End If
                        ' Focusing the width box selects its whole text through
                        ' newImageSizeX_GotFocus.
                        newImageSizeX.Focus()
                    End If
                Case Else

                    cropOff()
                    bleedOff()
                    resizeOff()
                    ReSizeButton.IsEnabled = False
                    CropButton.IsEnabled = False
                    BleedButton.IsEnabled = False
            End Select

        Else

            cropOff()
            bleedOff()
            resizeOff()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = False


        End If


    End Sub

    ''' <summary>
    ''' Converts a length in the given ruler unit to pixels at the given resolution, treating
    ''' unknown units as inches. For example, 50 mm at 300 dpi gives 50 * 300 / 25.4 = 590.55. The
    ''' result is an untyped Double, so callers that assign it to an Integer round it.
    ''' </summary>
    Function toPixels(ByVal units As Integer, ByVal nonPixelMesure As Double, ByVal documentResolution As Integer)
        If units = PhotoPaintCore.cdrUnit.cdrInch Then
            Return nonPixelMesure * documentResolution
        ElseIf units = PhotoPaintCore.cdrUnit.cdrPixel Then
            Return nonPixelMesure
        ElseIf units = PhotoPaintCore.cdrUnit.cdrMillimeter Then
            Return nonPixelMesure * documentResolution / 25.4    'We have to convert dpi/inch to dpi/mm
        ElseIf units = PhotoPaintCore.cdrUnit.cdrCentimeter Then
            Return nonPixelMesure * documentResolution / 2.54 'We have to convert dpi/inch to dpi/cm
        End If
        Return nonPixelMesure * documentResolution
    End Function

    ''' <summary>
    ''' Inverse of toPixels. pixelMesure is an Integer, so fractional values and numeric strings are
    ''' rounded on the way in, with halves going to even, so 500.5 becomes 500. For example, 600 px
    ''' at 300 dpi gives 2 in, 50.8 mm or 5.08 cm, and unknown units fall back to inches.
    ''' </summary>
    Function fromPixels(ByVal units As Integer, ByVal pixelMesure As Integer, ByVal documentResolution As Integer)
        If units = PhotoPaintCore.cdrUnit.cdrInch Then
            Return pixelMesure / documentResolution
        ElseIf units = PhotoPaintCore.cdrUnit.cdrPixel Then
            Return pixelMesure
        ElseIf units = PhotoPaintCore.cdrUnit.cdrMillimeter Then
            Return pixelMesure / documentResolution * 25.4   'We have to convert dpi/inch to dpi/mm
        ElseIf units = PhotoPaintCore.cdrUnit.cdrCentimeter Then
            Return pixelMesure / documentResolution * 2.54   'We have to convert dpi/inch to dpi/cm
        End If
        Return pixelMesure / documentResolution
    End Function

    ''' <summary>
    ''' Records the unit and writes its localized label beside every size box. The units list is
    ''' read with inch at 0, centimetre at 1, pixel at 2 and millimetre at 3. Any other unit takes
    ''' the inch label, matching the inch fallback of the conversions. The resolution label is dpi
    ''' for every unit.
    ''' </summary>
    Function setUnitsAndResolution(ByVal units As Integer)

        currentUnit = units
        If units = PhotoPaintCore.cdrUnit.cdrInch Then
            currentUnitCode = Prep_and_Stretch_units(0)
            imageResolutionType.Text = "dpi"
            newImageResolutionType.Text = "dpi"
            imageSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            imageSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            imageReSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            imageReSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            newImageSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            newImageSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            bleedUnitType.Text = Prep_and_Stretch_units(0)
            imageStretchValueType.Text = Prep_and_Stretch_units(0)
        ElseIf units = PhotoPaintCore.cdrUnit.cdrPixel Then
            currentUnitCode = Prep_and_Stretch_units(2)
            imageResolutionType.Text = "dpi"
            newImageResolutionType.Text = "dpi"
            imageSizeUnitTypeY.Text = Prep_and_Stretch_units(2)
            imageSizeUnitTypeX.Text = Prep_and_Stretch_units(2)
            imageReSizeUnitTypeY.Text = Prep_and_Stretch_units(2)
            imageReSizeUnitTypeX.Text = Prep_and_Stretch_units(2)
            newImageSizeUnitTypeY.Text = Prep_and_Stretch_units(2)
            newImageSizeUnitTypeX.Text = Prep_and_Stretch_units(2)
            bleedUnitType.Text = Prep_and_Stretch_units(2)
            imageStretchValueType.Text = Prep_and_Stretch_units(2)
        ElseIf units = PhotoPaintCore.cdrUnit.cdrMillimeter Then
            currentUnitCode = Prep_and_Stretch_units(3)
            imageResolutionType.Text = "dpi"
            newImageResolutionType.Text = "dpi"
            imageSizeUnitTypeY.Text = Prep_and_Stretch_units(3)
            imageSizeUnitTypeX.Text = Prep_and_Stretch_units(3)
            imageReSizeUnitTypeY.Text = Prep_and_Stretch_units(3)
            imageReSizeUnitTypeX.Text = Prep_and_Stretch_units(3)
            newImageSizeUnitTypeY.Text = Prep_and_Stretch_units(3)
            newImageSizeUnitTypeX.Text = Prep_and_Stretch_units(3)
            bleedUnitType.Text = Prep_and_Stretch_units(3)
            imageStretchValueType.Text = Prep_and_Stretch_units(3)
        ElseIf units = PhotoPaintCore.cdrUnit.cdrCentimeter Then
            currentUnitCode = Prep_and_Stretch_units(1)
            imageResolutionType.Text = "dpi"
            newImageResolutionType.Text = "dpi"
            imageSizeUnitTypeY.Text = Prep_and_Stretch_units(1)
            imageSizeUnitTypeX.Text = Prep_and_Stretch_units(1)
            imageReSizeUnitTypeY.Text = Prep_and_Stretch_units(1)
            imageReSizeUnitTypeX.Text = Prep_and_Stretch_units(1)
            newImageSizeUnitTypeY.Text = Prep_and_Stretch_units(1)
            newImageSizeUnitTypeX.Text = Prep_and_Stretch_units(1)
            bleedUnitType.Text = Prep_and_Stretch_units(1)
            imageStretchValueType.Text = Prep_and_Stretch_units(1)
        Else
            currentUnitCode = Prep_and_Stretch_units(0)
            imageResolutionType.Text = "dpi"
            newImageResolutionType.Text = "dpi"
            imageSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            imageSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            imageReSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            imageReSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            newImageSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            newImageSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            bleedUnitType.Text = Prep_and_Stretch_units(0)
            imageStretchValueType.Text = Prep_and_Stretch_units(0)
        End If
        Return "done"
    End Function

    ' Notificaiton de population
    Private Sub imageSizeX_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles imageSizeX.TextChanged
        ' Display boxes are cut to six characters because MaxLength limits only typing, not text
        ' set from code. The assignment raises TextChanged again, which then finds six characters
        ' and stops.
        If imageSizeX.Text.Length > 6 Then
            imageSizeX.Text = imageSizeX.Text.Substring(0, 6)
        End If
    End Sub

    Private Sub imageSizeY_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles imageSizeY.TextChanged
        If imageSizeY.Text.Length > 6 Then
            imageSizeY.Text = imageSizeY.Text.Substring(0, 6)
        End If
    End Sub
    Private Sub imageStretchValue_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles imageStretchValue.TextChanged
        If imageStretchValue.Text.Length > 6 Then
            imageStretchValue.Text = imageStretchValue.Text.Substring(0, 6)
        End If
    End Sub

    ' Resize
    Function resizeOn() As String
        ' In pixel units, the size boxes stay disabled because calculateFromResolution leaves a
        ' pixel count unchanged whatever the resolution, so only the resolution is editable. The
        ' apply button is not enabled here; the edit handlers enable it once the input is valid.
        If CorelPP.ActiveDocument.Rulers.HUnits = PhotoPaintCore.cdrUnit.cdrPixel Then
            imageReSizeUnitTypeX.Visibility = System.Windows.Visibility.Visible
            imageReSizeUnitTypeY.Visibility = System.Windows.Visibility.Visible
            newImageResolutionType.Visibility = System.Windows.Visibility.Visible
            imageReSizeY.IsEnabled = False
            imageReSizeX.IsEnabled = False
            newImageResolution.IsEnabled = True

        Else
            imageReSizeUnitTypeX.Visibility = System.Windows.Visibility.Visible
            imageReSizeUnitTypeY.Visibility = System.Windows.Visibility.Visible
            newImageResolutionType.Visibility = System.Windows.Visibility.Visible
            imageReSizeY.IsEnabled = True
            imageReSizeX.IsEnabled = True
            newImageResolution.IsEnabled = True
        End If

        Return "done"
    End Function

    Function resizeOff() As String

        ' Turns every resize input off, including the apply button, so no resize can be applied
        ' while another tab is shown.
        imageReSizeUnitTypeX.Visibility = System.Windows.Visibility.Hidden
        imageReSizeUnitTypeY.Visibility = System.Windows.Visibility.Hidden
        newImageResolutionType.Visibility = System.Windows.Visibility.Hidden
        imageReSizeButton.IsEnabled = False
        imageReSizeY.IsEnabled = False
        imageReSizeX.IsEnabled = False
        newImageResolution.IsEnabled = False
        Return "done"
    End Function


    ' Crop functions
    Function cropOn() As String

        ' The crop and adjust buttons are left as they are; cropPreview enables them once both
        ' sizes pass validation.
        newImageSizeUnitTypeX.Visibility = System.Windows.Visibility.Visible
        newImageSizeUnitTypeY.Visibility = System.Windows.Visibility.Visible
        newImageSizeX.IsEnabled = True
        newImageSizeY.IsEnabled = True
        clearlCropImage.IsEnabled = True
        Return "done"
    End Function
    Function cropOff() As String

        ' Besides disabling the crop inputs, this ends adjust mode and puts the application back
        ' on tool 34501, so every caller leaving the Crop tab also restores the tool.
        newImageSizeX.IsEnabled = False
        newImageSizeY.IsEnabled = False
        cropImageButton.IsEnabled = False
        ajustCropButton.IsEnabled = False
        clearlCropImage.IsEnabled = False
        newImageSizeUnitTypeX.Visibility = System.Windows.Visibility.Hidden
        newImageSizeUnitTypeY.Visibility = System.Windows.Visibility.Hidden
        If ajustSizeInProgress Then
            ajustSizeInProgress = False
        End If
        If Not currentSetTool = 34501 Then
            SetActiveTool(34501)
            currentSetTool = 34501
        End If
        Return "done"
    End Function


    ' Stretch functions
    Function bleedOn() As String
        ' Both type buttons are enabled here. Callers then disable the one matching StretchTypeOn.
        bleedUnitType.Visibility = System.Windows.Visibility.Visible
        ' The apply button is left to bleedValue_TextChanged and updateCurrentImage, which enable
        ' it for a depth inside the allowed range or for an existing stretch.
        bleedValue.IsEnabled = True
        clearlBleedButton.IsEnabled = True
        StretchTypeBleed.IsEnabled = True
        StretchTypeMirror.IsEnabled = True
        Return "done"
    End Function

    Function bleedOff() As String
        bleedUnitType.Visibility = System.Windows.Visibility.Hidden
        bleedValue.IsEnabled = False
        applyBleedButton.IsEnabled = False
        clearlBleedButton.IsEnabled = False
        StretchTypeBleed.IsEnabled = False
        StretchTypeMirror.IsEnabled = False
        Return "done"
    End Function
    'RESIZE FUNCTIONS

    Private Sub ReSizeButton_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ReSizeButton.GotFocus
        ' Tab buttons turn LightBlue while focused and go back to originalBackgroundColor when
        ' focus leaves; the same pair of handlers is repeated for each button below.
        ReSizeButton.Background = System.Windows.Media.Brushes.LightBlue
    End Sub

    Private Sub ReSizeButton_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ReSizeButton.LostFocus
        ReSizeButton.Background = originalBackgroundColor
    End Sub

    Private Sub CropButton_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CropButton.GotFocus
        CropButton.Background = System.Windows.Media.Brushes.LightBlue
    End Sub

    Private Sub CropButton_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CropButton.LostFocus
        CropButton.Background = originalBackgroundColor

    End Sub

    Private Sub BleedButton_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BleedButton.GotFocus
        BleedButton.Background = System.Windows.Media.Brushes.LightBlue
    End Sub

    Private Sub BleedButton_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BleedButton.LostFocus
        BleedButton.Background = originalBackgroundColor
    End Sub

    ''' <summary>
    ''' Switches to the Resize grid and seeds its boxes from the current values. Each write raises
    ''' that box's TextChanged handler, whose Focus call can move keyboard focus and recompute the
    ''' other boxes. updateCurrentImage runs after the grid is visible so that it applies the Resize
    ''' rules; with the same document, it keeps the values just written.
    ''' </summary>
    Private Sub ReSizeButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ReSizeButton.Click
        If CorelPP.ActiveDocument IsNot Nothing Then

            ResizeGrid.Visibility = System.Windows.Visibility.Visible
            CropGrid.Visibility = System.Windows.Visibility.Hidden
            BleedGrid.Visibility = System.Windows.Visibility.Hidden
            currentTab = "Resize"

            resizeOn()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = True
            BleedButton.IsEnabled = True
            imageReSizeY.Text = imageSizeY.Text
            imageReSizeX.Text = imageSizeX.Text
            newImageResolution.Text = imageResolution.Text
            ' A mask left behind by the Crop tab is removed.
            If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                CorelPP.ActiveDocument.Mask.Delete()
            End If
            updateCurrentImage()
            imageReSizeX.Focus()
        Else

            cropOff()
            bleedOff()
            resizeOff()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = False

        End If
    End Sub
    ''' <summary>
    ''' Applies the typed resolution after checking the boxes. Height is checked first, and only the
    ''' first non-numeric box is marked red. Both sizes must be positive and the resolution at least
    ''' 10, and the resolution box must hold a number because CInt throws on other text. Only DpiX
    ''' and DpiY are written. The function returns True in every case.
    ''' </summary>
    Function resizeImage()
        If Not IsNumeric(imageReSizeY.Text) Then
            imageReSizeY.BorderBrush = System.Windows.Media.Brushes.Red
        ElseIf Not IsNumeric(imageReSizeX.Text) Then
            imageReSizeX.BorderBrush = System.Windows.Media.Brushes.Red
        Else
            newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)
            imageReSizeX.BorderBrush = System.Windows.Media.Brushes.DarkGray
            imageReSizeY.BorderBrush = System.Windows.Media.Brushes.DarkGray

            ' Visual Basic's And evaluates all three tests, and the size tests compare the box
            ' text as numbers.
            If imageReSizeY.Text > 0 And imageReSizeX.Text > 0 And CInt(newImageResolution.Text) > 9 Then
                Me.CorelPP.ActiveDocument.DpiX = newImageResolution.Text
                Me.CorelPP.ActiveDocument.DpiY = newImageResolution.Text
                imageReSizeButton.IsEnabled = False
                ' The refresh finds the same FileName on the visible Resize grid, so it keeps the
                ' entered values and updates only the current-size boxes and limits.
                updateCurrentImage()
            End If
        End If
        imageReSizeX.Focus()

        Return True
    End Function
    Private Sub imageReSizeButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imageReSizeButton.Click
        resizeImage()

    End Sub

    ''' <summary>
    ''' Focus is called here as a method: it moves keyboard focus to the box and returns False when
    ''' the box cannot take focus. While this handler runs, the two size boxes are made
    ''' non-focusable, so the text calculateFromResolution writes into them does not start their own
    ''' recalculation. They become focusable again at the end.
    ''' </summary>
    Private Sub newImageResolution_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles newImageResolution.TextChanged
        If newImageResolution.Focus Then
            newImageResolution.MaxLength = 6
            imageReSizeX.Focusable = False
            imageReSizeY.Focusable = False
            If IsNumeric(newImageResolution.Text) Then

                ' Valid resolutions are 10 to 10000 inclusive. For a 3000-pixel-wide image, 300
                ' gives a width of 10 in inches or 254 in millimetres.
                If CInt(newImageResolution.Text) >= 10 And CInt(newImageResolution.Text) <= 10000 Then
                    calculateFromResolution(currentUnit, newImageResolution.Text)
                    imageReSizeButton.IsEnabled = True

                    imageReSizeX.BorderBrush = System.Windows.Media.Brushes.DarkGray
                    imageReSizeY.BorderBrush = System.Windows.Media.Brushes.DarkGray
                    newImageResolution.BorderBrush = System.Windows.Media.Brushes.DarkGray
                    imageReSizeX.Foreground = System.Windows.Media.Brushes.Black
                    imageReSizeY.Foreground = System.Windows.Media.Brushes.Black
                    newImageResolution.Foreground = System.Windows.Media.Brushes.Black
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)

                Else
                    imageReSizeButton.IsEnabled = False
                    newImageResolution.BorderBrush = System.Windows.Media.Brushes.Red
                    newImageResolution.Foreground = System.Windows.Media.Brushes.Red
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " 10" + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " 10000"

                End If

            Else
                imageReSizeButton.IsEnabled = False
                newImageResolution.BorderBrush = System.Windows.Media.Brushes.Red
                newImageResolution.Foreground = System.Windows.Media.Brushes.Red
                newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " 10" + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " 10000"
            End If
            imageReSizeX.Focusable = True
            imageReSizeY.Focusable = True
        End If
    End Sub

    ''' <summary>
    ''' Wheel up adds 1 and wheel down subtracts 1 inside 10 to 10000, and a value outside that
    ''' range jumps to the nearer bound. At exactly 10000, wheel up changes nothing; at exactly 10,
    ''' wheel down changes nothing. Non-numeric text is replaced with the document's current
    ''' resolution. Each write runs newImageResolution_TextChanged, which recomputes the sizes.
    ''' </summary>
    Private Sub newImageResolution_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles newImageResolution.MouseWheel
        If IsNumeric(newImageResolution.Text) Then

            If e.Delta > 0 Then

                If CInt(newImageResolution.Text) >= 10 And CInt(newImageResolution.Text) < 10000 Then
                    newImageResolution.Text = CInt(newImageResolution.Text) + 1
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)
                ElseIf CInt(newImageResolution.Text) < 10 Then
                    newImageResolution.Text = 10
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " 10" + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " 10000"
                ElseIf CInt(newImageResolution.Text) > 10000 Then
                    newImageResolution.Text = 10000
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " 10" + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " 10000"
                End If
            Else
                If CInt(newImageResolution.Text) > 10 And CInt(newImageResolution.Text) <= 10000 Then
                    newImageResolution.Text = CInt(newImageResolution.Text) - 1
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)
                ElseIf CInt(newImageResolution.Text) < 10 Then
                    newImageResolution.Text = 10
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)
                ElseIf CInt(newImageResolution.Text) > 10000 Then
                    newImageResolution.Text = 10000
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)
                End If
            End If

        Else
            newImageResolution.Text = imageResolution.Text
            newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " 10" + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " 10000"
        End If

    End Sub

    ''' <summary>
    ''' Turns a typed height into a resolution and a matching width. The multiplicator is 25.4 for
    ''' millimetres, 2.54 for centimetres and 1 otherwise. In pixel units resizeOn keeps this box
    ''' disabled, so Focus returns False and the value 1 serves only inches.
    ''' </summary>
    Private Sub imageReSizeY_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles imageReSizeY.TextChanged
        If imageReSizeY.Focus Then
            Dim multiplicator As Double = 1
            If CorelPP.ActiveDocument.Rulers.HUnits = PhotoPaintCore.cdrUnit.cdrMillimeter Then
                multiplicator = 25.4
            ElseIf CorelPP.ActiveDocument.Rulers.HUnits = PhotoPaintCore.cdrUnit.cdrCentimeter Then
                multiplicator = 2.54
            Else
                multiplicator = 1
            End If
            ' The range is the height at 10 dpi (maximum) and at 10000 dpi (minimum). For 2000
            ' pixels that is 200 to 0.2 inches, or 5080 to 5.08 mm.
            resizeHeightMax = imageHeight / 10 * multiplicator
            If resizeHeightMax.Length > 6 Then
                resizeHeightMax = resizeHeightMax.Substring(0, 6)
            End If
            resizeHeightMin = imageHeight / 10000 * multiplicator
            If resizeHeightMin.Length > 6 Then
                resizeHeightMin = resizeHeightMin.Substring(0, 6)
            End If
            ' The other two boxes are made non-focusable so the values written into them below do
            ' not start their own handlers.
            imageReSizeY.MaxLength = 6
            newImageResolution.Focusable = False
            imageReSizeX.Focusable = False
            If IsNumeric(imageReSizeY.Text) Then

                ' Only the minimum is checked directly; a value above the maximum fails the
                ' resolution test below instead, since it gives fewer than 10 dpi.
                If CDbl(imageReSizeY.Text) < CDbl(resizeHeightMin) Then

                    imageReSizeButton.IsEnabled = False
                    imageReSizeY.Foreground = System.Windows.Media.Brushes.Red
                    imageReSizeY.BorderBrush = System.Windows.Media.Brushes.Red
                    imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " " + resizeHeightMin + " " + currentUnitCode + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + resizeHeightMax + " " + currentUnitCode
                Else
                    ' The resolution is pixels divided by inches, rounded by CInt, and the width
                    ' is recomputed from that rounded resolution. For a 3000 by 2000 pixel image
                    ' in inches, typing 8 gives 250 dpi and a width of 12.
                    If imageHeight / (imageReSizeY.Text / multiplicator) >= 10 And imageHeight / (imageReSizeY.Text / multiplicator) <= 10000 Then
                        newImageResolution.Text = CInt(imageHeight / (imageReSizeY.Text / multiplicator))
                        imageReSizeX.Text = imageWidth / CInt(newImageResolution.Text) * multiplicator
                        If imageReSizeX.Text.Length > 6 Then
                            imageReSizeX.Text = imageReSizeX.Text.Substring(0, 6)
                        End If
                        imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6)
                        imageReSizeY.Foreground = System.Windows.Media.Brushes.Black
                        imageReSizeY.BorderBrush = System.Windows.Media.Brushes.DarkGray
                        imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5)
                        imageReSizeX.Foreground = System.Windows.Media.Brushes.Black
                        imageReSizeX.BorderBrush = System.Windows.Media.Brushes.DarkGray
                        imageReSizeButton.IsEnabled = True
                    Else
                        imageReSizeButton.IsEnabled = False
                        imageReSizeY.Foreground = System.Windows.Media.Brushes.Red
                        imageReSizeY.BorderBrush = System.Windows.Media.Brushes.Red
                        imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " " + resizeHeightMin + " " + currentUnitCode + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + resizeHeightMax + " " + currentUnitCode
                    End If

                End If
            Else
                imageReSizeButton.IsEnabled = False
                imageReSizeY.Foreground = System.Windows.Media.Brushes.Red
                imageReSizeY.BorderBrush = System.Windows.Media.Brushes.Red
                imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " " + resizeHeightMin + " " + currentUnitCode + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + resizeHeightMax + " " + currentUnitCode

            End If
            newImageResolution.Focusable = True
            imageReSizeX.Focusable = True
        End If
    End Sub

    ''' <summary>
    ''' Width counterpart of imageReSizeY_TextChanged, with the same range, focus and resolution
    ''' steps and the roles of width and height swapped.
    ''' </summary>
    Private Sub imageReSizeX_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles imageReSizeX.TextChanged
        If imageReSizeX.Focus Then
            Dim multiplicator As Double = 1
            If CorelPP.ActiveDocument.Rulers.HUnits = PhotoPaintCore.cdrUnit.cdrMillimeter Then
                multiplicator = 25.4
            ElseIf CorelPP.ActiveDocument.Rulers.HUnits = PhotoPaintCore.cdrUnit.cdrCentimeter Then
                multiplicator = 2.54
            Else
                multiplicator = 1
            End If
            resizeWidthMax = imageWidth / 10 * multiplicator
            If resizeWidthMax.Length > 6 Then
                resizeWidthMax = resizeWidthMax.Substring(0, 6)
            End If
            resizeWidthMin = imageWidth / 10000 * multiplicator
            If resizeWidthMin.Length > 6 Then
                resizeWidthMin = resizeWidthMin.Substring(0, 6)
            End If


            imageReSizeX.MaxLength = 6
            newImageResolution.Focusable = False
            imageReSizeY.Focusable = False

            If IsNumeric(imageReSizeX.Text) Then

                If CDbl(imageReSizeX.Text) < CDbl(resizeWidthMin) Then
                    imageReSizeButton.IsEnabled = False
                    imageReSizeX.Foreground = System.Windows.Media.Brushes.Red
                    imageReSizeX.BorderBrush = System.Windows.Media.Brushes.Red
                    imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " " + resizeWidthMin + " " + currentUnitCode + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + resizeWidthMax + " " + currentUnitCode


                Else
                    ' For a 3000 by 2000 pixel image in millimetres, typing 254 gives 3000 / (254
                    ' / 25.4) = 300 dpi. The height is then 2000 / 300 * 25.4, shown cut to
                    ' 169.33.
                    If imageWidth / (imageReSizeX.Text / multiplicator) >= 10 And imageWidth / (imageReSizeX.Text / multiplicator) <= 10000 Then


                        newImageResolution.Text = CInt(imageWidth / (imageReSizeX.Text / multiplicator))
                        imageReSizeY.Text = imageHeight / CInt(newImageResolution.Text) * multiplicator
                        If imageReSizeY.Text.Length > 6 Then
                            imageReSizeY.Text = imageReSizeY.Text.Substring(0, 6)
                        End If
                        imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5)
                        imageReSizeX.Foreground = System.Windows.Media.Brushes.Black
                        imageReSizeX.BorderBrush = System.Windows.Media.Brushes.DarkGray
                        imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6)
                        imageReSizeY.Foreground = System.Windows.Media.Brushes.Black
                        imageReSizeY.BorderBrush = System.Windows.Media.Brushes.DarkGray
                        imageReSizeButton.IsEnabled = True
                    Else
                        imageReSizeButton.IsEnabled = False
                        imageReSizeX.Foreground = System.Windows.Media.Brushes.Red
                        imageReSizeX.BorderBrush = System.Windows.Media.Brushes.Red
                        imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " " + resizeWidthMin + " " + currentUnitCode + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + resizeWidthMax + " " + currentUnitCode
                    End If

                End If
            Else
                imageReSizeButton.IsEnabled = False
                imageReSizeX.Foreground = System.Windows.Media.Brushes.Red
                imageReSizeX.BorderBrush = System.Windows.Media.Brushes.Red
                imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " " + resizeWidthMin + " " + currentUnitCode + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + resizeWidthMax + " " + currentUnitCode
            End If
            newImageResolution.Focusable = True
            imageReSizeY.Focusable = True
        End If
    End Sub

    ''' <summary>
    ''' Restores the resize boxes to the current image values.
    ''' </summary>
    Private Sub clearlImageReSize_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles clearlImageReSize.Click
        imageReSizeY.Text = imageSizeY.Text
        imageReSizeX.Text = imageSizeX.Text
        newImageResolution.Text = imageResolution.Text
        ' Each write above can run that box's handler, which may enable the apply button, so the
        ' button is disabled only after all three writes.
        imageReSizeButton.IsEnabled = False
        imageReSizeX.Focus()
    End Sub

    ''' <summary>
    ''' Writes the image size at a given resolution into the resize boxes. Pixel units keep the
    ''' pixel count, and unknown units use inches. Resolution is an Integer, so text passed in is
    ''' converted and any fraction rounded. Results are cut, not rounded, to six characters: 3000
    ''' pixels at 7 dpi is 428.5714... and shows as 428.57.
    ''' </summary>
    Function calculateFromResolution(ByVal CurrentUnit As Integer, ByVal Resolution As Integer) As Integer
        If CurrentUnit = PhotoPaintCore.cdrUnit.cdrInch Then
            imageReSizeX.Text = imageWidth / Resolution
            imageReSizeY.Text = imageHeight / Resolution
        ElseIf CurrentUnit = PhotoPaintCore.cdrUnit.cdrPixel Then
            imageReSizeX.Text = imageWidth
            imageReSizeY.Text = imageHeight
        ElseIf CurrentUnit = PhotoPaintCore.cdrUnit.cdrMillimeter Then
            imageReSizeX.Text = imageWidth / Resolution * 25.4
            imageReSizeY.Text = imageHeight / Resolution * 25.4
        ElseIf CurrentUnit = PhotoPaintCore.cdrUnit.cdrCentimeter Then
            imageReSizeX.Text = imageWidth / Resolution * 2.54
            imageReSizeY.Text = imageHeight / Resolution * 2.54
        Else
            imageReSizeX.Text = imageWidth / Resolution
            imageReSizeY.Text = imageHeight / Resolution
        End If
        If imageReSizeY.Text.Length > 6 Then
            imageReSizeY.Text = imageReSizeY.Text.Substring(0, 6)
        End If
        If imageReSizeX.Text.Length > 6 Then
            imageReSizeX.Text = imageReSizeX.Text.Substring(0, 6)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Resolution at which pixelMesure fills imageReSize in the given unit, rounded to a whole
    ''' number. Math.Round without a mode rounds halves to even. Pixel and unknown units use the
    ''' plain ratio. For example, 3000 pixels over 254 mm gives 300.
    ''' </summary>
    Function calculateNewResolution(ByVal units As Integer, ByVal pixelMesure As Integer, ByVal imageReSize As Double)
        If units = PhotoPaintCore.cdrUnit.cdrInch Then
            Return CInt(Math.Round(pixelMesure / imageReSize, 0))
        ElseIf units = PhotoPaintCore.cdrUnit.cdrMillimeter Then
            Return CInt(Math.Round(pixelMesure / imageReSize * 25.4, 0))
        ElseIf units = PhotoPaintCore.cdrUnit.cdrCentimeter Then
            Return CInt(Math.Round(pixelMesure / imageReSize * 2.54, 0))
        End If
        Return CInt(Math.Round(pixelMesure / imageReSize * 1, 0))
    End Function

    ''' <summary>
    ''' Selecting the whole text on focus makes typing replace the value instead of inserting into
    ''' it.
    ''' </summary>
    Private Sub imageReSizeX_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imageReSizeX.GotFocus
        imageReSizeX.SelectAll()
    End Sub

    Private Sub imageReSizeY_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imageReSizeY.GotFocus
        imageReSizeY.SelectAll()
    End Sub

    Private Sub newImageResolution_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newImageResolution.GotFocus
        newImageResolution.SelectAll()
    End Sub

    Private Sub clearlImageReSize_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles clearlImageReSize.GotFocus
        clearlImageReSize.Background = System.Windows.Media.Brushes.LightBlue
    End Sub

    Private Sub clearlImageReSize_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles clearlImageReSize.LostFocus
        clearlImageReSize.Background = originalBackgroundColor
    End Sub

    Private Sub imageReSizeButton_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imageReSizeButton.GotFocus
        imageReSizeButton.Background = System.Windows.Media.Brushes.LightBlue
    End Sub

    Private Sub imageReSizeButton_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imageReSizeButton.LostFocus
        imageReSizeButton.Background = originalBackgroundButtonColor
    End Sub

    ''' <summary>
    ''' Enter applies the resize only while the apply button is enabled, so the keyboard passes the
    ''' same validation gate as the button.
    ''' </summary>
    Private Sub imageReSizeX_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles imageReSizeX.KeyDown
        If e.Key = System.Windows.Input.Key.Enter Then
            If imageReSizeButton.IsEnabled Then
                resizeImage()
            End If


        End If
    End Sub

    Private Sub imageReSizeY_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles imageReSizeY.KeyDown

        If e.Key = System.Windows.Input.Key.Enter Then
            If imageReSizeButton.IsEnabled Then
                resizeImage()

            End If
        End If
    End Sub


    Private Sub newImageResolution_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles newImageResolution.KeyDown

        If e.Key = System.Windows.Input.Key.Enter Then
            If imageReSizeButton.IsEnabled Then
                resizeImage()

            End If
        End If
    End Sub

    'CROP FUNCTIONS

    Private Sub CropButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CropButton.Click
        ' Switches to the Crop grid with empty size boxes and no mask. Clearing the boxes runs
        ' their TextChanged validation, which marks them red and keeps the crop and adjust buttons
        ' disabled until both boxes hold valid sizes.
        If CorelPP.ActiveDocument IsNot Nothing Then

            ResizeGrid.Visibility = System.Windows.Visibility.Hidden
            CropGrid.Visibility = System.Windows.Visibility.Visible
            BleedGrid.Visibility = System.Windows.Visibility.Hidden
            currentTab = "Crop"
            cropOn()
            ReSizeButton.IsEnabled = True
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = True
            newImageSizeY.Text = ""
            newImageSizeX.Text = ""
            If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                CorelPP.ActiveDocument.Mask.Delete()
            End If
            ' The refresh runs after the grid is visible, so it applies the Crop rules, including
            ' the 14250-pixel limit.
            updateCurrentImage()
            newImageSizeX.Focus()
        Else

            cropOff()
            bleedOff()
            resizeOff()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = False

        End If
    End Sub
    ''' <summary>
    ''' Crops the document to the current mask and resets the tab for the next crop. Without a mask,
    ''' it only resets the inputs, adjust mode and tool. It returns True in every case.
    ''' </summary>
    Function cropImage()
        If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
            newImageSizeX.Text = ""
            newImageSizeY.Text = ""
            ' After the crop, the overlay is turned off and the mask removed, leaving the cropped
            ' document with no selection.
            CorelPP.ActiveDocument.CropToMask()
            CorelPP.ActiveDocument.Mask.Overlay = False
            CorelPP.ActiveDocument.Mask.Delete()
            cropImageButton.IsEnabled = False
            ajustCropButton.IsEnabled = False
            imageWidth = toPixels(currentUnit, imageSizeX.Text, CorelPP.ActiveDocument.DpiX)
            imageHeight = toPixels(currentUnit, imageSizeY.Text, CorelPP.ActiveDocument.DpiY)
            newImageSizeX.IsEnabled = True
            newImageSizeY.IsEnabled = True

            ' The refresh reads the cropped size into imageWidth and imageHeight; the crop boxes
            ' stay empty because the FileName has not changed.
            updateCurrentImage()
            If Not currentSetTool = 34501 Then
                SetActiveTool(34501)
                currentSetTool = 34501
            End If
            ajustSizeInProgress = False
            newImageSizeX.Focus()
        Else
            newImageSizeX.Text = ""
            newImageSizeY.Text = ""
            cropImageButton.IsEnabled = False
            newImageSizeY.IsEnabled = True
            newImageSizeX.IsEnabled = True
            ajustSizeInProgress = False
            If Not currentSetTool = 34501 Then
                SetActiveTool(34501)
                currentSetTool = 34501
            End If
            If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                CorelPP.ActiveDocument.Mask.Delete()
            End If
            ' clearlCropImage.Focus moves focus to the clear button, and when that succeeds, focus
            ' moves on to the width box.
            If clearlCropImage.Focus Then

                newImageSizeX.Focus()

            End If
        End If
        Return True
    End Function

    Private Sub cropImageButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cropImageButton.Click
        cropImage()

    End Sub

    ''' <summary>
    ''' A crop height is valid when it is a number above 0 and no larger than the current image
    ''' height in display units. Invalid input turns the box red, sets a tooltip showing the
    ''' maximum, and disables both crop buttons. Valid input only restores the normal colours and
    ''' leaves the buttons to cropPreview. The function returns True only for valid input.
    ''' </summary>
    Function validateNewImageSizeY()
        ' this  is to validate the size of the mask
        If IsNumeric(newImageSizeY.Text) Then
            If newImageSizeY.Text <= 0 Then
                'Because mask height 0 is a true desaster
                newImageSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + imageSizeY.Text + " " + currentUnitCode
                newImageSizeY.Foreground = System.Windows.Media.Brushes.Red
                newImageSizeY.BorderBrush = System.Windows.Media.Brushes.Red
                ajustCropButton.IsEnabled = False
                cropImageButton.IsEnabled = False
            Else
                If CDbl(newImageSizeY.Text) > CDbl(imageSizeY.Text) Then
                    newImageSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + imageSizeY.Text + " " + currentUnitCode
                    newImageSizeY.Foreground = System.Windows.Media.Brushes.Red
                    newImageSizeY.BorderBrush = System.Windows.Media.Brushes.Red
                    ajustCropButton.IsEnabled = False
                    cropImageButton.IsEnabled = False
                Else
                    newImageSizeY.BorderBrush = System.Windows.Media.Brushes.DarkGray
                    newImageSizeY.Foreground = System.Windows.Media.Brushes.Black
                    Return True
                End If
            End If
        Else
            newImageSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + imageSizeY.Text + " " + currentUnitCode
            newImageSizeY.Foreground = System.Windows.Media.Brushes.Red
            newImageSizeY.BorderBrush = System.Windows.Media.Brushes.Red
            ajustCropButton.IsEnabled = False
            cropImageButton.IsEnabled = False
        End If
        Return False
    End Function

    ''' <summary>
    ''' Width counterpart of validateNewImageSizeY, checked against imageSizeX; on success it also
    ''' resets the tooltip.
    ''' </summary>
    Function validateNewImageSizeX()
        ' this  is to validate the size of the mask
        If IsNumeric(newImageSizeX.Text) Then
            If newImageSizeX.Text <= 0 Then
                'Because mask width 0 is a true desaster
                newImageSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + imageSizeX.Text + " " + currentUnitCode
                newImageSizeX.Foreground = System.Windows.Media.Brushes.Red
                newImageSizeX.BorderBrush = System.Windows.Media.Brushes.Red
                ajustCropButton.IsEnabled = False
                cropImageButton.IsEnabled = False

            Else
                If CDbl(newImageSizeX.Text) > CDbl(imageSizeX.Text) Then
                    newImageSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + imageSizeX.Text + " " + currentUnitCode
                    newImageSizeX.Foreground = System.Windows.Media.Brushes.Red
                    newImageSizeX.BorderBrush = System.Windows.Media.Brushes.Red
                    ajustCropButton.IsEnabled = False
                    cropImageButton.IsEnabled = False
                Else
                    newImageSizeX.BorderBrush = System.Windows.Media.Brushes.DarkGray
                    newImageSizeX.Foreground = System.Windows.Media.Brushes.Black
                    newImageSizeX.ToolTip = Prep_and_Stretch_Tooltip(5)
                    Return True
                End If


            End If
        Else
            newImageSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + imageSizeX.Text + " " + currentUnitCode
            newImageSizeX.Foreground = System.Windows.Media.Brushes.Red
            newImageSizeX.BorderBrush = System.Windows.Media.Brushes.Red
            ajustCropButton.IsEnabled = False
            cropImageButton.IsEnabled = False
        End If
        Return False
    End Function


    ''' <summary>
    ''' Visual Basic's And does not short-circuit, so both validators run on every change and both
    ''' boxes always show their own state. The preview is built only when both pass.
    ''' </summary>
    Private Sub newImageSizeX_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles newImageSizeX.TextChanged
        newImageSizeX.MaxLength = 6

        If validateNewImageSizeY() And validateNewImageSizeX() Then
            cropPreview()
        End If
    End Sub

    Private Sub newImageSizeY_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles newImageSizeY.TextChanged
        newImageSizeY.MaxLength = 6
        If validateNewImageSizeY() And validateNewImageSizeX() Then
            cropPreview()
        End If

    End Sub

    ''' <summary>
    ''' Switches the application's active tool through its CorelScript object, passing the tool ID
    ''' through unchanged.
    ''' </summary>
    Private Sub SetActiveTool(ByVal toolID As Integer)
        CorelPP.CorelScript().SetActiveTool(toolID)
    End Sub

    ''' <summary>
    ''' Enters adjust mode: the size boxes and this button are disabled, and the application
    ''' switches to tool 34509. Docker_stage_MouseEnter ends the mode when the pointer returns and
    ''' reads the mask size back.
    ''' </summary>
    Private Sub ajustCropButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ajustCropButton.Click
        ajustSizeInProgress = True
        ajustCropButton.IsEnabled = False
        newImageSizeX.IsEnabled = False
        newImageSizeY.IsEnabled = False
        If currentSetTool = 34509 Then

        Else
            SetActiveTool(34509)
            currentSetTool = 34509
        End If
    End Sub
    ''' <summary>
    ''' Copies the mask size into the crop boxes in display units and restores tool 34501.
    ''' </summary>
    Function cropUpdate()
        newImageSizeX.Text = fromPixels(currentUnit, CorelPP.ActiveDocument.Mask.SizeWidth, documentResolutionX)
        newImageSizeY.Text = fromPixels(currentUnit, CorelPP.ActiveDocument.Mask.SizeHeight, documentResolutionY)

        If Not currentSetTool = 34501 Then
            SetActiveTool(34501)
            currentSetTool = 34501
        End If
        Return "done"
    End Function
    ''' <summary>
    ''' Draws the crop as a centred mask. A crop with one side more than five times the other is
    ''' refused and both buttons are disabled: in pixels, 1000 by 150 is refused (750 &lt; 1000)
    ''' while 1000 by 200 passes. The test applies CInt to the box text, so small sizes in inches or
    ''' centimetres are compared as rounded whole numbers; for example, 0.4 becomes 0.
    ''' </summary>
    Function cropPreview()

        If CInt(newImageSizeY.Text) * 5 < CInt(newImageSizeX.Text) Then
            ajustCropButton.IsEnabled = False
            cropImageButton.IsEnabled = False
        ElseIf CInt(newImageSizeX.Text) * 5 < CInt(newImageSizeY.Text) Then
            ajustCropButton.IsEnabled = False
            cropImageButton.IsEnabled = False
        Else
            ' An existing stretch is removed first. This may ask to merge layers, and it crops the
            ' canvas back to the original layer before the mask is laid out.
            If StretchOn Then
                ClearStretch()
            End If

            ' Both sides are converted to pixels with DpiX.
            CropSizeHeight = toPixels(currentUnit, newImageSizeY.Text, CorelPP.ActiveDocument.DpiX)
            CropSizeWidth = toPixels(currentUnit, newImageSizeX.Text, CorelPP.ActiveDocument.DpiX)

            newImageSizeY.BorderBrush = System.Windows.Media.Brushes.DarkGray
            newImageSizeY.Foreground = System.Windows.Media.Brushes.Black
            newImageSizeX.BorderBrush = System.Windows.Media.Brushes.DarkGray
            newImageSizeX.Foreground = System.Windows.Media.Brushes.Black

            CorelPP.ActiveDocument.Mask.SelectAll()
            CorelPP.ActiveDocument.Mask.Overlay = True 'this make the mask overlay on the image
            ajustCropButton.IsEnabled = True
            cropImageButton.IsEnabled = True
            ' Centring: for a 3000-pixel image and a 2000-pixel crop, the mask goes to X 500. Each
            ' position is written only when it differs from the rounded target.
            CorelPP.ActiveDocument.Mask.SetSize(CropSizeWidth, CropSizeHeight)
            If CorelPP.ActiveDocument.Mask.PositionX <> CInt((imageWidth - CropSizeWidth) / 2) Then
                CorelPP.ActiveDocument.Mask.PositionX = (imageWidth - CropSizeWidth) / 2
            End If
            If CorelPP.ActiveDocument.Mask.PositionY <> CInt((imageHeight - CropSizeHeight) / 2) Then
                CorelPP.ActiveDocument.Mask.PositionY = (imageHeight - CropSizeHeight) / 2
            End If
        End If
        Return "done"
    End Function
    ''' <summary>
    ''' Empties the crop boxes, whose validation then marks them red. It also ends adjust mode,
    ''' restores tool 34501 and removes any mask.
    ''' </summary>
    Private Sub clearlCropImage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles clearlCropImage.Click


        newImageSizeX.Text = ""
        newImageSizeY.Text = ""
        cropImageButton.IsEnabled = False
        newImageSizeY.IsEnabled = True
        newImageSizeX.IsEnabled = True
        ajustSizeInProgress = False
        If Not currentSetTool = 34501 Then
            SetActiveTool(34501)
            currentSetTool = 34501
        End If
        If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
            CorelPP.ActiveDocument.Mask.Delete()
        End If
        If clearlCropImage.Focus Then

            newImageSizeX.Focus()

        End If
    End Sub

    Private Sub newImageSizeX_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newImageSizeX.GotFocus
        newImageSizeX.SelectAll()
    End Sub

    Private Sub newImageSizeY_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newImageSizeY.GotFocus
        newImageSizeY.SelectAll()
    End Sub

    Private Sub ajustCropButton_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ajustCropButton.GotFocus
        ajustCropButton.Background = System.Windows.Media.Brushes.LightBlue
    End Sub

    Private Sub ajustCropButton_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ajustCropButton.LostFocus
        ajustCropButton.Background = originalBackgroundColor
    End Sub

    Private Sub clearlCropImage_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles clearlCropImage.GotFocus
        clearlCropImage.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    Private Sub clearlCropImage_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles clearlCropImage.LostFocus
        clearlCropImage.Background = originalBackgroundColor
    End Sub

    Private Sub cropImageButton_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cropImageButton.GotFocus
        cropImageButton.Background = System.Windows.Media.Brushes.LightBlue
    End Sub

    Private Sub cropImageButton_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cropImageButton.LostFocus
        cropImageButton.Background = originalBackgroundButtonColor
    End Sub

    ''' <summary>
    ''' Enter crops only while the crop button is enabled, that is, after cropPreview has accepted
    ''' the sizes.
    ''' </summary>
    Private Sub newImageSizeX_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles newImageSizeX.KeyDown
        If e.Key = System.Windows.Input.Key.Enter Then
            If cropImageButton.IsEnabled Then
                cropImage()

            End If

        End If
    End Sub

    Private Sub newImageSizeY_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles newImageSizeY.KeyDown

        If e.Key = System.Windows.Input.Key.Enter Then

            If cropImageButton.IsEnabled Then
                cropImage()
            End If

        End If
    End Sub
    'BLEED FUNCTIONS
    Private Sub BleedButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BleedButton.Click
        ' Switches to the Stretch grid. The depth box is seeded from the last known stretch depth,
        ' and the type buttons are set so that the selected type's button is the disabled one.
        If CorelPP.ActiveDocument IsNot Nothing Then

            ResizeGrid.Visibility = System.Windows.Visibility.Hidden
            CropGrid.Visibility = System.Windows.Visibility.Hidden
            BleedGrid.Visibility = System.Windows.Visibility.Visible
            currentTab = "Stretch"
            bleedOn()
            ReSizeButton.IsEnabled = True
            CropButton.IsEnabled = True
            BleedButton.IsEnabled = False
            If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                CorelPP.ActiveDocument.Mask.Delete()
            End If
            If StretchOn Then
                bleedValue.Text = imageStretchValue.Text
            Else
                bleedValue.Text = 0
            End If

            If StretchTypeOn = "MirrorOption" Then
                StretchTypeMirror.IsEnabled = False
                StretchTypeBleed.IsEnabled = True
            Else

                StretchTypeMirror.IsEnabled = True
                StretchTypeBleed.IsEnabled = False
            End If
            ' The refresh rescans the layers and overwrites the depth box when a marked stretch
            ' layer exists.
            updateCurrentImage()

            bleedValue.Focus()
        Else

            cropOff()
            bleedOff()
            resizeOff()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = False

        End If
    End Sub

    Private Sub clearlBleedButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles clearlBleedButton.Click
        ClearStretch()
    End Sub
    ''' <summary>
    ''' Undoes a stretch made by applyBleed. The first pass counts the layers that are neither the
    ''' marked stretch layer nor the marked original. If a marker was found and no other layer is
    ''' left, the stretch layer is deleted and the original is used to crop the canvas back;
    ''' otherwise the user must first agree to a merge, and Cancel leaves the document unchanged.
    ''' The docker is refreshed in every case, and the function returns False.
    ''' </summary>
    Function ClearStretch()


        Dim layerCount As Integer
        Dim ActiveLayerError As Boolean = False
        Dim stretchLayerFound As Boolean = False
        Dim originalLayerFound As Boolean = False

        Dim layerDoc As Integer = CorelPP.ActiveDocument.Layers.Count


        If CorelPP.ActiveDocument.Layers.Count > 0 Then


            For layerCount = 1 To CorelPP.ActiveDocument.Layers.Count
                Dim newname As String
                Try
                    newname = CorelPP.ActiveLayer.Name.ToString()
                Catch ex As Exception
                    ActiveLayerError = True

                End Try
                If ActiveLayerError = False Then
                    ' The stretch layer has its marker in URLAddress and its depth in pixels in
                    ' URLComment; the original image layer has its marker in URLComment.
                    If CorelPP.ActiveDocument.Layers(layerCount).URLAddress = "ThisIsTheStretch" Then
                        stretchLayerFound = True
                        layerDoc = layerDoc - 1

                    ElseIf CorelPP.ActiveDocument.Layers(layerCount).URLComment = "ThisisTheOriginal" Then
                        originalLayerFound = True
                        layerDoc = layerDoc - 1

                    End If
                End If
            Next

            If stretchLayerFound Or originalLayerFound Then

                ' layerDoc counts the remaining layers: for 3 layers where one is the stretch and
                ' one the original, layerDoc ends at 1 and the merge needs confirmation.
                If layerDoc = 0 Then
                    For layerCount = 1 To CorelPP.ActiveDocument.Layers.Count
                        Dim newname2 As String

                        Try
                            newname2 = CorelPP.ActiveLayer.Name.ToString()
                        Catch ex2 As Exception
                            ActiveLayerError = True

                        End Try

                        If ActiveLayerError = False Then
                            If CorelPP.ActiveDocument.Layers(layerCount).URLAddress = "ThisIsTheStretch" Then
                                CorelPP.ActiveDocument.Layers(layerCount).Activate()

                                CorelPP.ActiveLayer.Delete()

                            End If
                            If CorelPP.ActiveDocument.Layers(layerCount).URLComment = "ThisisTheOriginal" Then
                                CorelPP.ActiveDocument.Layers(layerCount).Activate()

                                CorelPP.ActiveLayer.URLComment = "" 'We want to make sure, we erease the primary value for the comment. If the user save as to jpeg we do not want to have this value to be included

                                ' A mask made from the original layer crops the canvas back to
                                ' that layer's area before all layers are merged, and the loop
                                ' stops after that merge.
                                CorelPP.ActiveLayer.CreateMask(PhotoPaintCore.pntMaskMode.pntMaskNormal)
                                CorelPP.ActiveDocument.CropToMask()
                                CorelPP.ActiveDocument.Mask.Delete()
                                CorelPP.ActiveDocument.Layers.Merge()
                                Exit For

                            End If


                        End If
                    Next

                Else

                    ' Same steps as the branch above, run only after the user agrees to the merge.
                    If MergeLayersOK() Then
                        For layerCount = 1 To CorelPP.ActiveDocument.Layers.Count
                            Dim newname2 As String

                            Try
                                newname2 = CorelPP.ActiveLayer.Name.ToString()
                            Catch ex2 As Exception
                                ActiveLayerError = True

                            End Try

                            If ActiveLayerError = False Then
                                If CorelPP.ActiveDocument.Layers(layerCount).URLAddress = "ThisIsTheStretch" Then
                                    CorelPP.ActiveDocument.Layers(layerCount).Activate()

                                    CorelPP.ActiveLayer.Delete()

                                End If
                                If CorelPP.ActiveDocument.Layers(layerCount).URLComment = "ThisisTheOriginal" Then
                                    CorelPP.ActiveDocument.Layers(layerCount).Activate()

                                    CorelPP.ActiveLayer.URLComment = "" 'We want to make sure, we erease the primary value for the comment. If the user save as to jpeg we do not want to have this value to be included
                                    CorelPP.ActiveLayer.CreateMask(PhotoPaintCore.pntMaskMode.pntMaskNormal)
                                    CorelPP.ActiveDocument.CropToMask()
                                    CorelPP.ActiveDocument.Mask.Delete()
                                    CorelPP.ActiveDocument.Layers.Merge()
                                    Exit For

                                End If


                            End If
                        Next
                    End If
                End If
            End If
        End If
        updateCurrentImage()
        bleedValue.Focus()

        Return False
    End Function

    ''' <summary>
    ''' Adds a border of the entered depth around the image. Any previous stretch is cleared first,
    ''' so a new depth replaces the old one instead of adding to it. The depth must be above 0 and
    ''' within minBleedDepth to maxBleedDepth in display units, using the limits refreshed by
    ''' ClearStretch's call to updateCurrentImage. The function returns True in every case.
    ''' </summary>
    Function applyBleed()

        If IsNumeric(bleedValue.Text) And bleedValue.Text > 0 Then

            ClearStretch()

            If bleedValue.Text >= minBleedDepth And bleedValue.Text <= maxBleedDepth Then

                ' When the document has layers, they are merged after the user agrees and the
                ' stretch is then built; Cancel leaves the document as ClearStretch left it.
                If CorelPP.ActiveDocument.Layers.Count > 0 Then
                    If MergeLayersOK() Then
                        CorelPP.ActiveDocument.Layers.Merge()

                        If StretchTypeOn = "MirrorOption" Then
                            ' The depth is passed in pixels: 0.5 in at 300 dpi gives 150.
                            StretchMirror(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))

                        Else
                            StretchBleed(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))

                        End If
                        ' The border pieces are merged by selecting all layers except the one
                        ' named Prep_and_Stretch_Objects(0), which the stretch routine gave to the
                        ' active layer. The layer made from the background then gets the stretch
                        ' name, the depth in pixels in URLComment and the marker in URLAddress,
                        ' which updateCurrentImage and ClearStretch read.
                        CorelPP.ActiveDocument.Layers.AllExcluding(Prep_and_Stretch_Objects(0)).CreateSelection()

                        CorelPP.ActiveDocument.Layers.Selection.Merge()

                        CorelPP.ActiveDocument.Background.Activate()

                        CorelPP.ActiveDocument.Background.ConvertToLayer()
                        CorelPP.ActiveLayer.Name = Prep_and_Stretch_Objects(1)
                        CorelPP.ActiveLayer.URLComment = toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX)
                        CorelPP.ActiveLayer.URLAddress = "ThisIsTheStretch"
                        updateCurrentImage()


                        bleedValue.BorderBrush = System.Windows.Media.Brushes.DarkGray
                        bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16)

                    End If

                Else
                    ' Without layers, no merge question is asked and the stretch runs at once.
                    If StretchTypeOn = "MirrorOption" Then
                        StretchMirror(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))
                    Else
                        ' At zoom 200 or 400, the window zoom is moved up by one while
                        ' StretchBleed runs and is put back afterwards; other zoom levels run it
                        ' unchanged.
                        If CorelPP.ActiveWindow.Zoom = 200 Then
                            CorelPP.ActiveWindow.Zoom = 201
                            StretchBleed(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))
                            CorelPP.ActiveWindow.Zoom = 200
                        ElseIf CorelPP.ActiveWindow.Zoom = 400 Then
                            CorelPP.ActiveWindow.Zoom = 401
                            StretchBleed(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))
                            CorelPP.ActiveWindow.Zoom = 400
                        Else
                            StretchBleed(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))
                        End If
                    End If


                    CorelPP.ActiveDocument.Layers.AllExcluding(Prep_and_Stretch_Objects(0)).CreateSelection()

                    CorelPP.ActiveDocument.Layers.Selection.Merge()

                    CorelPP.ActiveDocument.Background.Activate()

                    CorelPP.ActiveDocument.Background.ConvertToLayer()
                    CorelPP.ActiveLayer.Name = Prep_and_Stretch_Objects(1)
                    CorelPP.ActiveLayer.URLComment = toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX)
                    CorelPP.ActiveLayer.URLAddress = "ThisIsTheStretch"
                    updateCurrentImage()


                    bleedValue.BorderBrush = System.Windows.Media.Brushes.DarkGray
                    bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16)
                End If

            Else
                ' For an out-of-range depth, apply is disabled and the tooltip lists the allowed
                ' minimum and maximum in the current unit.
                applyBleedButton.IsEnabled = False
                bleedValue.BorderBrush = System.Windows.Media.Brushes.Red


                bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " " + CType(minBleedDepth, String) + " " + currentUnitCode + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + CType(maxBleedDepth, String) + " " + currentUnitCode
            End If


        Else
            applyBleedButton.IsEnabled = False
            bleedValue.BorderBrush = System.Windows.Media.Brushes.Red
            bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " " + CType(minBleedDepth, String) + " " + currentUnitCode + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + CType(maxBleedDepth, String) + " " + currentUnitCode

        End If

        bleedValue.Focus()
        Return True
    End Function
    Private Sub applyBleedButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles applyBleedButton.Click
        applyBleed()

    End Sub

    Private Sub bleedValue_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles bleedValue.KeyDown

        If e.Key = System.Windows.Input.Key.Enter Then
            If applyBleedButton.IsEnabled Then
                applyBleed()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Live check of the depth box. A depth inside the range enables apply; anything else non-zero
    ''' turns the box red and disables apply. For 1000 by 800 pixels at 300 dpi in inches, the range
    ''' is 0.5 to 1.3333, so 0.25 is refused and 1 is accepted.
    ''' </summary>
    Private Sub bleedValue_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles bleedValue.TextChanged
        bleedValue.MaxLength = 6
        If bleedValue.Text.Length > 6 Then
            bleedValue.Text = bleedValue.Text.Substring(0, 6)
        End If
        If IsNumeric(bleedValue.Text) Then

            ' 0 is a neutral state: normal colours and the range tooltip, with the apply button
            ' left as it was.
            If bleedValue.Text = 0 Then
                bleedValue.BorderBrush = System.Windows.Media.Brushes.DarkGray
                bleedValue.Foreground = System.Windows.Media.Brushes.Black
                bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " " + CType(minBleedDepth, String) + " " + currentUnitCode + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + CType(maxBleedDepth, String) + " " + currentUnitCode
            ElseIf bleedValue.Text >= minBleedDepth And bleedValue.Text <= maxBleedDepth Then

                applyBleedButton.IsEnabled = True
                bleedValue.BorderBrush = System.Windows.Media.Brushes.DarkGray
                bleedValue.Foreground = System.Windows.Media.Brushes.Black
                bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16)
            Else
                applyBleedButton.IsEnabled = False
                bleedValue.BorderBrush = System.Windows.Media.Brushes.Red
                bleedValue.Foreground = System.Windows.Media.Brushes.Red
                bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " " + CType(minBleedDepth, String) + " " + currentUnitCode + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + CType(maxBleedDepth, String) + " " + currentUnitCode
            End If
        Else
            applyBleedButton.IsEnabled = False
            bleedValue.BorderBrush = System.Windows.Media.Brushes.Red
            bleedValue.Foreground = System.Windows.Media.Brushes.Red
            bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16) + System.Environment.NewLine + Prep_and_Stretch_Tooltip(20) + " " + CType(minBleedDepth, String) + " " + currentUnitCode + System.Environment.NewLine + Prep_and_Stretch_Tooltip(21) + " " + CType(maxBleedDepth, String) + " " + currentUnitCode
        End If
    End Sub

    ''' <summary>
    ''' Builds a mirrored border stretchAmount pixels deep. For each of four edge strips and four
    ''' corner squares, it selects all, shrinks the mask to that depth at that place on the
    ''' background, and copies the area into a new named layer. Each copy is then flipped:
    ''' horizontally for the two side strips, vertically for the other two strips, and both ways for
    ''' the corners. A mask keeps the position SelectAll gave it unless a position is set.
    ''' </summary>
    Function StretchMirror(ByVal stretchAmount As Integer)
        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeWidth() = stretchAmount
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Left"

        'Le 'r'Stretch' du c'ote gauche

        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipHorizontal)

        ' Pour le droit.............
        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeWidth() = stretchAmount
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount


        'Copie du c'ot'e droit'
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Right"

        'Le 'r'Stretch' du c'ote droit'

        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipHorizontal)

        '------------------------------------------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------
        'L'op'eration cot'e haut'
        '------------------------------------------------------------------------------------------------------------------------
        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = stretchAmount

        'Copie du c'ot'e sup'erieur
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Bottom"

        'le 'r'Stretch' du c'ote haut'

        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipVertical)

        'Stretch cot'e bas

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = stretchAmount
        CorelPP.ActiveDocument.Mask.PositionY = 0


        'Copie du c'ot'e bas
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Top"

        'Le 'r'Stretch' du c'ote bas'

        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipVertical)

        CorelPP.ActiveLayer.PositionY = 0

        'Stretch pour le coin haut-gauche

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = stretchAmount
        CorelPP.ActiveDocument.Mask.SizeWidth() = stretchAmount
        CorelPP.ActiveDocument.Mask.PositionY = 0

        'Copie du coin haut-gauche
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Top left"

        'Le 'r'Stretch' du coin haut-gauche'

        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipBoth)

        'Stretch pour le coin haut-droit

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = stretchAmount
        CorelPP.ActiveDocument.Mask.SizeWidth() = stretchAmount
        CorelPP.ActiveDocument.Mask.PositionY = 0
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount


        'Copie du coin haut-droit
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Top right"

        'Le 'r'Stretch' du coin haut-droit'

        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipBoth)

        'Stretch pour le coin bas-gauche

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = stretchAmount
        CorelPP.ActiveDocument.Mask.SizeWidth() = stretchAmount

        'Copie du coin bas-gauche
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Bottom left"

        'Le 'r'Stretch' du coin bas-gauche'

        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipBoth)

        'Stretch pour le coin bas-droit

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = stretchAmount
        CorelPP.ActiveDocument.Mask.SizeWidth() = stretchAmount

        CorelPP.ActiveDocument.Mask.PositionY = 10
        CorelPP.ActiveDocument.Mask.PositionX = 10


        ' The last corner square is placed at height minus depth and width minus depth of the
        ' image before the canvas grows.
        CorelPP.ActiveDocument.Mask.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount

        'Copie du coin bas-droit
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Bottom right"

        'Le 'r'Stretch' du coin bas-droit'

        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipBoth)

        ' The background becomes a layer, and PaperSize grows the canvas by twice the depth in
        ' each direction with the given offsets. The active layer is then named
        ' Prep_and_Stretch_Objects(0) and marked as the original for ClearStretch.
        CorelPP.ActiveDocument.Background.ConvertToLayer()

        CorelPP.ActiveDocument.PaperSize(CorelPP.ActiveDocument.SizeWidth + (stretchAmount * 2), CorelPP.ActiveDocument.SizeHeight + (stretchAmount * 2), stretchAmount, -stretchAmount)
        CorelPP.ActiveLayer.Name = Prep_and_Stretch_Objects(0)
        CorelPP.ActiveLayer.URLComment = "ThisisTheOriginal"

        ' Collapse the mask after PaperSize
        CorelPP.ActiveDocument.Mask.Delete()



        '*************************Putting the layers in their place************************



        'The Top layer

        CorelPP.ActiveDocument.Layers("Top").Activate()
        ' Each piece is moved onto an edge of the new canvas. For a 1000 by 800 image and a
        ' 50-pixel depth, the canvas is 1100 by 900, so the pieces on the right go to X 1050 and
        ' those on the far vertical edge go to Y 850.
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0

        'The Bottom Layer

        CorelPP.ActiveDocument.Layers("Bottom").Activate()
        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount


        'The Left Layer

        CorelPP.ActiveDocument.Layers("Left").Activate()
        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0


        'The Right Layer

        CorelPP.ActiveDocument.Layers("Right").Activate()
        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount


        'The top left layer
        CorelPP.ActiveDocument.Layers("Top left").Activate()
        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0

        'The top Right layer
        CorelPP.ActiveDocument.Layers("Top right").Activate()
        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0

        'The bottom left layer
        CorelPP.ActiveDocument.Layers("Bottom left").Activate()
        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0
        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount


        'The bottom Right layer
        CorelPP.ActiveDocument.Layers("Bottom right").Activate()
        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount
        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount

        Return 0
    End Function

    ''' <summary>
    ''' Builds a border by scaling thin pieces instead of copying deep ones. Each strip or corner
    ''' copied from the background is 5 pixels and is flipped as in StretchMirror. After PaperSize,
    ''' each piece is scaled by stretchAmount / 5 to reach the full depth: 50 pixels gives a factor
    ''' of 10 (5 * 10 = 50), and a depth of 52 gives 10.4.
    ''' </summary>
    Function StretchBleed(ByVal stretchAmount As Integer)

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeWidth() = 5
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipHorizontal)
        ' Here each name is set after the flip, the reverse of StretchMirror; both orders act on
        ' the newly pasted active layer.
        CorelPP.ActiveLayer.Name = "Left"
        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeWidth() = 5
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - 5
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipHorizontal)
        CorelPP.ActiveLayer.Name = "Right"

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = 5
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipVertical)
        CorelPP.ActiveLayer.Name = "Bottom"
        '------------------------------------------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------
        'L'op'eration cot'e haut'
        '------------------------------------------------------------------------------------------------------------------------
        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = 5
        CorelPP.ActiveDocument.Mask.PositionY = 0
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipVertical)
        CorelPP.ActiveLayer.Name = "Top"
        '------------------------------------------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------
        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = 5
        CorelPP.ActiveDocument.Mask.SizeWidth() = 5
        CorelPP.ActiveDocument.Mask.PositionY = 0
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipBoth)

        CorelPP.ActiveLayer.Name = "Top left"


        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = 5
        CorelPP.ActiveDocument.Mask.SizeWidth() = 5
        CorelPP.ActiveDocument.Mask.PositionY = 0
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - 5
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipBoth)

        CorelPP.ActiveLayer.Name = "Top right"


        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = 5
        CorelPP.ActiveDocument.Mask.SizeWidth() = 5

        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipBoth)

        CorelPP.ActiveLayer.Name = "Bottom left"

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight() = 5
        CorelPP.ActiveDocument.Mask.SizeWidth() = 5

        CorelPP.ActiveDocument.Mask.PositionY = 10
        CorelPP.ActiveDocument.Mask.PositionX = 10


        CorelPP.ActiveDocument.Mask.PositionY = CorelPP.ActiveDocument.SizeHeight - 5
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - 5

        'Copie du coin bas-droit
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        'Le 'r'Stretch' du coin bas-droit'

        CorelPP.ActiveLayer.Flip(PhotoPaintCore.cdrFlipAxes.cdrFlipBoth)

        CorelPP.ActiveLayer.Name = "Bottom right"

        ' As in StretchMirror, the background becomes a layer and the canvas grows by twice the
        ' depth in each direction before the pieces are scaled and placed.
        CorelPP.ActiveDocument.Background.ConvertToLayer()

        CorelPP.ActiveDocument.PaperSize(CorelPP.ActiveDocument.SizeWidth + (stretchAmount * 2), CorelPP.ActiveDocument.SizeHeight + (stretchAmount * 2), stretchAmount, -stretchAmount)

        CorelPP.ActiveLayer.Name = Prep_and_Stretch_Objects(0)
        CorelPP.ActiveLayer.URLComment = "ThisisTheOriginal"
        CorelPP.ActiveDocument.Mask.Delete()
        CorelPP.ActiveDocument.Layers("Top").Activate()

        ' The scale factor goes in the third argument for the side strips, the fourth for the top
        ' and bottom strips, and both for the corners; the first two arguments are 1 or the
        ' document's half-width or half-height. Each piece is then placed at the same edge
        ' positions as in StretchMirror.
        CorelPP.ActiveDocument.Layers.Selection.Stretch(1, CorelPP.ActiveDocument.SizeHeight / 2, 1, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0
        CorelPP.ActiveDocument.Layers("Bottom").Activate()

        CorelPP.ActiveDocument.Layers.Selection.Stretch(1, CorelPP.ActiveDocument.SizeHeight / 2, 1, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount
        CorelPP.ActiveDocument.Layers("Left").Activate()

        CorelPP.ActiveDocument.Layers.Selection.Stretch(1, 1, stretchAmount / 5, 1)

        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0

        CorelPP.ActiveDocument.Layers("Right").Activate()

        CorelPP.ActiveDocument.Layers.Selection.Stretch(CorelPP.ActiveDocument.SizeWidth / 2, 1, stretchAmount / 5, 1)
        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount

        CorelPP.ActiveDocument.Layers("Top left").Activate()
        CorelPP.ActiveDocument.Layers.Selection.Stretch(CorelPP.ActiveDocument.SizeWidth / 2, CorelPP.ActiveDocument.SizeHeight / 2, stretchAmount / 5, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0


        CorelPP.ActiveDocument.Layers("Top right").Activate()
        CorelPP.ActiveDocument.Layers.Selection.Stretch(CorelPP.ActiveDocument.SizeWidth / 2, CorelPP.ActiveDocument.SizeHeight / 2, stretchAmount / 5, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0

        CorelPP.ActiveDocument.Layers("Bottom left").Activate()
        CorelPP.ActiveDocument.Layers.Selection.Stretch(CorelPP.ActiveDocument.SizeWidth / 2, CorelPP.ActiveDocument.SizeHeight / 2, stretchAmount / 5, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0
        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount

        CorelPP.ActiveDocument.Layers("Bottom right").Activate()
        CorelPP.ActiveDocument.Layers.Selection.Stretch(CorelPP.ActiveDocument.SizeWidth / 2, CorelPP.ActiveDocument.SizeHeight / 2, stretchAmount / 5, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount
        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount

        Return "done"
    End Function

    ''' <summary>
    ''' Exactly one type button is enabled at a time; the disabled one marks the current
    ''' StretchTypeOn, which applyBleed reads.
    ''' </summary>
    Private Sub StretchTypeBleed_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles StretchTypeBleed.Click
        StretchTypeBleed.IsEnabled = False
        StretchTypeMirror.IsEnabled = True
        StretchTypeOn = "BleedOption"
        bleedValue.Focus()
    End Sub

    Private Sub StretchTypeMirror_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles StretchTypeMirror.Click
        StretchTypeBleed.IsEnabled = True
        StretchTypeMirror.IsEnabled = False
        StretchTypeOn = "MirrorOption"
        bleedValue.Focus()
    End Sub

    ''' <summary>
    ''' Selecting the whole depth on focus makes typing replace it.
    ''' </summary>
    Private Sub bleedValue_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles bleedValue.GotFocus
        bleedValue.SelectAll()
    End Sub

    ''' <summary>
    ''' The stretch type and clear buttons go back to originalBackgroundColor when focus leaves.
    ''' </summary>
    Private Sub StretchTypeBleed_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles StretchTypeBleed.GotFocus
        StretchTypeBleed.Background = System.Windows.Media.Brushes.LightBlue
    End Sub

    Private Sub StretchTypeBleed_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles StretchTypeBleed.LostFocus
        StretchTypeBleed.Background = originalBackgroundColor
    End Sub
    Private Sub StretchTypeMirror_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles StretchTypeMirror.GotFocus
        StretchTypeMirror.Background = System.Windows.Media.Brushes.LightBlue
    End Sub

    Private Sub StretchTypeMirror_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles StretchTypeMirror.LostFocus
        StretchTypeMirror.Background = originalBackgroundColor

    End Sub

    Private Sub clearlBleedButton_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles clearlBleedButton.GotFocus
        clearlBleedButton.Background = System.Windows.Media.Brushes.LightBlue
    End Sub

    Private Sub clearlBleedButton_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles clearlBleedButton.LostFocus
        clearlBleedButton.Background = originalBackgroundColor
    End Sub
    ''' <summary>
    ''' The apply button goes back to the fixed brush from the constructor, not to
    ''' originalBackgroundColor.
    ''' </summary>
    Private Sub applyBleedButton_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles applyBleedButton.GotFocus
        applyBleedButton.Background = System.Windows.Media.Brushes.LightBlue
    End Sub

    Private Sub applyBleedButton_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles applyBleedButton.LostFocus
        applyBleedButton.Background = originalBackgroundButtonColor
    End Sub
End Class
