' Provides shared drawing helpers for laying out PDF pages with PdfFileWriter, in inches from the
' bottom-left corner. The defaults describe a page 8.5 wide and 11 high with half-inch margins, so
' the centre is 4.25, the right edge 8.0 and the top 10.5. Each helper wraps its drawing in
' SaveGraphicsState and RestoreGraphicsState, so line width, colour and translation do not carry
' into later drawing. AddSectionTitle also moves the caller's vertical cursor down.
Imports PdfFileWriter

Public Class DiveLogUtilities

    ' Character coordinates are in inches, origin is bottom left (0,0), positve values move up right
    Public Const DEFAULTMARGIN As Double = 0.5
    Public Const DEFAULTCENTER As Double = 4.25
    Public Const DEFAULTLEFTSIDE As Double = 0.5
    Public Const DEFAULTRIGHTSIDE As Double = 8.0
    Public Const DEFAULTBOTTOMSIDE As Double = 0.5
    Public Const DEFAULTTOPSIDE As Double = 10.5
    Public Const DEFAULTTEXTLINESIZE As Double = 0.010
    Public Const DEFAULTSECTIONLINESIZE As Double = 0.025
    Public Const DEFAULTTEXTFONTSIZE As Double = 8.0
    Public Const DEFAULTTITLEFONTSIZE As Double = 14.0
    ''' <summary>
    ''' Converts points to inches at 72 points per inch.
    ''' </summary>
    Public Const DEFAULTFONTSIZETOINCH As Double = 0.0138889
    ''' <summary>
    ''' An 8-point font times 0.0138889 gives 0.1111112 inch.
    ''' </summary>
    Public Const DEFAULTTEXTLINEHEIGHT As Double = 0.1111112
    ''' <summary>
    ''' A 14-point font times 0.0138889 gives 0.1944446 inch.
    ''' </summary>
    Public Const DEFAULTTITLELINEHEIGHT As Double = 0.1944446

    ''' <summary>
    ''' Draws nothing when underline is False, so callers can pass their underline flag straight
    ''' through.
    ''' </summary>
    Public Shared Sub DrawTextLine(contents As PdfFileWriter.PdfContents, y As Double, x1 As Double, x2 As Double, underline As Boolean, Optional ByVal linesize As Double = DEFAULTTEXTLINESIZE)
        If underline Then      ' Underline text
            contents.SaveGraphicsState()
            contents.SetLineWidth(linesize)
            contents.DrawLine(x1, y, x2, y)
            contents.RestoreGraphicsState()
        End If
    End Sub

    Public Shared Sub DrawSectionLine(contents As PdfFileWriter.PdfContents, y As Double, Optional ByVal linesize As Double = DEFAULTSECTIONLINESIZE, Optional ByVal left As Double = DEFAULTLEFTSIDE, Optional ByVal right As Double = DEFAULTRIGHTSIDE)
        contents.SaveGraphicsState()
        contents.SetLineWidth(linesize)
        contents.DrawLine(left, y, right, y)
        contents.RestoreGraphicsState()
    End Sub

    ''' <summary>
    ''' The text is placed relative to x1 after translation, and justify decides whether x1 is its
    ''' centre, left or right edge.
    ''' </summary>
    Public Shared Sub AddSectionTitle(contents As PdfFileWriter.PdfContents, boldfont As PdfFileWriter.PdfFont, ByRef top As Double, title As String, Optional ByVal x1 As Double = DEFAULTCENTER, Optional ByVal titlefontsize As Double = DEFAULTTITLEFONTSIZE, Optional ByVal titlelineheight As Double = DEFAULTTITLELINEHEIGHT, Optional ByVal justify As PdfFileWriter.TextJustify = PdfFileWriter.TextJustify.Center)
        contents.SaveGraphicsState()
        contents.Translate(x1, top)
        ' The baseline sits one title line height below top, so the title hangs below the cursor
        ' rather than above it.
        contents.DrawText(boldfont, titlefontsize, 0, -(1 * titlelineheight), justify, title)
        contents.RestoreGraphicsState()
        ' This leaves 0.2 of a line as a gap. For a 14-point title at top 10.5, the baseline is
        ' near 10.306 and top becomes about 10.267.
        top -= (1.2 * titlelineheight)
    End Sub

    ''' <summary>
    ''' Takes the top-left corner, unlike the PDF call, which wants the bottom-left corner. For
    ''' example, top 10 and height 2 gives a bottom edge at 8.
    ''' </summary>
    Public Shared Sub DrawRectangle(contents As PdfFileWriter.PdfContents, left As Double, top As Double, width As Double, heigth As Double)
        contents.SaveGraphicsState()
        contents.SetLineWidth(DEFAULTTEXTLINESIZE)
        contents.SetColorStroking(Color.Black)
        contents.DrawRectangle(left, top - heigth, width, heigth, PdfFileWriter.PaintOp.CloseStroke)
        contents.RestoreGraphicsState()
    End Sub

    ''' <summary>
    ''' Takes the four edges instead of a corner and size, and strokes a 0.05-inch border, five
    ''' times the default text line width.
    ''' </summary>
    Public Shared Sub DrawBoldRectangle(contents As PdfFileWriter.PdfContents, left As Double, right As Double, bottom As Double, top As Double)
        contents.SaveGraphicsState()
        contents.SetLineWidth(0.05)
        contents.SetColorStroking(Color.Black)
        contents.DrawRectangle(left, bottom, right - left, top - bottom, PdfFileWriter.PaintOp.CloseStroke)
        contents.RestoreGraphicsState()
    End Sub

End Class
