' Stand-in for PowerPoint, a host program that can't be had here: the automation members that
' src/ calls, in the namespaces of its interop assembly, working on a .pptx file read with
' DocumentFormat.OpenXml. Slide.Export is a plain renderer: background colour and each shape's text.
' Version and Build come from the settings POWERPOINT_VERSION and POWERPOINT_BUILD (environment
' variables), by default 12.0 and 6300.
Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports A = DocumentFormat.OpenXml.Drawing
Imports P = DocumentFormat.OpenXml.Presentation
Imports Microsoft.Office.Core

Namespace Global.Microsoft.Office.Core
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
        msoTriStateMixed = -2
    End Enum

    Public Enum MsoShapeType
        msoAutoShape = 1
        msoPlaceholder = 14
    End Enum
End Namespace

Namespace Global.Microsoft.Office.Interop.PowerPoint
    Public Enum PpWindowState
        ppWindowNormal = 1
        ppWindowMinimized = 2
    End Enum

    Public Enum PpSaveAsFileType
        ppSaveAsPowerPoint7 = 2
    End Enum

    Public Enum PpPlaceholderType
        ppPlaceholderObject = 0
        ppPlaceholderTitle = 1
        ppPlaceholderBody = 2
        ppPlaceholderCenterTitle = 3
    End Enum

    Public Class [Global]
    End Class

    ' PowerPoint runs once per machine: every Application shares its open presentations until Quit.
    Public Class Application
        Private Shared ReadOnly running As New Presentations

        Public Property WindowState As PpWindowState = PpWindowState.ppWindowNormal

        Public ReadOnly Property Presentations As Presentations
            Get
                Return running
            End Get
        End Property

        Public ReadOnly Property ActivePresentation As Presentation
            Get
                ' With no presentation open this returns Nothing; in PowerPoint reading
                ' ActivePresentation then raises an error.
                Return If(running.Count > 0, running(running.Count), Nothing)
            End Get
        End Property

        Public ReadOnly Property Version As String
            Get
                Return If(Environment.GetEnvironmentVariable("POWERPOINT_VERSION"), "12.0")
            End Get
        End Property

        Public ReadOnly Property Build As String
            Get
                Return If(Environment.GetEnvironmentVariable("POWERPOINT_BUILD"), "6300")
            End Get
        End Property

        ''' <summary>
        ''' Does nothing here; PowerPoint brings its window to the front.
        ''' </summary>
        Public Sub Activate()
        End Sub

        Public Sub Quit()
            running.Items.Clear()
        End Sub
    End Class

    ' A collection indexed from 1, as PowerPoint's are.
    Public Class ItemList(Of T)
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return Items(index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToArray().GetEnumerator()
        End Function

        ' Windows joins "folder\/name" and "folder\name" alike.
        Friend Shared Function LocalPath(ByVal path As String) As String
            Return path.Replace("\/", "\").Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function
    End Class

    Public Class Presentations
        Inherits ItemList(Of Presentation)

        ''' <summary>
        ''' ReadOnly, Untitled and WithWindow are ignored; in PowerPoint they open the file
        ''' read-only, without its file name as title, or without a window.
        ''' </summary>
        Public Function Open(ByVal FileName As String, Optional ByVal [ReadOnly] As MsoTriState = MsoTriState.msoFalse, Optional ByVal Untitled As MsoTriState = MsoTriState.msoFalse, Optional ByVal WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            Dim presentation As New Presentation(Me, LocalPath(FileName))
            Items.Add(presentation)
            Return presentation
        End Function
    End Class

    Public Class Presentation
        Private ReadOnly owner As Presentations
        Private ReadOnly path As String
        Public ReadOnly Property Slides As New Slides
        Public ReadOnly Property PageSetup As New PageSetup
        Public ReadOnly Property SlideMaster As New Master

        Friend Sub New(ByVal owner As Presentations, ByVal path As String)
            Me.owner = owner
            Me.path = path
            Using document = PresentationDocument.Open(path, False)
                Dim part = document.PresentationPart
                PageSetup.SlideWidth = part.Presentation.SlideSize.Cx.Value / 12700.0F
                PageSetup.SlideHeight = part.Presentation.SlideSize.Cy.Value / 12700.0F
                For Each id As P.SlideId In part.Presentation.SlideIdList.Elements(Of P.SlideId)()
                    Slides.Items.Add(New Slide(CType(part.GetPartById(id.RelationshipId), SlidePart), Slides.Count + 1, PageSetup))
                Next
            End Using
        End Sub

        ''' <summary>
        ''' FileFormat and EmbedTrueTypeFonts are ignored and the file is copied unchanged, whereas
        ''' PowerPoint writes the copy in the format asked for.
        ''' </summary>
        Public Sub SaveCopyAs(ByVal FileName As String, Optional ByVal FileFormat As PpSaveAsFileType = PpSaveAsFileType.ppSaveAsPowerPoint7, Optional ByVal EmbedTrueTypeFonts As MsoTriState = MsoTriState.msoTriStateMixed)
            File.Copy(path, ItemList(Of Presentation).LocalPath(FileName), True)
        End Sub

        Public Sub Close()
            owner.Items.Remove(Me)
        End Sub
    End Class

    Public Class PageSetup
        Public Property SlideWidth As Single
        Public Property SlideHeight As Single
    End Class

    Public Class Master
        Public ReadOnly Property HeadersFooters As New HeadersFooters
    End Class

    Public Class HeadersFooters
        Public ReadOnly Property SlideNumber As New HeaderFooter
    End Class

    Public Class HeaderFooter
        Public Property Visible As MsoTriState = MsoTriState.msoTrue
    End Class

    Public Class Slides
        Inherits ItemList(Of Slide)
    End Class

    Public Class Shapes
        Inherits ItemList(Of Shape)
    End Class

    Public Class Slide
        Private ReadOnly page As PageSetup
        Private ReadOnly background As Color = Color.White
        Public ReadOnly Property SlideNumber As Integer
        Public ReadOnly Property Shapes As New Shapes
        Public ReadOnly Property NotesPage As Slide
        Public ReadOnly Property FollowMasterBackground As MsoTriState

        ' Placeholders without a box of their own take the one of the same type on the layout,
        ' else on the master.
        Friend Sub New(ByVal part As OpenXmlPart, ByVal number As Integer, ByVal page As PageSetup)
            Me.page = page
            SlideNumber = number
            If part Is Nothing Then Return ' a slide without notes still has an empty notes page
            Dim data = part.RootElement.GetFirstChild(Of P.CommonSlideData)()
            FollowMasterBackground = If(data.Background Is Nothing, MsoTriState.msoTrue, MsoTriState.msoFalse)
            Dim layout = TryCast(part, SlidePart)?.SlideLayoutPart
            Dim trees As New List(Of P.ShapeTree) From {data.ShapeTree}
            If layout IsNot Nothing Then
                trees.Add(layout.SlideLayout.CommonSlideData.ShapeTree)
                trees.Add(layout.SlideMasterPart.SlideMaster.CommonSlideData.ShapeTree)
            End If
            Dim fill = {data.Background, layout?.SlideLayout.CommonSlideData.Background, layout?.SlideMasterPart.SlideMaster.CommonSlideData.Background}.
                Where(Function(bg) bg IsNot Nothing).SelectMany(Function(bg) bg.Descendants(Of A.RgbColorModelHex)()).FirstOrDefault()
            If fill IsNot Nothing Then background = ColorTranslator.FromHtml("#" & fill.Val.Value)
            For Each element In data.ShapeTree.Descendants(Of P.Shape)()
                Shapes.Items.Add(New Shape(Shapes, element, trees, page))
            Next
            If TypeOf part Is SlidePart Then NotesPage = New Slide(CType(part, SlidePart).NotesSlidePart, number, page)
        End Sub

        ' Renders the slide at width x height pixels: background, then each shape's text in its box.
        Public Sub Export(ByVal FileName As String, ByVal FilterName As String, Optional ByVal ScaleWidth As Integer = 0, Optional ByVal ScaleHeight As Integer = 0)
            If ScaleWidth <= 0 Then ScaleWidth = CInt(page.SlideWidth)
            If ScaleHeight <= 0 Then ScaleHeight = CInt(page.SlideHeight)
            Dim zoomX = ScaleWidth / page.SlideWidth, zoomY = ScaleHeight / page.SlideHeight
            Using image As New Bitmap(ScaleWidth, ScaleHeight), graphics = System.Drawing.Graphics.FromImage(image)
                graphics.Clear(background)
                For Each shape As Shape In Shapes
                    If shape.TextFrame.HasText Then
                        Using font As New Font(FontFamily.GenericSansSerif, CSng(shape.FontSize * zoomY), GraphicsUnit.Pixel)
                            graphics.DrawString(shape.TextFrame.TextRange.Text.Replace(vbCr, vbLf), font, Brushes.Black,
                                New RectangleF(shape.Left * zoomX, shape.Top * zoomY, shape.Width * zoomX, shape.Height * zoomY))
                        End Using
                    End If
                Next
                ' Any filter other than "png" gives JPEG here; PowerPoint also exports other
                ' formats such as GIF and BMP by their filter names.
                Dim format = If(FilterName.ToLowerInvariant() = "png", Imaging.ImageFormat.Png, Imaging.ImageFormat.Jpeg)
                image.Save(ItemList(Of Slide).LocalPath(FileName), format)
            End Using
        End Sub
    End Class

    Public Class Shape
        Private ReadOnly owner As Shapes
        Public ReadOnly Property Type As MsoShapeType = MsoShapeType.msoAutoShape
        Public ReadOnly Property PlaceholderFormat As New PlaceholderFormat
        Public ReadOnly Property HasTextFrame As MsoTriState
        Public ReadOnly Property TextFrame As TextFrame
        Public ReadOnly Property Left As Single
        Public ReadOnly Property Top As Single
        Public ReadOnly Property Width As Single
        Public ReadOnly Property Height As Single
        Public ReadOnly Property FontSize As Single = 18

        Friend Sub New(ByVal owner As Shapes, ByVal element As P.Shape, ByVal trees As List(Of P.ShapeTree), ByVal page As PageSetup)
            Me.owner = owner
            Dim placeholder = element.Descendants(Of P.PlaceholderShape)().FirstOrDefault()
            Dim kind = If(placeholder?.Type?.InnerText, "obj")
            If placeholder IsNot Nothing Then
                Type = MsoShapeType.msoPlaceholder
                PlaceholderFormat.Type = If(kind = "title", PpPlaceholderType.ppPlaceholderTitle,
                    If(kind = "ctrTitle", PpPlaceholderType.ppPlaceholderCenterTitle,
                    If(kind = "body", PpPlaceholderType.ppPlaceholderBody, PpPlaceholderType.ppPlaceholderObject)))
            End If
            Dim box = element.ShapeProperties?.Transform2D
            If box Is Nothing AndAlso placeholder IsNot Nothing Then
                box = trees.Skip(1).SelectMany(Function(tree) tree.Descendants(Of P.Shape)()).
                    Where(Function(other) other.Descendants(Of P.PlaceholderShape)().Any(Function(ph) If(ph.Type?.InnerText, "obj") = kind)).
                    Select(Function(other) other.ShapeProperties?.Transform2D).FirstOrDefault(Function(found) found IsNot Nothing)
            End If
            If box Is Nothing Then
                Width = page.SlideWidth
                Height = page.SlideHeight
            Else
                Left = box.Offset.X.Value / 12700.0F
                Top = box.Offset.Y.Value / 12700.0F
                Width = box.Extents.Cx.Value / 12700.0F
                Height = box.Extents.Cy.Value / 12700.0F
            End If
            Dim size = element.Descendants(Of A.RunProperties)().FirstOrDefault(Function(run) run.FontSize IsNot Nothing)
            If size IsNot Nothing Then FontSize = size.FontSize.Value / 100.0F
            HasTextFrame = If(element.TextBody Is Nothing, MsoTriState.msoFalse, MsoTriState.msoTrue)
            Dim paragraphs As New List(Of String)
            If element.TextBody IsNot Nothing Then
                paragraphs = element.TextBody.Elements(Of A.Paragraph)().Select(Function(paragraph) String.Concat(paragraph.Descendants(Of A.Text)().Select(Function(text) text.Text))).ToList()
            End If
            TextFrame = New TextFrame(New TextRange(paragraphs))
        End Sub

        Public Sub Delete()
            owner.Items.Remove(Me)
        End Sub
    End Class

    Public Class PlaceholderFormat
        Public Property Type As PpPlaceholderType
    End Class

    Public Class TextFrame
        Public ReadOnly Property TextRange As TextRange

        Friend Sub New(ByVal range As TextRange)
            TextRange = range
        End Sub

        Public ReadOnly Property HasText As MsoTriState
            Get
                Return If(TextRange.Length > 0, MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
        End Property
    End Class

    ' Paragraphs are joined by a carriage return; enumerating a range gives one range a paragraph.
    Public Class TextRange
        Implements IEnumerable
        Private ReadOnly paragraphList As List(Of String)

        Friend Sub New(ByVal paragraphs As List(Of String))
            paragraphList = paragraphs
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return String.Join(vbCr, paragraphList)
            End Get
        End Property

        Public ReadOnly Property Length As Integer
            Get
                Return Text.Length
            End Get
        End Property

        Public Function Paragraphs() As TextRange
            Return Me
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return paragraphList.Select(Function(paragraph) New TextRange(New List(Of String) From {paragraph})).GetEnumerator()
        End Function
    End Class
End Namespace
