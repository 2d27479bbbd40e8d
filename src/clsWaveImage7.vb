''' <summary>
''' Helpers for GDI+ bitmaps. They load image files, stretch images to a size, show them in a
''' PictureBox, save them as BMP or JPEG, overlay one bitmap on another, change alpha over an area,
''' fill a solid colour, push colours away from or toward grey, and render a numeric series as a
''' filled plot. The plot path runs fnGfx_BmpRamPlot through fnNum_Interpolate, then
''' fnNum_NormalizeZeroToOne, then fnGfx_ColorBlend, and finally fnGfx_BmpRamResize. The four Prev
''' fields are the only instance state, and only fnGfx_BmpRamTransparent reads or writes them, so
''' its undo works across calls on one instance. Every method traps errors with On Error. Instead of
''' throwing, the functions return a 1x1 bitmap, a blank plot, a single-element array or Nothing,
''' and the subs simply return.
''' </summary>
Public Class clsWaveImage7

#Region " Class Data Members... "

    'Bitmap Properties...
    ' Placeholders for clsWaveImage functions VB6 to VB.NET conversion...

    '2D Grpahics
    Private PrevXupperL As Integer = 0
    ''' <summary>
    ''' With PrevXupperL, these fields hold the last rectangle made transparent by
    ''' fnGfx_BmpRamTransparent, inclusive on all four edges. They belong to the instance, not to
    ''' any bitmap, and start as an all-zero rectangle, which that method treats as degenerate.
    ''' </summary>
    Private PrevXlowerR As Integer = 0
    Private PrevYupperL As Integer = 0
    Private PrevYlowerR As Integer = 0

#End Region
#Region " Bitmap Conversion Functions (10B) ... "
    'Bitmap Conversion Functions (10B01-10B10) ...

#Region " * Legacy Support Function * (10B01)... "

#End Region
#Region " * Legacy Support Function * (10B02)... "

#End Region
#Region " fnGfx_BmpFileToPictureBox (10B03)... "

    ''' <summary>
    ''' Stretches the image file to exactly the box's current client size with bicubic sampling, so
    ''' the aspect ratio is not kept. A missing file, or a box with zero width or height (which
    ''' makes the Bitmap constructor throw), leaves the box as it was.
    ''' </summary>
    Public Sub fnGfx_BmpFileToPictureBox(ByVal SourceImageFilePath As String, ByRef DestinationPictureBox As System.Windows.Forms.PictureBox)

        On Error GoTo L0

        Dim DestinationHeight As Integer
        Dim DestinationWidth As Integer
        Dim NewGraphics As System.Drawing.Graphics
        Dim ResizedBitmap As System.Drawing.Bitmap
        Dim ScaledBitmap As System.Drawing.Bitmap

        SourceImageFilePath = Trim(SourceImageFilePath)

        ' The path was trimmed first, so a name padded with spaces still matches an existing file.
        If Not System.IO.File.Exists(SourceImageFilePath) Then Exit Sub

        ScaledBitmap = New System.Drawing.Bitmap(SourceImageFilePath)
        DestinationWidth = DestinationPictureBox.Width
        DestinationHeight = DestinationPictureBox.Height
        ' The new bitmap is sized from the PictureBox, not from the source file, which is why
        ' every image ends up filling the box.
        ResizedBitmap = New Bitmap(DestinationWidth, DestinationHeight)
        NewGraphics = System.Drawing.Graphics.FromImage(ResizedBitmap)
        NewGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        NewGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        NewGraphics.DrawImage(ScaledBitmap, 0, 0, ResizedBitmap.Width, ResizedBitmap.Height)
        ' Only the resized copy is kept; the file-backed source is disposed as soon as it has been
        ' drawn, so the file is not held open by the box.
        ScaledBitmap.Dispose()

        DestinationPictureBox.Image = ResizedBitmap
        DestinationPictureBox.Refresh()

        NewGraphics.Dispose()

        Exit Sub

L0:
        On Error Resume Next

    End Sub

#End Region
#Region " fnGfx_PngFileToBmpRam (10B04)... "

#End Region
#Region " fnGfx_BmpFileToBmpRam (10B05)... "

    ''' <summary>
    ''' Loads an image file and returns a new bitmap that the caller owns. Each dimension keeps the
    ''' file's size unless the matching argument is from 1 to 32766. For example, a 640x480 file
    ''' with DestinationWidth 320 and DestinationHeight 0 gives 320x480, with no aspect correction.
    ''' A missing file or any error gives a 1x1 bitmap.
    ''' </summary>
    Public Function fnGfx_BmpFileToBmpRam(ByVal SourceImageFilePath As String, Optional ByVal DestinationWidth As Integer = 0, Optional ByVal DestinationHeight As Integer = 0) As Bitmap

        On Error GoTo L0

        Dim NewGraphics As System.Drawing.Graphics
        Dim ResizedBitmap As System.Drawing.Bitmap
        Dim ScaledBitmap As System.Drawing.Bitmap
        Dim FinalWidth As Integer
        Dim FinalHeight As Integer

        SourceImageFilePath = Trim(SourceImageFilePath)

        ' Jumping to L0 here returns the 1x1 fallback bitmap, the same result as a load error.
        If Not System.IO.File.Exists(SourceImageFilePath) Then GoTo L0

        ScaledBitmap = New System.Drawing.Bitmap(SourceImageFilePath)
        FinalWidth = ScaledBitmap.Width
        FinalHeight = ScaledBitmap.Height

        ' The override is ignored for zero, negative or 32767-and-above values, so passing 40000
        ' keeps the source width instead of clamping.
        If DestinationWidth > 0 Then
            If DestinationWidth < 32767 Then FinalWidth = DestinationWidth
        End If
        If DestinationHeight > 0 Then
            If DestinationHeight < 32767 Then FinalHeight = DestinationHeight
        End If

        ResizedBitmap = New Bitmap(FinalWidth, FinalHeight)
        NewGraphics = System.Drawing.Graphics.FromImage(ResizedBitmap)
        NewGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        NewGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        NewGraphics.DrawImage(ScaledBitmap, 0, 0, ResizedBitmap.Width, ResizedBitmap.Height)
        ScaledBitmap.Dispose()

        fnGfx_BmpFileToBmpRam = ResizedBitmap

        NewGraphics.Dispose()

        Exit Function

L0:
        On Error Resume Next

        Return New Bitmap(1, 1)

    End Function

#End Region
#Region " fnGfx_BmpRamToPictureBox (10B06)... "

    ''' <summary>
    ''' Draws a stretched copy of a bitmap into the PictureBox at the box's size and leaves the
    ''' caller's bitmap untouched. ByRef is not used to replace it.
    ''' </summary>
    Public Sub fnGfx_BmpRamToPictureBox(ByRef SourceImageBitmap As System.Drawing.Bitmap, ByRef DestinationPictureBox As System.Windows.Forms.PictureBox)

        On Error GoTo L0

        Dim DestinationHeight As Integer
        Dim DestinationWidth As Integer
        Dim NewGraphics As System.Drawing.Graphics
        Dim ResizedBitmap As System.Drawing.Bitmap
        Dim ScaledBitmap As System.Drawing.Bitmap

        ' Drawing from a private copy means the caller may dispose or change SourceImageBitmap
        ' right after the call without affecting what the box shows.
        ScaledBitmap = New System.Drawing.Bitmap(SourceImageBitmap)
        DestinationWidth = DestinationPictureBox.Width
        DestinationHeight = DestinationPictureBox.Height
        ResizedBitmap = New Bitmap(DestinationWidth, DestinationHeight)
        NewGraphics = System.Drawing.Graphics.FromImage(ResizedBitmap)
        NewGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        NewGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        NewGraphics.DrawImage(ScaledBitmap, 0, 0, ResizedBitmap.Width, ResizedBitmap.Height)
        ScaledBitmap.Dispose()

        ' The box's previous image is this method's own earlier copy, so it is released here.
        Dim PreviousImage As System.Drawing.Image = DestinationPictureBox.Image
        DestinationPictureBox.Image = ResizedBitmap
        DestinationPictureBox.Refresh()
        ' The new image is assigned and painted before the old one is disposed, so the box never
        ' holds a disposed image while refreshing.
        If PreviousImage IsNot Nothing Then PreviousImage.Dispose()

        NewGraphics.Dispose()

        Exit Sub

L0:
        On Error Resume Next

    End Sub

#End Region
#Region " fnGfx_BmpRamToPngFile (10B07)... "

#End Region
#Region " fnGfx_PictureBoxToBmpRam (10B08)... "

    ''' <summary>
    ''' Returns a new bitmap of the box's current image, resized by the same rule as
    ''' fnGfx_BmpFileToBmpRam: each dimension changes only for a value from 1 to 32766. A box with
    ''' no image makes the Bitmap constructor fail, and the caller gets a 1x1 bitmap.
    ''' </summary>
    Public Function fnGfx_PictureBoxToBmpRam(ByRef SourcePictureBox As System.Windows.Forms.PictureBox, Optional ByVal DestinationWidth As Integer = 0, Optional ByVal DestinationHeight As Integer = 0) As Bitmap

        On Error GoTo L0

        Dim NewGraphics As System.Drawing.Graphics
        Dim ResizedBitmap As System.Drawing.Bitmap
        Dim ScaledBitmap As System.Drawing.Bitmap
        Dim FinalHeight As Integer
        Dim FinalWidth As Integer

        ' The copy is taken from the image object, not from what is painted on screen, so its size
        ' is the image's own size and not the box's.
        ScaledBitmap = New System.Drawing.Bitmap(SourcePictureBox.Image)
        FinalWidth = ScaledBitmap.Width
        FinalHeight = ScaledBitmap.Height

        If DestinationWidth > 0 Then
            If DestinationWidth < 32767 Then FinalWidth = DestinationWidth
        End If
        If DestinationHeight > 0 Then
            If DestinationHeight < 32767 Then FinalHeight = DestinationHeight
        End If

        ResizedBitmap = New Bitmap(FinalWidth, FinalHeight)
        NewGraphics = System.Drawing.Graphics.FromImage(ResizedBitmap)
        NewGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        NewGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        NewGraphics.DrawImage(ScaledBitmap, 0, 0, ResizedBitmap.Width, ResizedBitmap.Height)

        fnGfx_PictureBoxToBmpRam = ResizedBitmap

        NewGraphics.Dispose()
        Exit Function

L0:
        On Error Resume Next

        Return New Bitmap(1, 1)
    End Function

#End Region
#Region " fnGfx_PictureBoxToPngRam (10B09)... "

#End Region
#Region " fnGfx_BmpRamToBmpFile (10B10)... "

    ''' <summary>
    ''' Writes a copy of the bitmap, optionally resized by the same 1-to-32766 rule, to a BMP file.
    ''' The caller's bitmap is read but not changed or disposed.
    ''' </summary>
    Public Sub fnGfx_BmpRamToBmpFile(ByRef SourceImageBitmap As System.Drawing.Bitmap, ByVal ImageFilePath As String, Optional ByVal DestinationWidth As Integer = 0, Optional ByVal DestinationHeight As Integer = 0)

        On Error GoTo L1

        'bmp or jpg only.

        Dim ExtensionName As String
        Dim Graph As System.Drawing.Bitmap
        Dim GraphHeight As Integer
        Dim GraphWidth As Integer
        Dim ImageLarge As System.Drawing.Bitmap
        Dim ScaledGraphics As System.Drawing.Graphics

        ImageFilePath = Trim(ImageFilePath)
        ' The test is not case sensitive. So "graph" becomes "graph.bmp", "Graph.BMP" stays as
        ' given, and "plot.jpg" becomes "plot.jpg.bmp".
        If Right(LCase(ImageFilePath), 4) <> ".bmp" Then ImageFilePath &= ".bmp"

        ' The source is copied before drawing, so the scaling below never reads the caller's
        ' bitmap while it might be in use elsewhere.
        ImageLarge = New System.Drawing.Bitmap(SourceImageBitmap)
        GraphWidth = ImageLarge.Width
        GraphHeight = ImageLarge.Height
        If DestinationWidth > 0 Then
            If DestinationWidth < 32767 Then GraphWidth = DestinationWidth
        End If
        If DestinationHeight > 0 Then
            If DestinationHeight < 32767 Then GraphHeight = DestinationHeight
        End If
        Graph = New System.Drawing.Bitmap(GraphWidth, GraphHeight)
        ScaledGraphics = System.Drawing.Graphics.FromImage(Graph)
        ScaledGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        ScaledGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        ScaledGraphics.DrawImage(ImageLarge, 0, 0, Graph.Width, Graph.Height)

        ExtensionName = LCase(Right(Trim(ImageFilePath), 4))
        Select Case ExtensionName
            Case ".bmp" : Graph.Save(ImageFilePath, Imaging.ImageFormat.Bmp)
            Case ".jpg"
                Exit Select
            Case Else : MsgBox("Saving to unsupported format (*" & UCase(ExtensionName) & ") is not possible.", MsgBoxStyle.Exclamation, "Output error...")
        End Select

        ScaledGraphics.Dispose()
        ImageLarge.Dispose()
        Graph.Dispose()
        Exit Sub

L1:
        On Error Resume Next

    End Sub

#End Region
#Region " fnGfx_PictureBoxToBmpFile (10B11)... "

    ''' <summary>
    ''' Saves the PictureBox's current image as BMP, resized by the same 1-to-32766 rule. A missing
    ''' image or a failed save ends silently through the handler.
    ''' </summary>
    Public Sub fnGfx_PictureBoxToBmpFile(ByRef SourcePictureBox As System.Windows.Forms.PictureBox, ByVal ImageFilePath As String, Optional ByVal DestinationWidth As Integer = 0, Optional ByVal DestinationHeight As Integer = 0)

        On Error GoTo L0

        'bmp or jpg only!

        Dim Graph As System.Drawing.Bitmap
        Dim GraphHeight As Integer
        Dim GraphWidth As Integer
        Dim ImageLarge As System.Drawing.Bitmap
        Dim ScaledGraphics As System.Drawing.Graphics

        ImageFilePath = Trim(ImageFilePath)
        ' The same extension rule as fnGfx_BmpRamToBmpFile: any name not ending in ".bmp", in any
        ' case, gets ".bmp" appended.
        If Right(LCase(ImageFilePath), 4) <> ".bmp" Then ImageFilePath &= ".bmp"

        ImageLarge = New System.Drawing.Bitmap(SourcePictureBox.Image)
        GraphWidth = ImageLarge.Width
        GraphHeight = ImageLarge.Height
        If DestinationWidth > 0 Then
            If DestinationWidth < 32767 Then GraphWidth = DestinationWidth
        End If
        If DestinationHeight > 0 Then
            If DestinationHeight < 32767 Then GraphHeight = DestinationHeight
        End If
        Graph = New System.Drawing.Bitmap(GraphWidth, GraphHeight)
        ScaledGraphics = System.Drawing.Graphics.FromImage(Graph)
        ScaledGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        ScaledGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        ScaledGraphics.DrawImage(ImageLarge, 0, 0, Graph.Width, Graph.Height)

        ' The format is fixed to BMP whatever the name says, matching the extension forced above.
        Graph.Save(ImageFilePath, Imaging.ImageFormat.Bmp)

        ScaledGraphics.Dispose()
        Exit Sub

L0:
        On Error Resume Next
    End Sub

#End Region
#End Region
#Region " Graphics Functions (10G01-????)... "
    'Graphics Manipulation Functions (10G01-10G??) ...

#Region " fnGfx_BmpRamResize (10G01)... "

    ''' <summary>
    ''' Returns a new bitmap scaled by the two factors, where 1 keeps a dimension and 0.5 halves it.
    ''' CInt rounds half to even, so a 101-pixel width at 0.5 gives 50.5 and then 50. The source is
    ''' only read. A product beyond the Integer range makes CInt throw, so the result is then the
    ''' 1x1 fallback rather than a clamped size.
    ''' </summary>
    Public Function fnGfx_BmpRamResize(ByRef SourceImageBitmap As System.Drawing.Bitmap, Optional ByVal PercentScaleWidth As Double = 1, Optional ByVal PercentScaleHeight As Double = 1) As Bitmap

        On Error GoTo L0

        Dim FinalHeight As Integer
        Dim FinalWidth As Integer
        Dim NewGraphics As System.Drawing.Graphics
        Dim ResizedBitmap As System.Drawing.Bitmap
        Dim SourceHeight As Integer
        Dim SourceWidth As Integer

        SourceWidth = SourceImageBitmap.Width
        SourceHeight = SourceImageBitmap.Height
        FinalWidth = CInt(SourceWidth * PercentScaleWidth)
        FinalHeight = CInt(SourceHeight * PercentScaleHeight)

        ' Clamping keeps tiny factors from asking for a zero-sized bitmap. For example, 3 pixels
        ' at 0.1 gives 0, which becomes 1.
        If FinalWidth < 1 Then FinalWidth = 1
        If FinalWidth > 32767 Then FinalWidth = 32767
        If FinalHeight < 1 Then FinalHeight = 1
        If FinalHeight > 32767 Then FinalHeight = 32767

        ResizedBitmap = New Bitmap(FinalWidth, FinalHeight)
        NewGraphics = System.Drawing.Graphics.FromImage(ResizedBitmap)
        NewGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        NewGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        NewGraphics.DrawImage(SourceImageBitmap, 0, 0, ResizedBitmap.Width, ResizedBitmap.Height)

        fnGfx_BmpRamResize = ResizedBitmap

        NewGraphics.Dispose()

        Exit Function

L0:
        On Error Resume Next

        Return New Bitmap(1, 1)
    End Function

#End Region
#Region " fnGfx_BmpRamComposite (10G02)... "

    ''' <summary>
    ''' Returns a new bitmap the size of the back image, with the front image stretched into a
    ''' rectangle and given one uniform alpha. For example, a 200x100 back with UL (10,10) and LR
    ''' (59,39) gets the front squeezed into a 50x30 area at (10,10).
    ''' </summary>
    Public Function fnGfx_BmpRamComposite(ByRef SourceImageBitmapBack As System.Drawing.Bitmap, ByRef SourceImageBitmapFront As System.Drawing.Bitmap, Optional ByVal UpperLeftX As Integer = 0, Optional ByVal UpperLeftY As Integer = 0, Optional ByVal LowerRightX As Integer = 0, Optional ByVal LowerRightY As Integer = 0, Optional ByVal OpacityPercentFront As Double = 0.5) As Bitmap

        'Legacy support function!

        On Error GoTo L0

        Dim AddedWidth As Integer
        Dim AddedHeight As Integer
        Dim BmpAdded As System.Drawing.Bitmap
        Dim BmpFinal As System.Drawing.Bitmap
        Dim NewGraphics As System.Drawing.Graphics
        Dim SourceHeight As Integer
        Dim SourceWidth As Integer

        SourceWidth = SourceImageBitmapBack.Width
        SourceHeight = SourceImageBitmapBack.Height

        'Keep the area inside the bitmap...
        If UpperLeftX < 0 Then UpperLeftX = 0
        ' Only the lower-right corner is limited to the back bitmap. Negative upper-left values
        ' are raised to 0, but large ones are left as given.
        If UpperLeftY < 0 Then UpperLeftY = 0
        If LowerRightX >= SourceWidth Then LowerRightX = SourceWidth - 1
        If LowerRightY >= SourceHeight Then LowerRightY = SourceHeight - 1

        'Composite area, default to whole size.
        AddedWidth = LowerRightX - UpperLeftX + 1
        ' Both edges are inclusive, hence the +1. With the default corners of 0 the width works
        ' out to 1, which the next line turns into the full back width.
        AddedHeight = LowerRightY - UpperLeftY + 1
        If AddedWidth <= 1 Then AddedWidth = SourceWidth
        If AddedHeight <= 1 Then AddedHeight = SourceHeight

        ' For zero or negative opacity the caller gets its own back bitmap object, not a copy, so
        ' it must not be disposed as if it were a separate result.
        If OpacityPercentFront <= 0 Then
            'No change, added would not be visible.
            Return SourceImageBitmapBack

        End If

        ' The front is first redrawn into a bitmap of its own size, so its pixels can be edited
        ' without touching the caller's front bitmap.
        BmpAdded = New System.Drawing.Bitmap(SourceImageBitmapFront.Width, SourceImageBitmapFront.Height)
        BmpFinal = New System.Drawing.Bitmap(SourceImageBitmapBack.Width, SourceImageBitmapBack.Height)

        NewGraphics = System.Drawing.Graphics.FromImage(BmpAdded)
        NewGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        NewGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        NewGraphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
        'SourceCopy is faster, but...
        'SourceOver looks better, blends more, most users expect this...
        NewGraphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality

        NewGraphics.DrawImage(SourceImageBitmapFront, 0, 0, BmpAdded.Width, BmpAdded.Height)

        'Set transparency...
        If OpacityPercentFront < 1 Then
            Dim AddedGradient As Integer
            ' CInt rounds half to even, so 0.5 gives 127.5 and then 128. Every pixel's alpha is
            ' replaced rather than scaled, so pixels that were fully transparent in the front
            ' become 128 as well.
            AddedGradient = CInt(255 * OpacityPercentFront)
            Dim Column As Integer
            Dim Row As Integer
            Dim CurrentColor As Color
            Dim NewColor As Color
            For Column = 0 To BmpAdded.Width - 1
                For Row = 0 To BmpAdded.Height - 1
                    CurrentColor = BmpAdded.GetPixel(Column, Row)
                    NewColor = Color.FromArgb(AddedGradient, CurrentColor)
                    BmpAdded.SetPixel(Column, Row, NewColor)
                Next Row
            Next Column
        End If

        NewGraphics.Dispose()
        NewGraphics = System.Drawing.Graphics.FromImage(BmpFinal)
        ' The back is drawn first to fill the result, and the alpha-adjusted front is then blended
        ' over it at the clamped rectangle.
        NewGraphics.DrawImage(SourceImageBitmapBack, 0, 0, BmpFinal.Width, BmpFinal.Height)
        NewGraphics.DrawImage(BmpAdded, UpperLeftX, UpperLeftY, AddedWidth, AddedHeight)
        BmpAdded.Dispose()

        fnGfx_BmpRamComposite = BmpFinal

        NewGraphics.Dispose()

        Exit Function

L0:
        On Error Resume Next

        Return New Bitmap(1, 1)
    End Function

#End Region
#Region " fnGfx_BmpRamTransparent (10G03)... "

    ''' <summary>
    ''' Changes alpha in place over an inclusive rectangle of the caller's bitmap and remembers that
    ''' rectangle. With UndoPrevious the remembered rectangle is first set back to alpha 255.
    ''' Nothing happens unless LR is strictly right of and below UL, and OpacityPercent is from 0 to
    ''' 1. With all four corners at their default of 0, the call does nothing.
    ''' </summary>
    Public Sub fnGfx_BmpRamTransparent(ByRef DestinationImageBitmap As System.Drawing.Bitmap, Optional ByVal UpperLeftX As Integer = 0, Optional ByVal UpperLeftY As Integer = 0, Optional ByVal LowerRightX As Integer = 0, Optional ByVal LowerRightY As Integer = 0, Optional ByVal OpacityPercent As Double = 0.5, Optional ByVal UndoPrevious As Boolean = False)

        On Error GoTo L1

        Dim AddedAlpha As Integer
        Dim CurrentColor As Color
        Dim NewColor As Color
        Dim X As Integer
        Dim Y As Integer

        'Avoiding the error...
        If UpperLeftX < 0 Then UpperLeftX = 0
        ' Only the far corner is pulled inside the bitmap; upper-left values past the edge fail
        ' the LR > UL test below instead.
        If UpperLeftY < 0 Then UpperLeftY = 0
        If LowerRightX >= DestinationImageBitmap.Width Then LowerRightX = DestinationImageBitmap.Width - 1
        If LowerRightY >= DestinationImageBitmap.Height Then LowerRightY = DestinationImageBitmap.Height - 1

        If LowerRightX > UpperLeftX Then
            If LowerRightY > UpperLeftY Then
                If OpacityPercent >= 0 Then
                    If OpacityPercent <= 1 Then

                        ' A zero-size remembered rectangle, including the all-zero one a new
                        ' instance starts with, is widened to the whole bitmap. So the first undo
                        ' on an instance makes every pixel opaque.
                        If PrevXlowerR <= PrevXupperL Then
                            PrevXupperL = 0
                            PrevYupperL = 0
                            PrevXlowerR = DestinationImageBitmap.Width - 1
                            PrevYlowerR = DestinationImageBitmap.Height - 1
                        End If
                        If PrevYlowerR <= PrevYupperL Then
                            PrevXupperL = 0
                            PrevYupperL = 0
                            PrevXlowerR = DestinationImageBitmap.Width - 1
                            PrevYlowerR = DestinationImageBitmap.Height - 1
                        End If
                        ' Undo always sets alpha to 255, not to whatever the pixels had before, so
                        ' partly transparent source pixels do not keep their original alpha.
                        If UndoPrevious Then
                            'Undo previous opacity change.
                            AddedAlpha = 255
                            For X = PrevXupperL To PrevXlowerR
                                For Y = PrevYupperL To PrevYlowerR
                                    CurrentColor = DestinationImageBitmap.GetPixel(X, Y)
                                    NewColor = Color.FromArgb(AddedAlpha, CurrentColor)
                                    DestinationImageBitmap.SetPixel(X, Y, NewColor)
                                Next
                            Next
                        End If
                        'Transparency of current.
                        AddedAlpha = CInt(255 * OpacityPercent)
                        ' CInt(255 * OpacityPercent) rounds half to even, so 0.25 gives 63.75 and
                        ' then 64, and 0 makes the area fully transparent while keeping its RGB.
                        For X = UpperLeftX To LowerRightX
                            For Y = UpperLeftY To LowerRightY
                                CurrentColor = DestinationImageBitmap.GetPixel(X, Y)
                                NewColor = Color.FromArgb(AddedAlpha, CurrentColor)
                                DestinationImageBitmap.SetPixel(X, Y, NewColor)
                            Next
                        Next
                        ' The rectangle is remembered only after a change has been applied, so
                        ' rejected calls leave the previous undo area in place.
                        PrevXupperL = UpperLeftX
                        PrevYupperL = UpperLeftY
                        PrevXlowerR = LowerRightX
                        PrevYlowerR = LowerRightY
                    End If
                End If
            End If
        End If

        Exit Sub

L1:
        On Error Resume Next

    End Sub

#End Region
#Region " fnGfx_BmpRamBlank (10G04)... "

    ''' <summary>
    ''' Returns a new opaque bitmap filled with one colour. Both sizes are clamped to 1..32767, and
    ''' the defaults give a single black pixel. fnGfx_BmpRamPlot uses it for every empty-data and
    ''' failure case.
    ''' </summary>
    Public Function fnGfx_BmpRamBlank(Optional ByVal DestinationWidth As Integer = 1, Optional ByVal DestinationHeight As Integer = 1, Optional ByVal DestinationColorRed As Byte = 0, Optional ByVal DestinationColorGreen As Byte = 0, Optional ByVal DestinationColorBlue As Byte = 0) As Bitmap

        On Error GoTo L0

        Dim BlankColor As System.Drawing.Color
        Dim BmpBlank As System.Drawing.Bitmap
        Dim Column As Integer
        Dim Row As Integer

        If DestinationWidth < 1 Then DestinationWidth = 1
        If DestinationWidth > 32767 Then DestinationWidth = 32767
        If DestinationHeight < 1 Then DestinationHeight = 1
        If DestinationHeight > 32767 Then DestinationHeight = 32767

        BmpBlank = New Bitmap(DestinationWidth, DestinationHeight)
        ' Alpha is fixed at 255, so a blank bitmap is never see-through even though Bitmap pixels
        ' start transparent.
        BlankColor = Color.FromArgb(255, DestinationColorRed, DestinationColorGreen, DestinationColorBlue)

        For Column = 0 To BmpBlank.Width - 1
            For Row = 0 To BmpBlank.Height - 1
                BmpBlank.SetPixel(Column, Row, BlankColor)
            Next
        Next

        Return BmpBlank

L0:
        On Error Resume Next
        Return New Bitmap(1, 1)
    End Function

#End Region
#Region " fnGfx_BmpRamIntensify (10G05)... "
'Intensify was introduced to be used internally for advanced drawing functions,
'This is a greyscale intensity function that does not alter hue...

    Public Sub fnGfx_BmpRamIntensify(ByRef DestinationImageBitmap As System.Drawing.Bitmap, Optional ByVal StrengthPercent As Double = 0.5)

        ' Works in place on the caller's bitmap. Each channel's distance from the pixel's grey
        ' average is multiplied by a factor, so values above 1 move colours away from grey and
        ' values below 1 move them toward it. Every pixel is rewritten fully opaque, because the
        ' three-argument FromArgb sets alpha to 255.
        On Error GoTo L0

        Dim Average As Double
        Dim AverageOffset As Double
        Dim Blue As Integer
        Dim Color As System.Drawing.Color
        Dim ColorIntensify As System.Drawing.Color
        Dim Column As Integer
        Dim Green As Integer
        Dim Red As Integer
        Dim Row As Integer

        ' The clamp keeps the factor strictly inside 0..2, so no setting makes every pixel exactly
        ' grey or doubles the offsets exactly.
        If StrengthPercent < 0.0001 Then StrengthPercent = 0.0001
        If StrengthPercent > 0.9999 Then StrengthPercent = 0.9999
        ' Worked example: strength 0.75 gives factor 1.5. A pixel (200,100,0) has average 100, so
        ' red 100+100*1.5=250, green stays 100, and blue 100-150=-50, which is clamped to 0,
        ' giving (250,100,0).
        StrengthPercent = StrengthPercent / 0.5 '0>2, 50%=1, 100%=2

        For Column = 0 To DestinationImageBitmap.Width - 1

            For Row = 0 To DestinationImageBitmap.Height - 1

                'Current color.
                Color = DestinationImageBitmap.GetPixel(Column, Row)

                'Get rgb bytes.
                Red = Color.R
                Green = Color.G
                Blue = Color.B

                'Get average of current rgb to use as greyscale base.
                Average = (Red + Green + Blue) / 3

                'Get red difference of average.
                AverageOffset = Red - Average
                'Intensify.
                AverageOffset = AverageOffset * StrengthPercent
                'Update red.
                Red = CInt(AverageOffset + Average)
                'Quality control.
                If Red < 0 Then Red = 0
                ' Clamping each channel separately means large factors saturate channels instead
                ' of wrapping past 0 or 255.
                If Red > 255 Then Red = 255

                'Get green difference of average.
                AverageOffset = Green - Average
                'Intensify.
                AverageOffset = AverageOffset * StrengthPercent
                'Update green.
                Green = CInt(AverageOffset + Average)
                'Quality control.
                If Green < 0 Then Green = 0
                If Green > 255 Then Green = 255

                'Get blue difference of average.
                AverageOffset = Blue - Average
                'Intensify.
                AverageOffset = AverageOffset * StrengthPercent
                'Update blue.
                Blue = CInt(AverageOffset + Average)
                'Quality control.
                If Blue < 0 Then Blue = 0
                If Blue > 255 Then Blue = 255

                'Store intensified color.
                ColorIntensify = System.Drawing.Color.FromArgb(Red, Green, Blue)
                ' SetPixel per pixel is simple but slow on large images; the loop visits every
                ' pixel exactly once.
                DestinationImageBitmap.SetPixel(Column, Row, ColorIntensify)
            Next Row
        Next Column

        Exit Sub

L0:
        On Error Resume Next

    End Sub

#End Region
#Region " fnGfx_BmpRamPlot (10G06)... "

    ''' <summary>
    ''' Renders a series as a filled area chart of exactly DestinationWidth x DestinationHeight. The
    ''' series is first cosine-interpolated, then scaled into 0..1. The area is drawn at a larger
    ''' working size, one column per interpolated value, optionally smoothed, flipped or both, and
    ''' finally resized down. Empty data, too few values or any error give a blank bitmap in the
    ''' background colour.
    ''' </summary>
    Public Function fnGfx_BmpRamPlot(ByRef SourceData() As Double, ByVal MaximizeData As Boolean, ByVal DestinationWidth As Integer, ByVal DestinationHeight As Integer, Optional ByVal ColorBackRed As Byte = 0, Optional ByVal ColorBackGreen As Byte = 0, Optional ByVal ColorBackBlue As Byte = 0, Optional ByVal ForeIsInvertedBack As Boolean = True, Optional ByVal ColorForeRed As Byte = 255, Optional ByVal ColorForeGreen As Byte = 255, Optional ByVal ColorForeBlue As Byte = 255, Optional ByVal BackIsInvertedFore As Boolean = False, Optional ByVal UseGradientBlending As Boolean = True, Optional ByVal UseSmoothing As Boolean = True, Optional ByVal FlipImage As Boolean = False) As Bitmap

        On Error GoTo L1

        Dim BmpHeight As Integer
        Dim ColorBack As System.Drawing.Color
        Dim ColorFore As System.Drawing.Color
        Dim DataConverted() As Double
        Dim Graph As System.Drawing.Bitmap
        Dim IndexStep As Integer
        Dim PixelY As Integer
        Dim Points() As System.Drawing.Point
        Dim PointsPerPoint As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim YOffset As Double
        Dim YStep As Double

        ' With the default ForeIsInvertedBack, any given foreground is ignored. A black background
        ' gives a white plot, and background (0,64,255) gives foreground (255,191,0).
        ' BackIsInvertedFore is only read when ForeIsInvertedBack is False.
        If ForeIsInvertedBack Then
            'Foreground color option.
            ColorForeRed = CByte(255 - ColorBackRed)
            ColorForeGreen = CByte(255 - ColorBackGreen)
            ColorForeBlue = CByte(255 - ColorBackBlue)
        Else
            'Background color option.
            If BackIsInvertedFore Then
                ColorBackRed = CByte(255 - ColorForeRed)
                ColorBackGreen = CByte(255 - ColorForeGreen)
                ColorBackBlue = CByte(255 - ColorForeBlue)
            End If
        End If

        ' At least two values are needed: UBound below 1 means Nothing, an empty array or a single
        ' value, and all of these give the plain background.
        If SourceData Is Nothing Then Return fnGfx_BmpRamBlank(DestinationWidth, DestinationHeight, ColorBackRed, ColorBackGreen, ColorBackBlue)
        If UBound(SourceData) < 1 Then Return fnGfx_BmpRamBlank(DestinationWidth, DestinationHeight, ColorBackRed, ColorBackGreen, ColorBackBlue)

        ColorFore = Color.FromArgb(255, ColorForeRed, ColorForeGreen, ColorForeBlue)
        ColorBack = Color.FromArgb(255, ColorBackRed, ColorBackGreen, ColorBackBlue)

        ' Sizes are only floored here, not capped. Extreme values end up in the error handler
        ' through the bitmap constructors.
        If DestinationWidth < 1 Then DestinationWidth = 1
        If DestinationHeight < 1 Then DestinationHeight = 1

        'Interpolation/resampling.
        ReDim DataConverted(0)
        Dim DataSource() As Double
        Dim DataCount As Integer = UBound(SourceData) + 1
        ' Example: 100 values for an 800-wide plot gives (800-100)/100 = 7, so PointsPerPoint is
        ' 14 and fnNum_Interpolate returns 100*15 = 1500 values.
        If DataCount < DestinationWidth Then
            'Upsample.
            ' At least one point is added between values, as when downsampling; 600 values for an
            ' 800 wide plot would otherwise round to none.
            PointsPerPoint = 2 * Math.Max(1, CInt((DestinationWidth - DataCount) / DataCount))
            DataSource = fnNum_Interpolate(SourceData, PointsPerPoint)
            ' MaximizeData selects full scaling, where the highest value reaches 1. Otherwise
            ' values already within 0..1 keep their height, and only larger ranges are pulled
            ' down.
            DataConverted = fnNum_NormalizeZeroToOne(DataSource, Not MaximizeData)
        Else
            'Downsample.
            PointsPerPoint = 2
            DataSource = fnNum_Interpolate(SourceData, PointsPerPoint)
            DataConverted = fnNum_NormalizeZeroToOne(DataSource, Not MaximizeData)
        End If
        ' A single-element array is what the normalizer returns for flat or unusable data, so such
        ' series are drawn as a blank background.
        If DataConverted Is Nothing Then Return fnGfx_BmpRamBlank(DestinationWidth, DestinationHeight, ColorBackRed, ColorBackGreen, ColorBackBlue)
        If UBound(DataConverted) = 0 Then Return fnGfx_BmpRamBlank(DestinationWidth, DestinationHeight, ColorBackRed, ColorBackGreen, ColorBackBlue)

        ' PointsPerColumn is how many working columns map onto one output column. For example,
        ' 1500 columns for an 800-wide plot gives 1.875.
        Dim PointsPerColumn As Double = (UBound(DataConverted) + 1) / DestinationWidth
        Dim WidthMultiple As Double = PointsPerColumn 'Prevents tiny graph by shrink.

        'Draw to multi-rectangle bitmap for downsample smoothing.
        Graph = New Bitmap(UBound(DataConverted) + 1, CInt(DestinationHeight * WidthMultiple))
        Dim NewGraphics As System.Drawing.Graphics
        NewGraphics = System.Drawing.Graphics.FromImage(Graph)
        NewGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        NewGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        ' There are two more points than values: a bottom corner at each end closes the polygon
        ' around the series.
        ReDim Points(UBound(DataConverted) + 2)

        'Scaled for height.
        Dim GraphHeight As Double = Graph.Height

        'Set series points.
        For X = 1 To UBound(Points) - 1
            ' Value 1 maps to row 0 at the top. Value 0 maps to row Graph.Height, one below the
            ' last pixel row, so zero values draw nothing in the fill loops.
            Points(X).X = X
            Points(X).Y = Graph.Height - CInt(DataConverted(X - 1) * GraphHeight)
        Next

        'Set base points.
        Points(0).X = 0
        Points(0).Y = Graph.Height - 1 'Bottom-left corner.
        ' The first series point is moved onto column 0, and the last series point onto the last
        ' column, so the polygon spans the full width. The series points in between sit at their
        ' own indices.
        Points(1).X = 0

        Points(UBound(Points) - 1).X = Graph.Width - 1
        Points(UBound(Points)).Y = Points(0).Y 'Set to current bottom point.
        Points(UBound(Points)).X = Graph.Width - 1

        'Draw...
        NewGraphics.Clear(ColorBack)
        ' BmpHeight is the index of the bottom pixel row, where each column's fill starts.
        BmpHeight = Graph.Height - 1

        'Draw function on bitmap.
        Dim PenFore As New System.Drawing.Pen(ColorFore)
        Dim PenBack As New System.Drawing.Pen(ColorBack)

        ' Each point gets a vertical line from its value down to the bottom row. Points 0 and 1
        ' share column 0, so that column is drawn twice.
        If Not UseGradientBlending Then
            'Plain draw.
            For IndexStep = 0 To UBound(Points)
                NewGraphics.DrawLine(PenFore, Points(IndexStep).X, Points(IndexStep).Y, Points(IndexStep).X, BmpHeight)
            Next
        Else
            'Gradient draw.
            Dim ColorsBlend() As System.Drawing.Color
            ' The palette has one entry per working row, from black to the foreground colour.
            ColorsBlend = fnGfx_ColorBlend(Color.Black, ColorFore, Graph.Height)
            'Scale subtraction.
            For IndexStep = 0 To UBound(Points)
                ' The whole palette is stretched over each column's own height. So every bar runs
                ' from black at its base toward the foreground colour at its tip, whatever its
                ' length. A zero value gives a division by zero, which as a Double becomes
                ' infinity, and its loop below runs no times.
                YStep = (UBound(ColorsBlend) + 1) / (BmpHeight + 1 - Points(IndexStep).Y)
                YOffset = 0
                PixelY = BmpHeight
                For Y = BmpHeight To Points(IndexStep).Y Step -1
                    Graph.SetPixel(Points(IndexStep).X, PixelY, ColorsBlend(CInt(YOffset)))
                    YOffset = YOffset + YStep
                    PixelY = PixelY - 1
                Next
            Next
        End If

        ' The polygon outline is drawn in the background colour over the fill, trimming a
        ' one-pixel edge along the curve and the base.
        NewGraphics.DrawPolygon(PenBack, Points)

        PenBack.Dispose()
        PenFore.Dispose()
        NewGraphics.Dispose()

        ' Halving and then doubling through fnGfx_BmpRamResize softens the edges. Each
        ' intermediate bitmap is disposed once the next one exists.
        If UseSmoothing Then
            Dim GraphHalf As Bitmap
            GraphHalf = fnGfx_BmpRamResize(Graph, 0.5, 0.5)
            Graph.Dispose()
            Graph = fnGfx_BmpRamResize(GraphHalf, 2, 2)
            GraphHalf.Dispose()
        End If

        ' The flip is vertical, so the fill hangs from the top edge instead of rising from the
        ' bottom.
        If FlipImage Then
            Graph.RotateFlip(RotateFlipType.RotateNoneFlipY)
        End If

        'Resize down to actual...
        fnGfx_BmpRamPlot = fnGfx_BmpRamResize(Graph, DestinationWidth / Graph.Width, DestinationHeight / Graph.Height)
        ' The final resize uses factors DestinationWidth/Graph.Width and
        ' DestinationHeight/Graph.Height, which scale the working bitmap back to the requested
        ' size, so Graph can be disposed after it has been read.
        Graph.Dispose()

        Exit Function

L1:
        On Error Resume Next
        Return fnGfx_BmpRamBlank(DestinationWidth, DestinationHeight, ColorBackRed, ColorBackGreen, ColorBackBlue)
    End Function
#End Region
    ''' <summary>
    ''' One candle per run of source values. Each X field is an index into the source array stored
    ''' as a Double, and each Y field is the value at that index.
    ''' </summary>
    Private Structure OHLC
        Dim a_OpenX As Double
        Dim b_OpenY As Double
        Dim c_HighX As Double
        Dim d_HighY As Double
        Dim e_LowX As Double
        Dim f_LowY As Double
        Dim g_CloseX As Double
        Dim h_CloseY As Double
    End Structure
    ''' <summary>
    ''' Returns DesiredIndexes opaque colours stepping linearly per channel from ColorFrom to
    ''' ColorTo, with both ends exact. Fewer than 3 indexes, or any error, gives a single-element
    ''' array holding a default Color.
    ''' </summary>
    Public Function fnGfx_ColorBlend(ByVal ColorFrom As Color, ByVal ColorTo As Color, ByVal DesiredIndexes As Integer) As Color()

        On Error GoTo L0

        Dim B() As Integer
        Dim G() As Integer
        Dim Index As Integer
        Dim Offset As Double
        Dim R() As Integer
        Dim ThisColor() As Color
        Dim X As Double

        If DesiredIndexes < 3 Then
            '0-1 indexes will produce error, 2 indexes will produce 2 identical colors...
            Return New Color(0) {}
        End If

        ReDim R(DesiredIndexes - 1)
        ReDim G(DesiredIndexes - 1)
        ReDim B(DesiredIndexes - 1)
        R(0) = ColorFrom.R : R(UBound(R)) = ColorTo.R
        G(0) = ColorFrom.G : G(UBound(G)) = ColorTo.G
        B(0) = ColorFrom.B : B(UBound(B)) = ColorTo.B
        ' X accumulates the fractional step, and each entry is rounded from the running total, so
        ' rounding errors do not build up. Black to white in 5 steps gives 0, 64, 128, 191, 255.
        Offset = (R(UBound(R)) - R(0)) / UBound(R)
        X = R(0)
        For Index = 1 To UBound(R) - 1
            X = X + Offset
            R(Index) = CInt(X)
        Next
        Offset = (G(UBound(G)) - G(0)) / UBound(G)
        X = G(0)
        For Index = 1 To UBound(G) - 1
            X = X + Offset
            G(Index) = CInt(X)
        Next
        Offset = (B(UBound(B)) - B(0)) / UBound(B)
        X = B(0)
        For Index = 1 To UBound(B) - 1
            X = X + Offset
            B(Index) = CInt(X)
        Next

        ReDim ThisColor(DesiredIndexes - 1)
        For Index = 0 To UBound(ThisColor)
            ThisColor(Index) = Color.FromArgb(255, R(Index), G(Index), B(Index))
        Next

        Return ThisColor

L0:
        On Error Resume Next
        Return New Color(0) {}
    End Function
    ''' <summary>
    ''' The result is a same-length copy of SourceData in every branch; ItemsInArray only decides
    ''' whether fnNum_Candles is run first. For example, ItemsInArray 100 asks for 100 \ 4 = 25
    ''' candles.
    ''' </summary>
    Public Function fnNum_ArrayResize(ByRef SourceData() As Double, ByVal ItemsInArray As Integer) As Double()

        'Arrays to trace, must be same size.

        On Error GoTo L0

        Dim Candles() As clsWaveImage7.OHLC

        ' Equal length skips the candle step and goes straight to copying the source.
        If ItemsInArray > UBound(SourceData) + 1 Then
            'Upsample.
        ElseIf ItemsInArray = UBound(SourceData) + 1 Then
            'Is the optimal candle count,
            '- no need, arrays are as requested.
            GoTo L0
        Else
            'Down sample.
        End If

        Candles = fnNum_Candles(SourceData, ItemsInArray \ 4)

L0:
        On Error Resume Next

        Dim ResultData(0) As Double
        ' Arrays with fewer than two elements are not copied; the caller then gets a single zero.
        If UBound(SourceData) > 0 Then
            ReDim ResultData(UBound(SourceData))
            ' BlockCopy counts bytes, and Buffer.ByteLength gives eight bytes per Double, so the
            ' whole source is copied into the equally sized result.
            Buffer.BlockCopy(SourceData, 0, ResultData, 0, Buffer.ByteLength(SourceData))
        End If
        Return ResultData
    End Function
    ''' <summary>
    ''' Splits the series into consecutive inclusive runs and records each run's first value, last
    ''' value, highest and lowest, with their indices. Too little data or any error gives a single
    ''' all-zero candle.
    ''' </summary>
    Private Function fnNum_Candles(ByRef SourceData() As Double, ByVal NumberOfCandles As Integer) As clsWaveImage7.OHLC()

        'Trace source data.
        'OHLC

        'Candle traced lines thru highs, lows, open and close.

        On Error GoTo L1

        Dim CandleCount As Integer
        Dim CandleIndex As Integer
        Dim Candles() As clsWaveImage7.OHLC
        Dim CurrentPoint As Integer
        Dim FinalCandle As Integer
        Dim FirstPoint As Integer
        Dim ItemsPerCandle As Double
        Dim MaximumCandles As Double
        Dim MinimumCandles As Double
        Dim PointIndex As Integer
        Dim PointOffset As Double
        Dim PointsPerCandle As Double
        Dim SourceCount As Double

        ' At least two values are needed to go on, though the check on ItemsPerCandle below raises
        ' the real minimum to 16.
        If SourceData Is Nothing Then GoTo L1
        If UBound(SourceData) <= 0 Then GoTo L1

        If NumberOfCandles < 1 Then NumberOfCandles = 1

        'Count source.
        SourceCount = UBound(SourceData) + 1

        'Get maximum.
        ItemsPerCandle = SourceCount / 4 'Each candle includes 4 tracing points (OHLC).
        ' With four points per candle, ItemsPerCandle is the maximum candle count. Fewer than 16
        ' values makes it fall below 4 and ends with the empty candle.
        If ItemsPerCandle < 4 Then GoTo L1

        MinimumCandles = 1
        MaximumCandles = ItemsPerCandle

        'Verify minimum/maximum...
        If NumberOfCandles < MinimumCandles Then NumberOfCandles = CInt(MinimumCandles)
        If NumberOfCandles < 1 Then GoTo L1
        If NumberOfCandles > MaximumCandles Then NumberOfCandles = CInt(MaximumCandles)
        If NumberOfCandles < 1 Then GoTo L1

        'Get period points.
        PointsPerCandle = ItemsPerCandle / NumberOfCandles

        ' PointsPerCandle is SourceCount / (4 * NumberOfCandles), so this requires NumberOfCandles
        ' to be at most SourceCount / 16.
        If PointsPerCandle < 4 Then GoTo L1

        'Number of candles.
        CandleCount = CInt(SourceCount / PointsPerCandle)

        ' CandleCount works out to four times NumberOfCandles, since SourceCount / PointsPerCandle
        ' = 4 * NumberOfCandles. The loop only corrects rounding.
        Do While CandleCount * PointsPerCandle < SourceCount
            CandleCount = CandleCount + 1
        Loop

        'Create array...
        ReDim Candles(CandleCount - 1)

        CandleIndex = 0
        FirstPoint = 0
        CurrentPoint = 0
        PointIndex = 0
        PointOffset = 0

        FinalCandle = -1

        'Loop thru all candles...
        For CandleIndex = 0 To UBound(Candles)

            ' Example: 160 values and 2 candles requested give PointsPerCandle 20 and CandleCount
            ' 8. The runs are 0-20, 21-40 and so on up to 121-140. The eighth would end at index
            ' 160, past the last index 159, so the loop stops with seven candles.
            PointOffset = PointOffset + PointsPerCandle 'Always a fraction ...
            CurrentPoint = CInt(PointOffset)

            With Candles(CandleIndex)
                ' Both ends of a run must be valid indices. The first run that ends past the array
                ' ends the loop, and only the completed candles are kept.
                If FirstPoint <= UBound(SourceData) And CurrentPoint <= UBound(SourceData) Then
                    'Current candle are within array bounds...
                    For PointIndex = FirstPoint To CurrentPoint
                        'Loop thru points that belong to current candle.
                        If PointIndex = FirstPoint Then
                            ' Open, high and low all start at the run's first value, and close is
                            ' taken from the run's last index, so later points only ever move high
                            ' or low.
                            .a_OpenX = FirstPoint
                            .b_OpenY = SourceData(CInt(.a_OpenX))
                            .c_HighX = .a_OpenX
                            .d_HighY = .b_OpenY
                            .e_LowX = .a_OpenX
                            .f_LowY = .b_OpenY
                            .g_CloseX = CurrentPoint
                            .h_CloseY = SourceData(CInt(.g_CloseX))
                        ElseIf SourceData(PointIndex) > .d_HighY Then
                            ' Points tie with the current high or low are ignored, so the earliest
                            ' index of an extreme is kept.
                            .c_HighX = PointIndex
                            .d_HighY = SourceData(CInt(.c_HighX))
                        ElseIf SourceData(PointIndex) < .f_LowY Then
                            .e_LowX = PointIndex
                            .f_LowY = SourceData(CInt(.e_LowX))
                        End If
                    Next
                    'Candle is done, prepare to continue...
                    FinalCandle = FinalCandle + 1
                Else
                    Exit For
                End If
                'Current next candle.
                FirstPoint = CurrentPoint + 1
            End With
        Next

        ' FinalCandle counts finished candles from -1. ReDim Preserve drops the unfilled entries
        ' at the end of the array.
        If FinalCandle >= 0 Then
            ReDim Preserve Candles(FinalCandle)
            Return Candles
        End If

L1:
        On Error Resume Next

        ' This is the fallback result: a single candle with every field zero.
        Dim CandleEmpty(0) As clsWaveImage7.OHLC
        With CandleEmpty(0)
            .a_OpenX = 0
            .b_OpenY = 0
            .c_HighX = 0
            .d_HighY = 0
            .e_LowX = 0
            .f_LowY = 0
            .g_CloseX = 0
            .h_CloseY = 0
        End With
        Return CandleEmpty

    End Function

#Region " fnNum_Interpolate (10G07)... "

    ''' <summary>
    ''' Returns SourceCount * (P + 1) values, where P is PointsBetweenPoints rounded down to even.
    ''' Three values a, b, c with P = 2 give [a, a, two cosine points, b, two cosine points, c, c].
    ''' A PointsBetweenPoints below 1, Nothing, or any error gives a single zero.
    ''' </summary>
    Public Function fnNum_Interpolate(ByRef SourceData() As Double, Optional ByVal PointsBetweenPoints As Integer = 24) As Double()
        'Interpolation used to upsample or expand a given source curve to a requested level of detail.
        'Trig used to create a perfect series of interpolated values between each point on the source curve origonally given.
        'Generates a smooth curve from the points in the source curve by adding the interpolated points.

        On Error GoTo L1

        Dim CurrentPoint As Integer
        Dim DestinationCount As Integer
        Dim DestinationData() As Double
        Dim HalfPoints As Integer
        Dim InterpolatedIndex As Integer
        Dim InterpolatedPart As Double
        Dim Offset As Double
        Dim SourceCount As Integer
        Dim SourceIndex As Integer
        Dim StepOffset As Double

        ' A value of 1 passes this check but rounds to 0 below, and the function then returns a
        ' plain copy of the source.
        If PointsBetweenPoints < 1 Then GoTo L1
        If SourceData Is Nothing Then GoTo L1

        ' Splitting P into halves puts HalfPoints copies of the first value at the head and
        ' HalfPoints + 1 copies of the last value at the tail. This keeps the total at SourceCount
        ' * (P + 1).
        HalfPoints = CInt(Math.Floor(PointsBetweenPoints / 2))
        PointsBetweenPoints = HalfPoints * 2

        'Set interpolated array size
        SourceCount = UBound(SourceData) + 1
        DestinationCount = SourceCount * (PointsBetweenPoints + 1)
        ReDim DestinationData(DestinationCount - 1)

        ' Each step moves 1/(P+1) of the way between two source values, so the cosine points stop
        ' short of the next value, which gets its own slot.
        InterpolatedPart = 1.0 / (PointsBetweenPoints + 1)

        ' The head repeats the first value HalfPoints times. With HalfPoints 0 the loop runs no
        ' times.
        For CurrentPoint = 0 To HalfPoints - 1
            'Start of array.
            DestinationData(CurrentPoint) = SourceData(0)
        Next

        'Cosine interpolation between each source point and the next.
        CurrentPoint = HalfPoints - 1
        For SourceIndex = 0 To UBound(SourceData) - 1
            CurrentPoint = CurrentPoint + 1
            DestinationData(CurrentPoint) = SourceData(SourceIndex)
            StepOffset = 0
            For InterpolatedIndex = 0 To PointsBetweenPoints - 1
                StepOffset = StepOffset + InterpolatedPart
                ' The cosine runs from 1 down to -1 across a gap, so the curve leaves and reaches
                ' each source value with zero slope.
                Offset = Math.Cos(Math.PI * StepOffset)
                CurrentPoint = CurrentPoint + 1
                ' The formula ((a + b) + (a - b) * cos) / 2 gives a at the start and b at the end.
                ' For a = 0, b = 10 and P = 2, it gives 2.5 and then 7.5.
                DestinationData(CurrentPoint) = (SourceData(SourceIndex) + SourceData(SourceIndex + 1) + (SourceData(SourceIndex) * Offset) - (SourceData(SourceIndex + 1) * Offset)) / 2
            Next
        Next

        ' The tail covers the last HalfPoints + 1 slots, just after the final cosine point. The
        ' array therefore ends with HalfPoints + 1 copies of the last source value. With a single
        ' source value, head and tail together fill the whole array.
        For CurrentPoint = UBound(DestinationData) - HalfPoints To UBound(DestinationData)
            'End of array.
            DestinationData(CurrentPoint) = SourceData(UBound(SourceData))
        Next

        Return DestinationData

L1:
        On Error Resume Next

        Return New Double(0) {}

    End Function

#End Region
#Region " fnNum_Continuous (10G06)... "

#End Region
#Region " fnNum_NormalizeToInteger (10G09)... "

    ''' <summary>
    ''' Maps values linearly so the smallest becomes MinimumValue and the largest becomes
    ''' MaximumValue, rounding each result. If MinimumValue is above MaximumValue, the mapping runs
    ''' the other way. Equal bounds, Nothing, flat data or any error give a single zero.
    ''' </summary>
    Public Function fnNum_NormalizeToInteger(ByRef SourceData() As Double, Optional ByVal MinimumValue As Integer = 0, Optional ByVal MaximumValue As Integer = 100) As Integer()

        'Minimum/maximum user requested val.
        'New values convert source, multiplier etc

        On Error GoTo L1

        Dim Destination() As Integer
        Dim Index As Integer
        Dim IndexMaximum As Double
        Dim IndexMinimum As Double
        Dim Multiplier As Double
        Dim Offset As Double
        Dim Range As Integer

        ' Equal bounds would map every value to one number, so this case returns the fallback
        ' instead.
        If MinimumValue = MaximumValue Then GoTo L1

        If SourceData Is Nothing Then GoTo L1
        Range = MaximumValue - MinimumValue 'Desired range.
        ReDim Destination(UBound(SourceData)) 'Size destination array.

        'Find current high/low.
        IndexMinimum = SourceData(0) : IndexMaximum = IndexMinimum : For Index = 0 To UBound(SourceData)
            If SourceData(Index) < IndexMinimum Then IndexMinimum = SourceData(Index)
            If SourceData(Index) > IndexMaximum Then IndexMaximum = SourceData(Index)
        Next Index

        'Get current range, make sure it is not 0.
        Offset = IndexMaximum - IndexMinimum
        ' All values equal would make Multiplier divide by zero, so flat data also returns the
        ' single-zero fallback.
        If Offset = 0 Then GoTo L1

        Multiplier = Range / Offset

        For Index = 0 To UBound(SourceData)
            ' Example: [2, 4, 6] into 0..100 gives Multiplier 25 and results 0, 50, 100. Into
            ' 100..0 the same data gives 100, 50, 0.
            Destination(Index) = CInt(MinimumValue + CInt((SourceData(Index) - IndexMinimum) * Multiplier))
        Next

        Return Destination

L1:
        On Error Resume Next

        Return New Integer(0) {}
    End Function

#End Region
#Region " fnNum_NormalizeZeroToOne (10G10)... "

    ''' <summary>
    ''' Returns a scaled copy and never changes the source. Negative data is first shifted up so its
    ''' lowest value is 0. The values are then divided by the highest value, but the lowest is not
    ''' subtracted, so positive data keeps its offset: [50, 100] becomes [0.5, 1]. Nothing, flat
    ''' positive data or any error give a single zero.
    ''' </summary>
    Public Function fnNum_NormalizeZeroToOne(ByRef SourceData() As Double, Optional ByVal PulldownOnly As Boolean = True) As Double()

        On Error GoTo L1

        Dim CurrentHighLow As Double
        Dim Destination() As Double
        Dim HighestPoint As Double
        Dim Index As Integer
        Dim LowestPoint As Double
        Dim Multiplier As Double

        ' fnGfx_BmpRamPlot treats the single-zero fallback as no data and draws a blank
        ' background.
        If SourceData Is Nothing Then GoTo L1

        ReDim Destination(UBound(SourceData)) 'Size destination array.

        'Find current high/low.
        LowestPoint = SourceData(0)
        HighestPoint = LowestPoint
        For Index = 0 To UBound(SourceData)
            If SourceData(Index) < LowestPoint Then LowestPoint = SourceData(Index)
            If SourceData(Index) > HighestPoint Then HighestPoint = SourceData(Index)
            Destination(Index) = SourceData(Index)
        Next

        'Check for negatives...
        CurrentHighLow = 0
        ' Example: [-2, 0, 6] is shifted by 2 to [0, 2, 8] and then scaled to [0, 0.25, 1]. Only
        ' HighestPoint is updated for the shift; LowestPoint keeps its original value.
        If LowestPoint < 0 Then
            'Add to lowest absolute value to 0
            CurrentHighLow = -LowestPoint
            'Re-pull up values.
            For Index = 0 To UBound(SourceData)
                Destination(Index) = CurrentHighLow + Destination(Index)
            Next
            'Get high value.
            HighestPoint = HighestPoint + CurrentHighLow
        End If

        'Make sure that high != low.
        If HighestPoint = LowestPoint Then GoTo L1

        ' Multiplier is the reciprocal of the highest value after any shift, so that value becomes
        ' exactly 1.
        Multiplier = 1.0 / HighestPoint 'ie 100=0.01

        ' With PulldownOnly, data already topping out at 1 or below is returned unscaled, so [0.2,
        ' 0.5] stays as is. Without it, the same data becomes [0.4, 1].
        If PulldownOnly Then
            If HighestPoint > 1 Then
                For Index = 0 To UBound(Destination)
                    Destination(Index) = Destination(Index) * Multiplier
                Next
            End If
        Else
            For Index = 0 To UBound(Destination)
                Destination(Index) = Destination(Index) * Multiplier
            Next
        End If

        Return Destination

L1:
        On Error Resume Next

        Return New Double(0) {}
    End Function

#End Region
#Region " fnGfx_BmpRamToJpgFile (10B12)... "

    ''' <summary>
    ''' Saves the bitmap as JPEG at quality 100 or 50, resizing first only when a requested
    ''' dimension is positive and differs from the source. A bitmap with zero width or height is
    ''' skipped, and failures end silently.
    ''' </summary>
    Public Sub fnGfx_BmpRamToJpgFile(ByRef SourceImageBitmap As System.Drawing.Bitmap, ByVal ImageFilePath As String, Optional ByVal IsHighQuality As Boolean = True, Optional ByVal DestinationWidth As Integer = 0, Optional ByVal DestinationHeight As Integer = 0)

        On Error GoTo L0

        If SourceImageBitmap.Width < 1 Then
            Exit Sub
        ElseIf SourceImageBitmap.Height < 1 Then
            Exit Sub
        End If

        Dim BitmapResized As System.Drawing.Bitmap
        Dim Encoder As System.Drawing.Imaging.Encoder
        Dim Encoder_Parameter As System.Drawing.Imaging.EncoderParameter
        Dim Encoder_Parameters As System.Drawing.Imaging.EncoderParameters
        Dim ExtensionName As String
        Dim Image_CodecInfo As System.Drawing.Imaging.ImageCodecInfo
        Dim ResizingNeeded As Boolean
        Dim ResizeHeight As Double
        Dim ResizeWidth As Double

        ImageFilePath = Trim(ImageFilePath)
        ExtensionName = Right(LCase(ImageFilePath), 4)
        ' The test is case sensitive only after LCase, so "Photo.JPG" is kept. "photo.jpeg"
        ' becomes "photo.jpeg.jpg".
        If ExtensionName <> ".jpg" Then ImageFilePath &= ".jpg"

        ResizingNeeded = False
        ResizeWidth = 1
        ResizeHeight = 1
        ' Each axis gets its own factor. For example, a 400x300 source with DestinationWidth 200
        ' and height 0 is saved at 200x300, not 200x150.
        If DestinationWidth > 0 Then
            If DestinationWidth <> SourceImageBitmap.Width Then
                ResizeWidth = DestinationWidth / SourceImageBitmap.Width
            End If
        End If
        If ResizeWidth <> 1 Then ResizingNeeded = True
        If DestinationHeight > 0 Then
            If DestinationHeight <> SourceImageBitmap.Height Then
                ResizeHeight = DestinationHeight / SourceImageBitmap.Height
            End If
        End If
        If ResizeHeight <> 1 Then ResizingNeeded = True

        ' Without resizing, the caller's own bitmap is saved directly, which is why it is disposed
        ' below only when a resized copy was made.
        If ResizingNeeded Then
            BitmapResized = fnGfx_BmpRamResize(SourceImageBitmap, ResizeWidth, ResizeHeight)
        Else
            BitmapResized = SourceImageBitmap
        End If

        ' The codec comes from the installed encoders. If no JPEG encoder is found, the lookup
        ' gives Nothing, Save then fails, and the handler ends the sub with no file written.
        Image_CodecInfo = fnGfx_EncoderGetInfo(Imaging.ImageFormat.Jpeg)
        Encoder = Imaging.Encoder.Quality
        Encoder_Parameters = New Imaging.EncoderParameters(1)
        If IsHighQuality Then
            Encoder_Parameter = New Imaging.EncoderParameter(Encoder, 100L)
        Else
            Encoder_Parameter = New Imaging.EncoderParameter(Encoder, 50L)
        End If
        Encoder_Parameters.Param(0) = Encoder_Parameter
        BitmapResized.Save(ImageFilePath, Image_CodecInfo, Encoder_Parameters)
        ' Only the temporary resized bitmap is disposed; the caller keeps ownership of
        ' SourceImageBitmap.
        If ResizingNeeded Then BitmapResized.Dispose()

        Exit Sub

L0:
        On Error Resume Next
    End Sub

#End Region
#Region " fnGfx_EncoderGetInfo [support function] (-????)... "

    ''' <summary>
    ''' Searches the GDI+ encoders for one whose FormatID equals the format's Guid, returning the
    ''' first match, or Nothing when there is none or the lookup fails.
    ''' </summary>
    Private Function fnGfx_EncoderGetInfo(ByVal DestinationFormat As System.Drawing.Imaging.ImageFormat) As System.Drawing.Imaging.ImageCodecInfo

        On Error GoTo L0
        Dim J As Integer
        Dim Encoders() As System.Drawing.Imaging.ImageCodecInfo

        Encoders = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        J = 0
        While J < Encoders.Length
            ' The loop compares by format Guid rather than by codec name or MIME type, so the
            ' first encoder registered for the format is returned.
            If Encoders(J).FormatID = DestinationFormat.Guid Then Return Encoders(J)
            J = J + 1
        End While
        Return Nothing

L0:
        On Error Resume Next
        Return Nothing
    End Function

#End Region
#End Region

End Class
