' Stand-in for Aspose.Slides (Presentation, ISlide, AutoShape and what a picture on a slide needs:
' Presentation.Images.AddImage and Shapes.AddPictureFrame), as frmSeleccion.MenusYPPTX.vb uses it to fill
' the PPTX report template. It edits the real .pptx with DocumentFormat.OpenXml and saves it.
' Shapes(i) counts the slide's shapes in document order (shapes, pictures, frames, groups, connectors);
' positions and sizes are in points, as in Aspose. TextFrame.Text splits paragraphs at vbCr / vbLf and keeps
' the first paragraph's and run's formatting.
Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports A = DocumentFormat.OpenXml.Drawing
Imports P = DocumentFormat.OpenXml.Presentation

Namespace Aspose.Slides.Export
    Public Enum SaveFormat
        Pptx = 3
    End Enum
End Namespace

Namespace Aspose.Slides

    Public Enum ShapeType
        Rectangle = 1
    End Enum

    Public Class Presentation
        Implements IDisposable
        Private ReadOnly _ms As New MemoryStream()
        Friend Doc As PresentationDocument
        Private ReadOnly _images As New ImageCollection()

        ''' <summary>Opens a .pptx file (the file itself is not changed until Save).</summary>
        Public Sub New(file As String)
            Me.New(New MemoryStream(System.IO.File.ReadAllBytes(file)))
        End Sub
        Public Sub New(stream As Stream)
            stream.CopyTo(_ms)
            _ms.Position = 0
            Doc = PresentationDocument.Open(_ms, True)
        End Sub

        Public ReadOnly Property Slides As SlideCollection
            Get
                Return New SlideCollection(Me)
            End Get
        End Property
        Public ReadOnly Property Images As ImageCollection
            Get
                Return _images
            End Get
        End Property

        Public Sub Save(file As String, format As Export.SaveFormat)
            Using fs = System.IO.File.Create(file)
                Save(fs, format)
            End Using
        End Sub
        Public Sub Save(stream As Stream, format As Export.SaveFormat)
            ' Any format other than Pptx throws here, whereas Aspose.Slides can also save to other
            ' formats.
            If format <> Export.SaveFormat.Pptx Then Throw New NotSupportedException("Only PPTX is written.")
            Doc.Save()
            Using copy = Doc.Clone(stream, True)
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Doc.Dispose()
        End Sub
    End Class

    Public Class SlideCollection
        Private ReadOnly _pres As Presentation
        Friend Sub New(pres As Presentation)
            _pres = pres
        End Sub
        Private Function Ids() As List(Of P.SlideId)
            Return _pres.Doc.PresentationPart.Presentation.SlideIdList.Elements(Of P.SlideId)().ToList()
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return Ids().Count
            End Get
        End Property
        ''' <summary>0-based, in the order the slides show.</summary>
        Default Public ReadOnly Property Item(index As Integer) As ISlide
            Get
                Dim part = CType(_pres.Doc.PresentationPart.GetPartById(Ids()(index).RelationshipId.Value), SlidePart)
                Return New Slide(part, index + 1)
            End Get
        End Property
    End Class

    Public Interface ISlide
        ReadOnly Property Shapes As ShapeCollection
        ReadOnly Property SlideNumber As Integer
    End Interface

    Public Class Slide
        Implements ISlide
        Private ReadOnly _part As SlidePart, _number As Integer
        Friend Sub New(part As SlidePart, number As Integer)
            _part = part : _number = number
        End Sub
        Public ReadOnly Property Shapes As ShapeCollection Implements ISlide.Shapes
            Get
                Return New ShapeCollection(_part)
            End Get
        End Property
        Public ReadOnly Property SlideNumber As Integer Implements ISlide.SlideNumber
            Get
                Return _number
            End Get
        End Property
    End Class

    Public Class ShapeCollection
        Private ReadOnly _part As SlidePart
        Friend Sub New(part As SlidePart)
            _part = part
        End Sub
        Private ReadOnly Property Tree As P.ShapeTree
            Get
                Return _part.Slide.CommonSlideData.ShapeTree
            End Get
        End Property
        Private Function Items() As List(Of OpenXmlElement)
            Return Tree.ChildElements.Where(Function(e) TypeOf e Is P.Shape OrElse TypeOf e Is P.Picture OrElse TypeOf e Is P.GraphicFrame OrElse
                                                TypeOf e Is P.GroupShape OrElse TypeOf e Is P.ConnectionShape).ToList()
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return Items().Count
            End Get
        End Property
        ''' <summary>0-based; a text shape (p:sp) comes back as AutoShape, a picture as PictureFrame.</summary>
        Default Public ReadOnly Property Item(index As Integer) As Shape
            Get
                Dim e = Items()(index)
                If TypeOf e Is P.Shape Then Return New AutoShape(e)
                If TypeOf e Is P.Picture Then Return New PictureFrame(e)
                Return New Shape(e)
            End Get
        End Property

        ''' <summary>Puts the image on the slide at x, y with the given size (points).</summary>
        Public Function AddPictureFrame(type As ShapeType, x As Single, y As Single, width As Single, height As Single, image As IPPImage) As PictureFrame
            Dim img = CType(image, PPImage)
            Dim imgPart = _part.AddImagePart(ImagePartType.Png)
            Using s As New MemoryStream(img.Png)
                imgPart.FeedData(s)
            End Using
            Dim id = CUInt(Tree.Descendants(Of P.NonVisualDrawingProperties)().Select(Function(d) CLng(d.Id.Value)).DefaultIfEmpty(1).Max() + 1)
            Dim pic As New P.Picture(
                New P.NonVisualPictureProperties(
                    New P.NonVisualDrawingProperties() With {.Id = id, .Name = "Picture " & id},
                    New P.NonVisualPictureDrawingProperties(New A.PictureLocks() With {.NoChangeAspect = True}),
                    New P.ApplicationNonVisualDrawingProperties()),
                New P.BlipFill(New A.Blip() With {.Embed = _part.GetIdOfPart(imgPart)}, New A.Stretch(New A.FillRectangle())),
                New P.ShapeProperties(
                    New A.Transform2D(New A.Offset() With {.X = Emu(x), .Y = Emu(y)}, New A.Extents() With {.Cx = Emu(width), .Cy = Emu(height)}),
                    New A.PresetGeometry(New A.AdjustValueList()) With {.Preset = A.ShapeTypeValues.Rectangle}))
            Tree.AppendChild(pic)
            Return New PictureFrame(pic)
        End Function

        Friend Shared Function Emu(points As Single) As Long
            Return CLng(System.Math.Round(points * 12700.0))
        End Function
    End Class

    Public Class Shape
        Friend ReadOnly El As OpenXmlElement
        Friend Sub New(el As OpenXmlElement)
            Me.El = el
        End Sub
        Private ReadOnly Property Xfrm As A.Transform2D
            Get
                Return El.Descendants(Of A.Transform2D)().FirstOrDefault()
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Dim d = El.Descendants(Of P.NonVisualDrawingProperties)().FirstOrDefault()
                Return If(d Is Nothing, "", d.Name?.Value)
            End Get
        End Property
        Public ReadOnly Property X As Single
            Get
                Return If(Xfrm?.Offset Is Nothing, 0, CSng(Xfrm.Offset.X.Value / 12700.0))
            End Get
        End Property
        Public ReadOnly Property Y As Single
            Get
                Return If(Xfrm?.Offset Is Nothing, 0, CSng(Xfrm.Offset.Y.Value / 12700.0))
            End Get
        End Property
        Public ReadOnly Property Width As Single
            Get
                Return If(Xfrm?.Extents Is Nothing, 0, CSng(Xfrm.Extents.Cx.Value / 12700.0))
            End Get
        End Property
        Public ReadOnly Property Height As Single
            Get
                Return If(Xfrm?.Extents Is Nothing, 0, CSng(Xfrm.Extents.Cy.Value / 12700.0))
            End Get
        End Property
    End Class

    Public Class AutoShape
        Inherits Shape
        Friend Sub New(el As OpenXmlElement)
            MyBase.New(el)
        End Sub
        Public ReadOnly Property TextFrame As TextFrame
            Get
                Return New TextFrame(CType(El, P.Shape))
            End Get
        End Property
    End Class

    Public Class PictureFrame
        Inherits Shape
        Friend Sub New(el As OpenXmlElement)
            MyBase.New(el)
        End Sub
    End Class

    Public Class TextFrame
        Private ReadOnly _sp As P.Shape
        Friend Sub New(sp As P.Shape)
            _sp = sp
        End Sub

        ''' <summary>The paragraphs joined with vbCr. Setting replaces them, one paragraph per line.</summary>
        Public Property Text As String
            Get
                If _sp.TextBody Is Nothing Then Return ""
                Return String.Join(vbCr, _sp.TextBody.Elements(Of A.Paragraph)().Select(
                    Function(p) String.Concat(p.ChildElements.Select(Function(c) If(TypeOf c Is A.Break, vbVerticalTab, If(c.Descendants(Of A.Text)().FirstOrDefault()?.Text, ""))))))
            End Get
            Set(value As String)
                If _sp.TextBody Is Nothing Then _sp.TextBody = New P.TextBody(New A.BodyProperties(), New A.ListStyle(), New A.Paragraph())
                Dim body = _sp.TextBody
                Dim first = body.Elements(Of A.Paragraph)().FirstOrDefault()
                Dim pPr = first?.ParagraphProperties
                Dim rPr As A.RunProperties = first?.Descendants(Of A.RunProperties)().FirstOrDefault()
                Dim endPr = first?.GetFirstChild(Of A.EndParagraphRunProperties)()
                If rPr Is Nothing AndAlso endPr IsNot Nothing Then rPr = New A.RunProperties(endPr.OuterXml.Replace("<a:endParaRPr", "<a:rPr").Replace("</a:endParaRPr>", "</a:rPr>"))
                body.RemoveAllChildren(Of A.Paragraph)()
                For Each line In If(value, "").Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(CChar(vbCr))
                    Dim para As New A.Paragraph()
                    If pPr IsNot Nothing Then para.AppendChild(pPr.CloneNode(True))
                    If line <> "" Then
                        Dim run As New A.Run()
                        If rPr IsNot Nothing Then run.AppendChild(rPr.CloneNode(True))
                        run.AppendChild(New A.Text(line))
                        para.AppendChild(run)
                    ElseIf endPr IsNot Nothing Then
                        para.AppendChild(endPr.CloneNode(True))
                    End If
                    body.AppendChild(para)
                Next
            End Set
        End Property
    End Class

    Public Interface IPPImage
        ReadOnly Property Width As Integer
        ReadOnly Property Height As Integer
    End Interface

    Public Class PPImage
        Implements IPPImage
        Friend ReadOnly Png As Byte()
        Private ReadOnly _w, _h As Integer
        Friend Sub New(img As Image)
            Using ms As New MemoryStream()
                ' The image is always re-encoded as PNG, whereas Aspose keeps the data in its
                ' original format, such as JPEG.
                img.Save(ms, Imaging.ImageFormat.Png)
                Png = ms.ToArray()
            End Using
            _w = img.Width : _h = img.Height
        End Sub
        Public ReadOnly Property Width As Integer Implements IPPImage.Width
            Get
                Return _w
            End Get
        End Property
        Public ReadOnly Property Height As Integer Implements IPPImage.Height
            Get
                Return _h
            End Get
        End Property
    End Class

    Public Class ImageCollection
        Private ReadOnly _list As New List(Of IPPImage)
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Public Function AddImage(image As Image) As IPPImage
            Dim p As New PPImage(image)
            _list.Add(p)
            Return p
        End Function
        Public Function AddImage(stream As Stream) As IPPImage
            Using img = Image.FromStream(stream)
                Return AddImage(img)
            End Using
        End Function
        Public Function AddImage(data As Byte()) As IPPImage
            Return AddImage(New MemoryStream(data))
        End Function
    End Class

End Namespace
