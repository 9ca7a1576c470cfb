' Loads a Sudoku skin from XML, builds the objects that describe how the board is drawn, and
' writes them back. SudokuSkin reads the file and its source images. LoadCanvas then turns the
' first Canvas element into a SkinCanvas, whose constructor builds the grid, cells, input panel,
' three messages and timer. Each of these derives from SkinComponent, which reads the shared
' attributes and cuts its picture out of the canvas bitmap, so LoadSkin must run before
' LoadCanvas. Saving reverses the path: each class writes its own element, and
' UpdateSkinDocFromCanvas splices the canvas text back into the document.
Imports System.Drawing.Imaging
Imports System.Xml
Imports System.IO
Imports System.Drawing

Public Class SudokuSkin
    ''' <summary>
    ''' Folder used for a skin given by a bare name, joined as AppPath &amp; "\" &amp; name &amp;
    ''' ".skn".
    ''' </summary>
    Public AppPath As String
    Private XMLLib As XMLFunctions
    Private pName As String
    Private pCanvas As SkinCanvas
    Private pCanvasFile As String = ""
    Private pCanvasBitmap As Bitmap
    Private pTransFile As String = ""
    Private pTransBitmap As Bitmap
    ''' <summary>
    ''' Stays Color.Empty unless the TransImage element has a transcolor attribute.
    ''' </summary>
    Private pTransColor As Color

    ''' <summary>
    ''' Full path of the loaded skin file; Save writes here when it is given no other name.
    ''' </summary>
    Private skinFile As String
    ''' <summary>
    ''' Kept across loads, since Load replaces its whole content each time.
    ''' </summary>
    Private skinDoc As New XmlDocument
    ''' <summary>
    ''' Document element of skinDoc. It is Nothing when no skin is loaded, which LoadCanvas and
    ''' GetNode test for.
    ''' </summary>
    Private root As XmlElement
    ''' <summary>
    ''' Folder against which image src values without a colon are resolved.
    ''' </summary>
    Private filePath As String
    ''' <summary>
    ''' Name attribute of the Canvas now in pCanvas, used to find that element again when saving.
    ''' </summary>
    Private pCanvasName As String = ""

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal value As String)
            pName = value
        End Set
    End Property
    Public Property Canvas() As SkinCanvas
        Get
            Return pCanvas
        End Get
        Set(ByVal Value As SkinCanvas)
            pCanvas = Value
        End Set
    End Property
    Public Property CanvasFile() As String
        Get
            Return pCanvasFile
        End Get
        Set(ByVal Value As String)
            pCanvasFile = Value
        End Set
    End Property
    Public Property TransFile() As String
        Get
            Return pTransFile
        End Get
        Set(ByVal Value As String)
            pTransFile = Value
        End Set
    End Property
    ''' <summary>
    ''' Source picture that the components cut their images from. TransBitmap is used by GetBitmap
    ''' only when a caller passes it in.
    ''' </summary>
    Public ReadOnly Property CanvasBitmap() As Bitmap
        Get
            Return pCanvasBitmap
        End Get
    End Property
    Public ReadOnly Property TransBitmap() As Bitmap
        Get
            Return pTransBitmap
        End Get
    End Property
    Public ReadOnly Property CanvasName() As String
        Get
            Return pCanvasName
        End Get
    End Property
    Public ReadOnly Property TransColor() As Color
        Get
            Return pTransColor
        End Get
    End Property
    Public ReadOnly Property SkinDocument() As XmlDocument
        Get
            Return skinDoc
        End Get
    End Property
    ''' <summary>
    ''' A name equal to the loaded skin returns True at once, without reloading. A name containing a
    ''' backslash is taken as a path, and the skin's name becomes its file name without extension;
    ''' otherwise the file is AppPath\name.skn. pName is set before the load, so a failure clears it
    ''' along with root, which lets a retry with the same name load again.
    ''' </summary>
    Friend Function LoadSkin(ByVal name As String) As Boolean
        If pName = name Then Return True
        If name.IndexOf("\") >= 0 Then
            skinFile = name
            filePath = Path.GetDirectoryName(skinFile)
            pName = Path.GetFileNameWithoutExtension(skinFile)
        Else
            filePath = AppPath
            skinFile = filePath & "\" & name & ".skn"
            pName = name
        End If
        Try
            skinDoc.Load(skinFile)
            root = skinDoc.DocumentElement
            ' The images are loaded here, before any LoadCanvas, because the components cut their
            ' pictures from CanvasBitmap. Bad image data also fails inside this Try.
            LoadSourceImages()
            Return True
        Catch ex As Exception
            MsgBox("Unable to load skin - error: " & ex.Message, MsgBoxStyle.Exclamation)
            root = Nothing
            pName = ""
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The document is refreshed from the canvas first, so changes made to the component objects
    ''' reach the file. An empty name saves over the file the skin was loaded from, and errors are
    ''' shown rather than thrown.
    ''' </summary>
    Friend Sub Save(Optional ByVal name As String = "", Optional ByVal includeImages As Boolean = False)
        UpdateSkinDocFromCanvas()
        If name = "" Then name = skinFile
        Try
            skinDoc.Save(name)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Friend Sub UpdateSkinDocFromCanvas()
        Dim canvasNode As XmlElement
        Dim innerText As String = ""

        canvasNode = XMLFunctions.SelectSingleNode(root, "Canvases")
        Try
            ' Every child of Canvases is carried over: the Canvas whose name attribute matches
            ' CanvasName is replaced by pCanvas.XML, and the others are kept as they are.
            For Each cnode As XmlNode In canvasNode.ChildNodes
                If cnode.Name = "Canvas" AndAlso CType(cnode, XmlElement).GetAttribute("name") = pCanvasName Then
                    innerText &= pCanvas.XML
                Else
                    innerText &= cnode.OuterXml
                End If
            Next
            ' Setting InnerXml rebuilds every child from the joined text in one step, keeping the
            ' Canvas elements in their original order.
            canvasNode.InnerXml = innerText
            ' The whole document is reparsed from its own text, so root has to be fetched again
            ' from the new document element.
            skinDoc.LoadXml(skinDoc.InnerXml)
            root = skinDoc.DocumentElement

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Embedded image data in an element's text takes priority. The src attribute is used to load a
    ''' file only when that text is empty, though it is always recorded in CanvasFile or TransFile.
    ''' </summary>
    Private Sub LoadSourceImages()
        Dim simgnode As XmlElement = XMLFunctions.SelectSingleNode(root, "CanvasImage")
        pCanvasFile = XMLFunctions.GetAttrib(simgnode, "src")
        pCanvasBitmap = LoadImageFromNode(simgnode)
        If pCanvasBitmap Is Nothing Then pCanvasBitmap = LoadImageFromFile(pCanvasFile)

        ' TransImage is optional, so an earlier skin's values are cleared first.
        pTransFile = ""
        pTransBitmap = Nothing
        pTransColor = Color.Empty
        simgnode = XMLFunctions.SelectSingleNode(root, "TransImage")
        If simgnode Is Nothing Then Exit Sub
        pTransFile = XMLFunctions.GetAttrib(simgnode, "src")
        pTransBitmap = LoadImageFromNode(simgnode)
        If pTransBitmap Is Nothing Then pTransBitmap = LoadImageFromFile(pTransFile)
        If simgnode.HasAttribute("transcolor") Then pTransColor = XMLFunctions.ConvertToColor(simgnode.GetAttribute("transcolor"))
    End Sub
    ''' <summary>
    ''' Returns Nothing for a missing element or empty text, which is what sends LoadSourceImages on
    ''' to the file fallback. Text that is not valid base64 throws, and LoadSkin reports the error.
    ''' </summary>
    Private Function LoadImageFromNode(ByVal imgnode As XmlElement) As Bitmap
        If imgnode Is Nothing Then Return Nothing
        If imgnode.InnerText.Length = 0 Then Return Nothing

        Dim bytes() As Byte = Convert.FromBase64String(imgnode.InnerText)
        Return New Bitmap(New MemoryStream(bytes))
    End Function
    ''' <summary>
    ''' A src containing a colon is taken as an absolute path, and any other as relative to the
    ''' skin's folder. An empty src or a missing file gives Nothing, because the function then ends
    ''' without a Return.
    ''' </summary>
    Private Function LoadImageFromFile(ByVal src As String) As Bitmap
        If src.Length = 0 Then Return Nothing
        If src.IndexOf(":") < 0 Then src = filePath & "\" & src
        If File.Exists(src) Then
            Return New Bitmap(src)
        End If
    End Function

    ''' <summary>
    ''' Fails with a message when no skin is loaded. Otherwise it replaces pCanvas with a new
    ''' SkinCanvas, which rebuilds every component and cuts all their images again.
    ''' </summary>
    Friend Function LoadCanvas(ByVal name As String) As Boolean
        If root Is Nothing Then
            MsgBox("No skin loaded")
            Return False
        End If

        ' The first Canvas element is used whatever name is passed. Its own name is recorded, for
        ' UpdateSkinDocFromCanvas to match against.
        Dim imgnode As XmlElement = XMLFunctions.SelectSingleNode(root, "Canvases/Canvas")
        pCanvas = New SkinCanvas(Me, imgnode)
        pCanvasName = XMLFunctions.GetAttrib(imgnode, "name")
        Return True
    End Function
    ''' <summary>
    ''' Finds an element by path below the document element, or gives Nothing when no skin is
    ''' loaded.
    ''' </summary>
    Friend Function GetNode(ByVal path As String) As XmlElement
        If root Is Nothing Then Return Nothing
        Return XMLFunctions.SelectSingleNode(root, path)
    End Function

    ''' <summary>
    ''' Copies srcRect from srcBitmap, or from the canvas bitmap when none is given, into a new
    ''' bitmap of width by height, scaling as needed. For example, a 52 by 52 rectangle with width
    ''' and height 26 is drawn at half size. A zero width or height takes the rectangle's own value,
    ''' and a final width of 0 gives Nothing.
    ''' </summary>
    Friend Function GetBitmap(ByVal srcRect As Rectangle, Optional ByVal srcBitmap As Bitmap = Nothing, _
                                Optional ByVal width As Short = 0, Optional ByVal height As Short = 0, _
                                Optional ByVal makeTransparent As Boolean = False) As Bitmap
        If srcBitmap Is Nothing Then srcBitmap = pCanvasBitmap
        If srcBitmap Is Nothing Then Return Nothing

        If width = 0 Then width = srcRect.Width
        If height = 0 Then height = srcRect.Height
        If width = 0 Then Return Nothing

        Dim gbm As Bitmap = New Bitmap(width, height)
        Dim gr As Graphics = Graphics.FromImage(gbm)
        Dim rs As New Rectangle(0, 0, width, height)

        If makeTransparent Then
            Dim ia As New ImageAttributes
            Dim mcolor As Color
            ' The key color is sampled one pixel in from the rectangle's top-left corner. Because
            ' the low and high keys are equal, exactly that color, and no other, is drawn
            ' transparent.
            mcolor = srcBitmap.GetPixel(srcRect.X + 1, srcRect.Y + 1)
            ia.SetColorKey(mcolor, mcolor)
            gr.DrawImage(srcBitmap, rs, srcRect.X, srcRect.Y, srcRect.Width, srcRect.Height, GraphicsUnit.Pixel, ia)
            ia.Dispose()
        Else
            gr.DrawImage(srcBitmap, rs, srcRect, GraphicsUnit.Pixel)
        End If
        gr.Dispose()
        Return gbm
    End Function

    ''' <summary>
    ''' Builds a skin document holding only the CanvasImage src and the current canvas; no embedded
    ''' image data and no TransImage are written. Attributes are built with apostrophes, which the
    ''' last step turns into double quotes.
    ''' </summary>
    Friend Function XML() As String
        Dim ret As String = "<SudokuSkin><CanvasImage src='" & pCanvasFile & "'/>"
        ret &= "<Canvases>" & pCanvas.XML & "</Canvases>"
        ret &= "</SudokuSkin>"
        Return ret.Replace("'"c, """"c)
    End Function

End Class

''' <summary>
''' Shared base of every skin part. It reads size, location, colors, the border flag and the source
''' rectangle from one element, and writes them back through XMLAttribs.
''' </summary>
Public Class SkinComponent
    Private XMLLib As XMLFunctions
    Private pBackColor As Color
    Private pForeColor As Color
    Private pSize As Size
    Private pLocation As Point
    Private pSourceRect As Rectangle
    Private pDrawBorder As Boolean
    Private pImage As Bitmap
    ''' <summary>
    ''' Kept so the constructor can cut this part's image from the skin's canvas bitmap.
    ''' </summary>
    Private baseskin As SudokuSkin

    Public Property BackColor() As Color
        Get
            Return pBackColor
        End Get
        Set(ByVal Value As Color)
            pBackColor = Value
        End Set
    End Property
    Public Property ForeColor() As Color
        Get
            Return pForeColor
        End Get
        Set(ByVal Value As Color)
            pForeColor = Value
        End Set
    End Property
    Public Property Size() As Size
        Get
            Return pSize
        End Get
        Set(ByVal Value As Size)
            pSize = Value
        End Set
    End Property
    Public Property Location() As Point
        Get
            Return pLocation
        End Get
        Set(ByVal Value As Point)
            pLocation = Value
        End Set
    End Property
    Public Property SourceRect() As Rectangle
        Get
            Return pSourceRect
        End Get
        Set(ByVal Value As Rectangle)
            pSourceRect = Value
        End Set
    End Property
    Public Property DrawBorder() As Boolean
        Get
            Return pDrawBorder
        End Get
        Set(ByVal Value As Boolean)
            pDrawBorder = Value
        End Set
    End Property
    Public Property Image() As Bitmap
        Get
            Return pImage
        End Get
        Set(ByVal Value As Bitmap)
            pImage = Value
        End Set
    End Property
    ''' <summary>
    ''' The defaults are the system control color and black. With no element these stay, and size,
    ''' location and image stay empty.
    ''' </summary>
    Sub New(ByVal skin As SudokuSkin, ByVal node As XmlElement)
        baseskin = skin
        pBackColor = SystemColors.Control
        pForeColor = Color.Black
        If node Is Nothing Then Exit Sub
        ' The size attribute is read as a point and then turned into a Size.
        Dim pt As Point = XMLFunctions.GetPointAttrib(node, "size")
        pSize = New Size(pt.X, pt.Y)
        pLocation = XMLFunctions.GetPointAttrib(node, "location")
        If node.HasAttribute("backcolor") Then pBackColor = XMLFunctions.ConvertToColor(node.GetAttribute("backcolor"))
        If node.HasAttribute("forecolor") Then pForeColor = XMLFunctions.ConvertToColor(node.GetAttribute("forecolor"))
        pDrawBorder = XMLFunctions.GetBoolAttrib(node, "drawborder")
        pSourceRect = XMLFunctions.GetRectAttrib(node, "sourcerect")
        ' The image is scaled to Size. A zero size width or height falls back, inside GetBitmap,
        ' to the rectangle's own dimensions.
        If Not pSourceRect.IsEmpty Then
            pImage = baseskin.GetBitmap(pSourceRect, , pSize.Width, pSize.Height)
        End If
    End Sub
    ''' <summary>
    ''' Returns the shared attributes with no leading space, so callers add one after the element
    ''' name. backcolor is written only when its alpha is above 0, so Color.Empty and fully
    ''' transparent colors are dropped. forecolor is left out when pure black, which reloads as the
    ''' black default. drawborder and sourcerect appear only when set.
    ''' </summary>
    Protected Function XMLAttribs() As String
        Dim ret As String = "size='" & XMLFunctions.SizeToString(pSize) & "' location='" & XMLFunctions.PointToString(pLocation) & "'"
        If pBackColor.A > 0 Then ret &= " backcolor='" & XMLFunctions.ColorToString(pBackColor) & "'"
        If pForeColor.R > 0 Or pForeColor.G > 0 Or pForeColor.B > 0 Then ret &= " forecolor='" & XMLFunctions.ColorToString(pForeColor) & "'"
        If pDrawBorder Then ret &= " drawborder='True'"
        If Not pSourceRect.IsEmpty Then ret &= " sourcerect='" & XMLFunctions.RectToString(pSourceRect) & "'"
        Return ret
    End Function
    ''' <summary>
    ''' Fonts are written as the invariant text of FontConverter, e.g. "Tahoma, 12pt, style=Bold".
    ''' </summary>
    Protected Shared Function StringToFont(ByVal text As String) As Font
        Return CType(New FontConverter().ConvertFromInvariantString(text), Font)
    End Function
    ''' <summary>
    ''' Writes the invariant text form that StringToFont reads back.
    ''' </summary>
    Protected Shared Function FontToString(ByVal f As Font) As String
        Return New FontConverter().ConvertToInvariantString(f)
    End Function

End Class
''' <summary>
''' One board layout: its own size, background color and optional picture, plus the grid, input
''' panel, three messages and timer built from its child elements.
''' </summary>
Public Class SkinCanvas
    Private XMLLib As XMLFunctions
    Private pName As String = ""
    Private pBackColor As Color = Color.White
    Private pImage As Bitmap
    Private pSize As Size
    Private pSourceRect As Rectangle
    Private pGrid As SkinGrid
    Private pInputPanel As SkinInputPanel
    Private pMessage As SkinMessage
    Private pPauseMess As SkinMessage
    Private pCongratMess As SkinMessage
    Private pTimer As SkinTimer
    Private baseSkin As SudokuSkin

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
        End Set
    End Property
    Public Property BackColor() As Color
        Get
            Return pBackColor
        End Get
        Set(ByVal Value As Color)
            pBackColor = Value
        End Set
    End Property
    Public ReadOnly Property Grid() As SkinGrid
        Get
            Return pGrid
        End Get
    End Property
    Public ReadOnly Property InputPanel() As SkinInputPanel
        Get
            Return pInputPanel
        End Get
    End Property
    Public ReadOnly Property Message() As SkinMessage
        Get
            Return pMessage
        End Get
    End Property
    Public ReadOnly Property PauseMess() As SkinMessage
        Get
            Return pPauseMess
        End Get
    End Property
    Public ReadOnly Property CongratMess() As SkinMessage
        Get
            Return pCongratMess
        End Get
    End Property
    Public ReadOnly Property Timer() As SkinTimer
        Get
            Return pTimer
        End Get
    End Property
    Public Property Image() As Bitmap
        Get
            Return pImage
        End Get
        Set(ByVal Value As Bitmap)
            pImage = Value
        End Set
    End Property
    Public Property Size() As Size
        Get
            Return pSize
        End Get
        Set(ByVal Value As Size)
            pSize = Value
        End Set
    End Property

    ''' <summary>
    ''' With no node, the name stays empty and every child part stays Nothing.
    ''' </summary>
    Sub New(ByVal skin As SudokuSkin, ByVal node As XmlElement)
        baseSkin = skin
        If node Is Nothing Then Exit Sub
        pName = XMLFunctions.GetAttrib(node, "name")
        Dim pt As Point = XMLFunctions.GetPointAttrib(node, "size")
        pSize = New Size(pt.X, pt.Y)
        If node.HasAttribute("backcolor") Then pBackColor = XMLFunctions.ConvertToColor(node.GetAttribute("backcolor"))
        pSourceRect = XMLFunctions.GetRectAttrib(node, "sourcerect")
        If Not pSourceRect.IsEmpty Then
            pImage = baseSkin.GetBitmap(pSourceRect, , pSize.Width, pSize.Height)
        End If
        ' Each child part is built even when its element is missing, since the components accept
        ' Nothing and keep their defaults. Once a node is given, these properties are therefore
        ' never Nothing. Passing skin lets every part cut from the same canvas bitmap.
        pGrid = New SkinGrid(skin, XMLFunctions.SelectSingleNode(node, "Grid"))
        pInputPanel = New SkinInputPanel(skin, XMLFunctions.SelectSingleNode(node, "InputPanel"))
        pMessage = New SkinMessage(skin, XMLFunctions.SelectSingleNode(node, "Message"))
        pPauseMess = New SkinMessage(skin, XMLFunctions.SelectSingleNode(node, "PauseMessage"))
        pCongratMess = New SkinMessage(skin, XMLFunctions.SelectSingleNode(node, "CongratMessage"))
        pTimer = New SkinTimer(skin, XMLFunctions.SelectSingleNode(node, "Timer"))
    End Sub

    ''' <summary>
    ''' Unlike the components, the canvas always writes backcolor.
    ''' </summary>
    Public Function XML() As String
        Dim ret As String = "<Canvas name='" & pName & "' size='" & XMLFunctions.SizeToString(pSize) & "'"
        ret &= " backcolor='" & XMLFunctions.ColorToString(pBackColor) & "'"
        If Not pSourceRect.IsEmpty Then ret &= " sourcerect='" & XMLFunctions.RectToString(pSourceRect) & "'"
        ret &= ">"
        ret &= pGrid.XML() & pInputPanel.XML() & pMessage.XML
        ' SkinMessage always writes a Message element, so the pause and congratulation text is
        ' renamed to the element names the constructor reads.
        Dim retmess As String = pPauseMess.XML
        ret &= retmess.Replace("Message", "PauseMessage")
        retmess = pCongratMess.XML
        ret &= retmess.Replace("Message", "CongratMessage")
        ret &= pTimer.XML() & "</Canvas>"

        Return ret.Replace("'"c, """"c)
    End Function
End Class
''' <summary>
''' The board area. It adds thin and thick line colors to the shared attributes and holds the cell
''' settings from its Cells child.
''' </summary>
Public Class SkinGrid
    Inherits SkinComponent
    Private XMLLib As XMLFunctions
    Private pThinLineColor As Color = Color.LightSteelBlue
    Private pThickLineColor As Color = Color.SteelBlue
    Private pCells As SkinCell

    Public Property ThinLineColor() As Color
        Get
            Return pThinLineColor
        End Get
        Set(ByVal Value As Color)
            pThinLineColor = Value
        End Set
    End Property
    Public Property ThickLineColor() As Color
        Get
            Return pThickLineColor
        End Get
        Set(ByVal Value As Color)
            pThickLineColor = Value
        End Set
    End Property
    Public ReadOnly Property Cells() As SkinCell
        Get
            Return pCells
        End Get
    End Property

    ''' <summary>
    ''' With no Grid element, pCells stays Nothing, which XML checks for. A Grid without a Cells
    ''' child still gets a SkinCell, built from Nothing with its defaults.
    ''' </summary>
    Public Sub New(ByVal skin As SudokuSkin, ByVal node As XmlElement)
        MyBase.New(skin, node)
        If node Is Nothing Then Exit Sub
        If node.HasAttribute("thincolor") Then pThinLineColor = XMLFunctions.ConvertToColor(node.GetAttribute("thincolor"))
        If node.HasAttribute("thickcolor") Then pThickLineColor = XMLFunctions.ConvertToColor(node.GetAttribute("thickcolor"))
        node = XMLFunctions.SelectSingleNode(node, "Cells")
        pCells = New SkinCell(skin, node)

    End Sub

    Public Function XML() As String
        Dim ret As String = "<Grid " & XMLAttribs() _
                             & " thincolor='" & XMLFunctions.ColorToString(pThinLineColor) & "'" _
                             & " thickcolor='" & XMLFunctions.ColorToString(pThickLineColor) & "'>"
        If Not pCells Is Nothing Then ret &= pCells.XML
        ret &= "</Grid>"
        Return ret
    End Function
End Class
''' <summary>
''' The grid's cells. Size is the cell's width in pixels, so 26 fills a 240-pixel grid. The
''' number images are cut from the canvas by their Number elements when UseImages is set.
''' </summary>
Public Class SkinCell
    Inherits SkinComponent
    Private pInputColor As Color = Color.Blue
    Private pFixedColor As Color = Color.Black
    Private pHiLiteColor As Color = Color.Red
    Private pOpponentColor As Color = Color.Gray
    Private pPossibColor As Color = Color.DarkGray
    Private pTxtFont As Font = New Font("Tahoma", 12, FontStyle.Bold)
    Private pPossibFont As Font = New Font("Tahoma", 6, FontStyle.Regular)
    Private pUseImages As Boolean
    ''' <summary>
    ''' Indexes 0 to 8, filled from the Number elements in document order.
    ''' </summary>
    Private pNumberImages(8) As SkinComponent

    ''' <summary>
    ''' Shadows the base Size with the cell width alone, so the height in the size attribute is not
    ''' reachable through this property.
    ''' </summary>
    Public Shadows ReadOnly Property Size() As Short
        Get
            Return CShort(MyBase.Size.Width)
        End Get
    End Property
    Public Property InputColor() As Color
        Get
            Return pInputColor
        End Get
        Set(ByVal Value As Color)
            pInputColor = Value
        End Set
    End Property
    Public Property FixedColor() As Color
        Get
            Return pFixedColor
        End Get
        Set(ByVal Value As Color)
            pFixedColor = Value
        End Set
    End Property
    Public Property HiLiteColor() As Color
        Get
            Return pHiLiteColor
        End Get
        Set(ByVal Value As Color)
            pHiLiteColor = Value
        End Set
    End Property
    Public Property OpponentColor() As Color
        Get
            Return pOpponentColor
        End Get
        Set(ByVal Value As Color)
            pOpponentColor = Value
        End Set
    End Property
    Public ReadOnly Property PossibColor() As Color
        Get
            Return pPossibColor
        End Get
    End Property
    Public ReadOnly Property TxtFont() As Font
        Get
            Return pTxtFont
        End Get
    End Property
    Public ReadOnly Property PossibFont() As Font
        Get
            Return pPossibFont
        End Get
    End Property
    Public ReadOnly Property UseImages() As Boolean
        Get
            Return pUseImages
        End Get
    End Property
    Public ReadOnly Property NumberImages() As SkinComponent()
        Get
            Return pNumberImages
        End Get
    End Property

    ''' <summary>
    ''' Colors and fonts keep their defaults unless the matching attribute is present. Fonts use the
    ''' FontConverter text form.
    ''' </summary>
    Public Sub New(ByVal skin As SudokuSkin, ByVal node As XmlElement)
        MyBase.New(skin, node)
        Dim i As Short
        Dim numberNodes As XmlNodeList = Nothing
        If Not node Is Nothing Then
            If node.HasAttribute("inputcolor") Then pInputColor = XMLFunctions.ConvertToColor(node.GetAttribute("inputcolor"))
            If node.HasAttribute("fixedcolor") Then pFixedColor = XMLFunctions.ConvertToColor(node.GetAttribute("fixedcolor"))
            If node.HasAttribute("hilitecolor") Then pHiLiteColor = XMLFunctions.ConvertToColor(node.GetAttribute("hilitecolor"))
            If node.HasAttribute("oppcolor") Then pOpponentColor = XMLFunctions.ConvertToColor(node.GetAttribute("oppcolor"))
            If node.HasAttribute("possibcolor") Then pPossibColor = XMLFunctions.ConvertToColor(node.GetAttribute("possibcolor"))
            If node.HasAttribute("font") Then pTxtFont = StringToFont(node.GetAttribute("font"))
            If node.HasAttribute("possibfont") Then pPossibFont = StringToFont(node.GetAttribute("possibfont"))
            pUseImages = XMLFunctions.GetBoolAttrib(node, "useimages")
            numberNodes = node.SelectNodes("Number")
        End If
        ' Number elements missing from the XML give parts without an image.
        For i = 0 To 8
            ' Number elements past the ninth are ignored, and missing ones still get an empty
            ' part, so all nine entries are always set.
            If Not numberNodes Is Nothing AndAlso i < numberNodes.Count Then
                pNumberImages(i) = New SkinComponent(skin, CType(numberNodes(i), XmlElement))
            Else
                pNumberImages(i) = New SkinComponent(skin, Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every color and both fonts are always written.
    ''' </summary>
    Public Function XML() As String
        Dim ret As String = "<Cells " & XMLAttribs() _
                             & " inputcolor='" & XMLFunctions.ColorToString(pInputColor) & "'" _
                             & " fixedcolor='" & XMLFunctions.ColorToString(pFixedColor) & "'" _
                             & " hilitecolor='" & XMLFunctions.ColorToString(pHiLiteColor) & "'" _
                             & " oppcolor='" & XMLFunctions.ColorToString(pOpponentColor) & "'" _
                             & " possibcolor='" & XMLFunctions.ColorToString(pPossibColor) & "'" _
                             & " font='" & FontToString(pTxtFont) & "' possibfont='" & FontToString(pPossibFont) & "'"
        If pUseImages Then ret &= " useimages='True'"
        ret &= ">"
        For Each num As SkinComponent In pNumberImages
            ' Only number parts with a source rectangle are written, and each carries just its
            ' size and sourcerect, so its colors and location are not saved.
            If Not num.SourceRect.IsEmpty Then ret &= "<Number size='" & XMLFunctions.SizeToString(num.Size) _
                & "' sourcerect='" & XMLFunctions.RectToString(num.SourceRect) & "'/>"
        Next
        Return ret & "</Cells>"
    End Function
End Class
''' <summary>
''' The strip of ten input slots under the grid: digits 1 to 9 in Font, then the eraser.
''' </summary>
Public Class SkinInputPanel
    Inherits SkinComponent
    Private pHiLiteColor As Color = Color.Red
    Private pUseImages As Boolean
    Private pFont As Font = New Font("Tahoma", 10, FontStyle.Bold)

    Public ReadOnly Property HiLiteColor() As Color
        Get
            Return pHiLiteColor
        End Get
    End Property
    Public ReadOnly Property UseImages() As Boolean
        Get
            Return pUseImages
        End Get
    End Property
    Public ReadOnly Property Font() As Font
        Get
            Return pFont
        End Get
    End Property

    ''' <summary>
    ''' On top of the shared attributes it reads only the highlight color, the font and the image
    ''' flag. With no element, all three keep their defaults.
    ''' </summary>
    Public Sub New(ByVal skin As SudokuSkin, ByVal node As XmlElement)
        MyBase.New(skin, node)
        If node Is Nothing Then Exit Sub
        If node.HasAttribute("hilitecolor") Then pHiLiteColor = XMLFunctions.ConvertToColor(node.GetAttribute("hilitecolor"))
        If node.HasAttribute("font") Then pFont = StringToFont(node.GetAttribute("font"))
        pUseImages = XMLFunctions.GetBoolAttrib(node, "useimages")
    End Sub

    ''' <summary>
    ''' Written as a self-closing element, since the panel has no children.
    ''' </summary>
    Public Function XML() As String
        Dim ret As String = "<InputPanel " & XMLAttribs() _
                             & " hilitecolor='" & XMLFunctions.ColorToString(pHiLiteColor) & "'" _
                             & " font='" & FontToString(pFont) & "'"
        If pUseImages Then ret &= " useimages='True'"
        Return ret & "/>"
    End Function
End Class
''' <summary>
''' A message area. It is written as a Message element, which SkinCanvas renames for the pause
''' and congratulation messages.
''' </summary>
Public Class SkinMessage
    Inherits SkinComponent
    ''' <summary>
    ''' Adds nothing to the base part; which message it is depends only on the element passed in.
    ''' </summary>
    Public Sub New(ByVal skin As SudokuSkin, ByVal node As XmlElement)
        MyBase.New(skin, node)
    End Sub
    Public Function XML() As String
        Return "<Message " & XMLAttribs() & "/>"
    End Function
End Class
''' <summary>
''' Timer area, with only the shared attributes.
''' </summary>
Public Class SkinTimer
    Inherits SkinComponent
    Public Sub New(ByVal skin As SudokuSkin, ByVal node As XmlElement)
        MyBase.New(skin, node)
    End Sub
    Public Function XML() As String
        Return "<Timer " & XMLAttribs() & "/>"
    End Function
End Class
