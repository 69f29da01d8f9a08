' Builds the PDF dive log for one dive with the PdfFileWriter library. Define_Document stores the
' dive and draws a header across the page. It then fills two columns: the left one holds location,
' activity types, team and descriptions, and the right one holds client, outline values, the
' profile chart and the stage table. Each section takes a vertical position ByRef and moves it
' down by what it drew. Sections that overflow call NewPageConditionDiveLog, which adds or reuses
' the next page, so the footer that numbers pages is drawn last. The logo and chart bitmaps stay
' in fields until Define_Document_Dispose releases them.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports DecoLibrary
Imports PdfFileWriter
Imports PlotLibrary


Partial Public Class DiveLog_Template2

    'Print paramaters
    Private append_DecoPlanning As Boolean
    ''' <summary>
    ''' These three flags are set once by the constructor and read only in PopulateGraph. There they
    ''' decide which extra series are laid over the measured depth curve.
    ''' </summary>
    Private append_DecoMaxValues As Boolean
    Private append_DecoDiveSelection As Boolean

    ''' <summary>
    ''' The three arguments map one to one onto the append_ fields. Planning adds the planned series
    ''' and MaxValues adds the maximum-values series, each only when the outline has a Planning
    ''' object. DiveSelection adds the selected series only once the dive status has reached the
    ''' finished stage. Passing False for all three leaves the chart with just the measured profile.
    ''' </summary>
    Friend Sub New(ByVal doPrint_DecoPlanning As Boolean, ByVal doPrint_DecoMaxValues As Boolean, ByVal doPrint_DecoDiveSelection As Boolean)
        'load print parameters
        Me.append_DecoPlanning = doPrint_DecoPlanning
        Me.append_DecoMaxValues = doPrint_DecoMaxValues
        Me.append_DecoDiveSelection = doPrint_DecoDiveSelection

    End Sub

    'Page layout
    Private Const col1_X As Double = 0.4
    ''' <summary>
    ''' Positions are in page units. DEFAULTFONTSIZETOINCH treats one of them as 72 points, so 8.1
    ''' and 10.6 are the right edge and top of the printable area. Vertical values (the _Z names)
    ''' fall as the drawing moves down the page, so every section subtracts from its running Z.
    ''' </summary>
    Private Const colMargin_X As Double = 0.4
    ''' <summary>
    ''' The right edge of the right column. Right-justified header values and the width of the
    ''' right-hand frames, colRight_X - 4.25 = 3.85, both come from it. 4.25 is where the two
    ''' columns meet, midway between 0.4 and 8.1.
    ''' </summary>
    Private Const colRight_X As Double = 8.1
    Private Const rowMargin_Z As Double = 0.4
    ''' <summary>
    ''' The starting Z on every continuation page. Whenever a section overflows, its running Z is
    ''' reset to this value before it draws on the next page.
    ''' </summary>
    Private Const rowTop_Z As Double = 10.6
    Private Const colUnit_X As Double = 0.5
    Private Const colValue_Width As Double = 1.5
    ''' <summary>
    ''' The text start of the right column, 0.05 inside the column border at 4.25.
    ''' DefineDoc_DiveOutlineValues and DefineDoc_Graphic use this class-level value.
    ''' DefineDoc_DiveTable declares its own local col2_X, which hides it.
    ''' </summary>
    Private Const col2_X As Double = 4.3
    Private Const col3_X As Double = 5.3

    ''' <summary>
    ''' Both bitmaps belong to this instance. SetImageData fills the logo and PopulateGraph fills
    ''' the curve. They outlive Define_Document and are released only by Define_Document_Dispose, so
    ''' that call must come after the document has no further use for them.
    ''' </summary>
    Private imgCompanyLogo As Bitmap = Nothing
    Private imgCurve As Bitmap = Nothing


    ''' <summary>
    ''' Lays out the whole document. The header runs first and sets current_Z. Each column then
    ''' starts from that same Z and keeps its own running copy, so the columns are laid out
    ''' independently of one another. pageCount is passed through only to the header's revision
    ''' line. The ByRef Z of the last section in each column is not read afterwards.
    ''' </summary>
    Friend Sub Define_Document(ByVal m_dive As AxDive, ByVal pdfDoc As PdfDocument, ByVal pageCount As Integer)
        'Copy object parameters to local values
        dive = m_dive

        ' Both fonts are created once here and passed down to every section.
        ' DefineDoc_DiveOutlineValues is the one section that creates a further font, an italic
        ' one.
        Dim font_base As PdfFont = PdfFont.CreatePdfFont(pdfDoc, Template_Str.SansSerifFontName, FontStyle.Regular, True)
        Dim font_bold As PdfFont = PdfFont.CreatePdfFont(pdfDoc, Template_Str.SansSerifFontName, FontStyle.Bold, True)

        Dim page As PdfPage
        Dim contents As PdfContents

        'Add page to doc
        page = New PdfPage(pdfDoc)
        ' All drawing through this contents targets page 0. When pdfDoc arrives empty, that is the
        ' page added on the line above.
        contents = New PdfFileWriter.PdfContents(pdfDoc.GetPage(0))

        'PRINT : Project Data
        Dim current_Z As Double
        current_Z = rowTop_Z
        ' Draws the logo, the dive and revision block, the company address and the diver title. It
        ' then leaves current_Z just under the title, which is where both columns begin.
        DefineDoc_ProjectData(pdfDoc, font_base, font_bold, current_Z, pageCount)

        'Col1 : Location, project, team and descriptions
        Dim current_col1Z As Double
        current_col1Z = current_Z
        DefineDoc_Diver(pdfDoc, font_base, font_bold, current_col1Z)
        ' The section heading is centred at 2.325, the midpoint of the left column (0.4 to 4.25).
        ' col1Top_Z is captured after it, so the frame drawn below starts under the heading.
        DiveLogUtilities.AddSectionTitle(contents, font_bold, current_col1Z, Template_Str.DiveLog_Template2_ProjectSection, 2.325, 14, DiveLogUtilities.DEFAULTTITLELINEHEIGHT, TextJustify.Center)
        Dim col1Top_Z As Double = current_col1Z
        DefineDoc_Comments(pdfDoc, font_base, font_bold, current_col1Z)
        DefineDoc_Team(pdfDoc, font_base, font_bold, current_col1Z)
        DefineDoc_Descriptions(pdfDoc, font_base, font_bold, current_col1Z)
        ' The frame's fourth argument is col1Top_Z minus 1.15, which lines it up with the frames
        ' NewPageConditionDiveLog draws on added pages (10.6 - 9.45 = 1.15). If the left column
        ' spills onto page 1, this frame still covers only page 0.
        DiveLogUtilities.DrawRectangle(contents, col1_X - 0.05, col1Top_Z, 3.85, col1Top_Z - 0.4 - 0.75)

        'Col2 : Client, dive outline values, graphic and dive table
        Dim current_col2Z As Double
        current_col2Z = current_Z
        DefineDoc_Standby(pdfDoc, font_base, font_bold, current_col2Z)
        ' Same pattern as the left column: a heading centred at 6.175, the midpoint of 4.25 and
        ' 8.1, with col2Top_Z captured below it for the frame.
        DiveLogUtilities.AddSectionTitle(contents, font_bold, current_col2Z, Template_Str.DiveLog_Template2_DiveSection, 6.175, 14, DiveLogUtilities.DEFAULTTITLELINEHEIGHT, TextJustify.Center)
        Dim col2Top_Z As Double = current_col2Z
        DefineDoc_DiveOutlineValues(pdfDoc, font_base, font_bold, current_col2Z)
        DefineDoc_Graphic(pdfDoc, font_bold, current_col2Z)
        DefineDoc_DiveTable(pdfDoc, font_base, font_bold, current_col2Z)
        ' The right frame mirrors the left one. It starts at x 4.25, is 3.85 wide and has the same
        ' 1.15 offset in its height argument.
        DiveLogUtilities.DrawRectangle(contents, 4.25, col2Top_Z, colRight_X - 4.25, col2Top_Z - 0.4 - 0.75)

        'Checklist
        DefineDoc_ListCheck(pdfDoc, font_bold)

        ' This runs only after every section, because the descriptions and the stage table may
        ' have added pages. PageCount is final only at this point. Each page gets a new contents
        ' layer with a centred footer at Z 0.35. For example, the third page of four shows the
        ' company name followed by 3 and 4 around the Page and Of strings.
        For j As Integer = 0 To pdfDoc.PageCount - 1
            Dim pg As PdfPage = pdfDoc.GetPage(j)
            Dim pdf As New PdfContents(pg)

            Dim comp As AxContact
            ' When the project or its company is missing, an empty AxContact stands in. The footer
            ' then prints its CompanyName, whatever a new AxContact holds, rather than failing.
            If dive.Project IsNot Nothing AndAlso dive.Project.MyCompany IsNot Nothing Then
                comp = dive.Project.MyCompany
            Else
                comp = New AxContact
            End If

            Dim t1 As String = comp.CompanyName & Template_Str.Page & (j + 1).ToString & Template_Str.[Of] & pdfDoc.PageCount.ToString

            pdf.SaveGraphicsState()
            pdf.DrawText(font_base, 8, 4.25, 0.35, TextJustify.Center, t1)
            pdf.RestoreGraphicsState()


        Next

    End Sub

    ''' <summary>
    ''' Releases the two bitmaps built during layout and clears the fields. Calling it twice is
    ''' harmless, because each field is checked for Nothing first.
    ''' </summary>
    Friend Sub Define_Document_Dispose()
        'Dispose of created image object
        If Me.imgCompanyLogo IsNot Nothing Then
            Me.imgCompanyLogo.Dispose()
            Me.imgCompanyLogo = Nothing
        End If
        If Me.imgCurve IsNot Nothing Then
            Me.imgCurve.Dispose()
            Me.imgCurve = Nothing
        End If
    End Sub

#Region "Document Design : 1st page"

#Region "Header"

    ''' <summary>
    ''' Draws the page header on page 0 and moves projectData_Z down past everything it drew. That
    ''' is 5 address rows (5 × 0.1118 ≈ 0.559) plus 0.30000024 for the title. The dive, revision and
    ''' system block sits on the same rows as the address, so it does not push the position further.
    ''' </summary>
    Private Sub DefineDoc_ProjectData(ByVal pdfDoc As PdfDocument, ByVal font_base As PdfFont, ByVal font_bold As PdfFont, ByRef projectData_Z As Double, ByVal pageCount As Integer)
        Dim contents As New PdfContents(pdfDoc.GetPage(0))

        Dim company As AxContact
        ' The same company fallback as the footer, so that every company field read below has an
        ' object to read from.
        If dive.Project IsNot Nothing AndAlso dive.Project.MyCompany IsNot Nothing Then
            company = dive.Project.MyCompany
        Else
            company = New AxContact
        End If

        'Add project datas : Company, Date, Revision #, Pages #...
        If dive.Project IsNot Nothing Then
            ' Sizes the logo to fit within 500 by 200 pixels over a white background. When the
            ' picture cannot be loaded, imgCompanyLogo stays Nothing and no logo is drawn.
            Me.SetImageData(company.PicturePath, 500, 200, 1, True)
            If Me.imgCompanyLogo IsNot Nothing Then
                Dim CompanyLogo As New PdfImage(pdfDoc, Me.imgCompanyLogo, Nothing)
                contents.SaveGraphicsState()
                ' The logo is drawn 0.5 tall, with its width set to keep the bitmap's aspect
                ' ratio, and centred on 4.25. A 500 by 200 bitmap gives width 1.25 and a left edge
                ' at 3.625. Its bottom sits 0.5 below projectData_Z.
                Dim imgRatio As Double = Me.imgCompanyLogo.Width * 0.5 / Me.imgCompanyLogo.Height
                contents.DrawImage(CompanyLogo, 4.25 - imgRatio / 2, projectData_Z - 0.5, imgRatio, 0.5)
                contents.RestoreGraphicsState()
            End If


        End If

        Dim dataFontSize As Double = 7
        ' DEFAULTFONTSIZETOINCH (1/72) is one point in page units. So an 8-point row is 0.1111112, and the
        ' constants 0.1666668, 0.1944446 and 0.277778 used throughout are 12, 14 and 20 points.
        ' The 1.15 factor adds line spacing: a 7-point row is about 0.1118.
        Dim dataRowHeight As Double = (1.15 * (dataFontSize * DiveLogUtilities.DEFAULTFONTSIZETOINCH))
        contents.SaveGraphicsState()
        'Print dates and revision details
        contents.Translate(6.6, projectData_Z)
        contents.DrawText(font_base, dataFontSize, 0, -0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_DiveLog)
        contents.DrawText(font_base, dataFontSize, 0, -0.2222224, TextJustify.Left, Template_Str.DiveLog_Template2_Date)
        contents.DrawText(font_base, dataFontSize, 0, -0.3333336, TextJustify.Left, Template_Str.DiveLog_Template2_Revision)
        contents.DrawText(font_base, dataFontSize, 0, -0.4444448, TextJustify.Left, Template_Str.DiveLog_Template2_RevisionDate)

        ' Counts whether the system ID row was printed (0 or 1), so the tool name takes the next
        ' row. With an ID, the name falls on row 6 (-0.6667). Without one it moves up to row 5
        ' (-0.5556), where the ID would have been.
        Dim no_System As Byte = 0

        If Not String.IsNullOrWhiteSpace(dive.SystemID) Then
            contents.DrawText(font_base, dataFontSize, 0, -0.5555559999999999, TextJustify.Left, Template_Str.DiveLog_Template2_SystemID)
            no_System = 1
        End If
        If Not String.IsNullOrWhiteSpace(dive.SystemName) Then
            contents.DrawText(font_base, dataFontSize, 0, -(5 + no_System) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_ToolName)
        End If
        contents.RestoreGraphicsState()

        contents.SaveGraphicsState()
        contents.Translate(colRight_X, projectData_Z)
        contents.DrawText(font_base, dataFontSize, 0, -0.1111112, TextJustify.Right, dive.DiveNumberPrefix & Template_Str.DiveLog_Template2_Space & StringUtilities.DoubleTS(dive.DiveNumber, 0))
        contents.DrawText(font_base, dataFontSize, 0, -0.2222224, TextJustify.Right, StringUtilities.DateTimeTS(dive.Creation, False, AppGlobals.Settings.DateFormat, AppGlobals.Settings.TimeFormat, False))
        ' Prints RevNum + 1 and pageCount + 1 around the Of string. For example, RevNum 0 and
        ' pageCount 2 print 1 and 3.
        contents.DrawText(font_base, dataFontSize, 0, -0.3333336, TextJustify.Right, (dive.RevNum + 1).ToString & Template_Str.DiveLog_Template2_Of & (pageCount + 1).ToString)
        contents.DrawText(font_base, dataFontSize, 0, -0.4444448, TextJustify.Right, StringUtilities.DateTimeTS(dive.RevDate, False, AppGlobals.Settings.DateFormat, AppGlobals.Settings.TimeFormat, False))
        ' Values are shown under the same conditions as their labels above, so each value stays on
        ' the same row as its label.
        If Not String.IsNullOrWhiteSpace(dive.SystemID) Then
            contents.DrawText(font_base, dataFontSize, 0, -0.5555559999999999, TextJustify.Right, dive.SystemID)
        End If
        If Not String.IsNullOrWhiteSpace(dive.SystemName) Then
            contents.DrawText(font_base, dataFontSize, 0, -(5 + no_System) * 0.1111112, TextJustify.Right, dive.SystemName)
        End If
        contents.RestoreGraphicsState()

        'Print company address
        Dim city As String = company.City & Template_Str.DiveLog_Template2_Comma & company.State & Template_Str.DiveLog_Template2_Comma & company.Country & Template_Str.DiveLog_Template2_Comma & company.ZipCode
        ' The address lines are joined from their parts with fixed separators. Empty parts still
        ' leave their separators in the text.
        Dim phoneNum As String = company.PhoneNumber & Template_Str.DiveLog_Template2_CommaSpace & company.Email
        contents.SaveGraphicsState()
        contents.Translate(col1_X, projectData_Z)
        contents.DrawText(font_base, dataFontSize, 0, -1 * dataRowHeight, TextJustify.Left, company.Name)
        contents.DrawText(font_base, dataFontSize, 0, -2 * dataRowHeight, TextJustify.Left, company.Address)
        contents.DrawText(font_base, dataFontSize, 0, -3 * dataRowHeight, TextJustify.Left, city)
        contents.DrawText(font_base, dataFontSize, 0, -4 * dataRowHeight, TextJustify.Left, phoneNum)
        contents.RestoreGraphicsState()
        ' Moves down five address rows, one row more than the four printed, which leaves a gap
        ' before the title.
        projectData_Z -= 5 * dataRowHeight


        'Log type
        contents.SaveGraphicsState()
        contents.Translate(4.25, projectData_Z)
        ' An 18-point title centred on the page. Its baseline is 0.2500002 (18 points) below the
        ' current Z, and the Z then drops 0.30000024 to leave some spacing under it.
        contents.DrawText(font_bold, 18, 0, -0.2500002, TextJustify.Center, Template_Str.DiveLog_Template2_Title & dive.Diver.Name)
        contents.RestoreGraphicsState()
        projectData_Z -= 0.30000024

    End Sub

#End Region

#Region "Diver Body"
    'Define location section
    '**********************************************
    Private Sub DefineDoc_Diver(ByVal pdfDoc As PdfDocument, ByVal font_base As PdfFont, ByVal font_bold As PdfFont, ByRef DocSection_Z As Double)
        ' Draws the location grid in the left column. Two wide rows for name and address are
        ' followed by three rows split into two cells. Each row is 0.277778 (20 points) tall, and
        ' DocSection_Z ends five rows lower. For example, starting at 9.0 it ends at about 7.611.
        Dim contents As New PdfContents(pdfDoc.GetPage(0))

        Dim diver_location As Location

        'if project exists 
        If dive.Project.Location Is Nothing Then
            diver_location = New Location
        Else
            diver_location = dive.Project.Location
        End If

        'Location table definition
        Dim col1Size As Double = (colRight_X - 4.25) / 2
        Dim col1_X As Double = 0.4
        Dim col2_X As Double = 0.4 + col1Size

        Dim col1Rectangle_X As Double = col1_X - 0.05
        Dim col1TextBoxWidth As Double = col1Size
        Dim wideTextBoxWidth As Double = 2 * col1Size - 0.05
        Dim col2Rectangle_X As Double = col2_X - 0.05
        Dim col2TextBoxWidth As Double = col1Size - 0.05
        Dim rectangleHeight As Double = 0.277778


        'LOCATIONS CONTENTS
        'LOCATION sub-title
        DiveLogUtilities.AddSectionTitle(contents, font_bold, DocSection_Z, Template_Str.Location, 2.325, 14, DiveLogUtilities.DEFAULTTITLELINEHEIGHT, TextJustify.Center)
        contents.SaveGraphicsState()
        contents.Translate(col1_X, DocSection_Z)

        'RECTANGLES content
        'col1
        'text
        '1st box
        contents.DrawText(font_bold, 8, 0, -0.1111112, TextJustify.Left, Template_Str.Company_Name) 'left top corner of the Rectangle block 
        Dim diverName As New TextBox(wideTextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, diver_location.Name)
        contents.DrawText(0.1, -0.1111112, -0.3333336, 0, diverName, Nothing)

        '2nd box
        contents.DrawText(font_bold, 8, 0, -0.3888892, TextJustify.Left, Template_Str.Company_Address)
        diverName = New TextBox(wideTextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, diver_location.Address)
        contents.DrawText(0.1, -0.3888892, -0.6111116, 0, diverName, Nothing)

        '3th box
        contents.DrawText(font_bold, 8, 0, -0.6666672, TextJustify.Left, Template_Str.Company_City)
        diverName = New TextBox(col1TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, diver_location.City)
        contents.DrawText(0.1, -0.6666672, -0.8888896, 0, diverName, Nothing)

        '4th box
        contents.DrawText(font_bold, 8, 0, -0.9444452, TextJustify.Left, Template_Str.Company_Country)
        diverName = New TextBox(col1TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, diver_location.Country)
        contents.DrawText(0.1, -0.9444452, -1.1666676, 0, diverName, Nothing)

        '5th box
        contents.DrawText(font_bold, 8, 0, -1.2222232, TextJustify.Left, Template_Str.Location_Latitude)
        diverName = New TextBox(col1TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, diver_location.Latitude)
        contents.DrawText(0.1, -1.2222232, -1.4444455999999999, 0, diverName, Nothing)
        'END rectangles
        contents.RestoreGraphicsState()


        'rectangles
        DiveLogUtilities.DrawRectangle(contents, col1Rectangle_X, DocSection_Z - 0, wideTextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col1Rectangle_X, DocSection_Z - rectangleHeight, wideTextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col1Rectangle_X, DocSection_Z - 2 * rectangleHeight, col1TextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col1Rectangle_X, DocSection_Z - 3 * rectangleHeight, col1TextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col1Rectangle_X, DocSection_Z - 4 * rectangleHeight, col1TextBoxWidth, rectangleHeight)

        'col2
        '1st and 2nd boxes empty
        contents.SaveGraphicsState()
        contents.Translate(col2_X, DocSection_Z)
        '3th box
        contents.DrawText(font_bold, 8, 0, -0.6666672, TextJustify.Left, Template_Str.Company_State)
        diverName = New TextBox(col2TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, diver_location.State)
        contents.DrawText(0.1, -0.6666672, -0.8888896, 0, diverName, Nothing)

        '4th box
        contents.DrawText(font_bold, 8, 0, -0.9444452, TextJustify.Left, Template_Str.Company_ZipCode)
        diverName = New TextBox(col2TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, diver_location.ZipCode)
        contents.DrawText(0.1, -0.9444452, -1.1666676, 0, diverName, Nothing)

        '5th box
        contents.DrawText(font_bold, 8, 0, -1.2222232, TextJustify.Left, Template_Str.Location_Longitude)
        diverName = New TextBox(col2TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, diver_location.Longitude)
        contents.DrawText(0.1, -1.2222232, -1.4444455999999999, 0, diverName, Nothing)
        contents.RestoreGraphicsState()

        'rectangles
        DiveLogUtilities.DrawRectangle(contents, col2Rectangle_X, DocSection_Z - 2 * rectangleHeight, col2TextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col2Rectangle_X, DocSection_Z - 3 * rectangleHeight, col2TextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col2Rectangle_X, DocSection_Z - 4 * rectangleHeight, col2TextBoxWidth, rectangleHeight)

        DocSection_Z = DocSection_Z - 5 * rectangleHeight
    End Sub

    'Define client section
    '**********************************************
    Private Sub DefineDoc_Standby(ByVal pdfDoc As PdfDocument, ByVal font_base As PdfFont, ByVal font_bold As PdfFont, ByRef DocSection_Z As Double)
        ' Draws the client grid in the right column. It has six rows of 0.277778: name and
        ' company, phone and last name, full-width email and address rows, then city and country
        ' alongside state and zip. DocSection_Z ends 6 × 0.277778 ≈ 1.667 lower.
        Dim contents As New PdfContents(pdfDoc.GetPage(0))

        Dim dive_Client As Contact

        'if project exists
        If dive.Project.Client Is Nothing Then
            dive_Client = New Contact
        Else
            dive_Client = dive.Project.Client
        End If

        'Client table definition
        Dim col1Size As Double = (colRight_X - 4.25) / 2
        Dim colLeft_X As Double = col2_X
        Dim colSecond_X As Double = 4.25 + col1Size + 0.05

        Dim col1Rectangle_X As Double = 4.25
        Dim col1TextBoxWidth As Double = col1Size
        Dim wideTextBoxWidth As Double = col1Size * 2
        Dim col2Rectangle_X As Double = 4.25 + col1Size
        Dim col2TextBoxWidth As Double = col1Size
        Dim rectangleHeight As Double = 0.277778

        'CLIENT CONTENTS
        'Contact sub-title
        DiveLogUtilities.AddSectionTitle(contents, font_bold, DocSection_Z, Template_Str.DiveLog_Template2_Client, 6.175, 14, DiveLogUtilities.DEFAULTTITLELINEHEIGHT, TextJustify.Center)
        contents.SaveGraphicsState()
        contents.Translate(colLeft_X, DocSection_Z)

        'RECTANGLES content
        'col1
        'text first line
        '1st box
        contents.DrawText(font_bold, 8, 0, -0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_First_name) 'left top corner of the Rectangle block 
        Dim diverName As New TextBox(col1TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, dive_Client.FirstName)
        contents.DrawText(0.1, -0.1111112, -0.3333336, 0, diverName, Nothing)

        '2nd box
        contents.DrawText(font_bold, 8, 0, -0.3888892, TextJustify.Left, Template_Str.DiveLog_Template2_Company)
        diverName = New TextBox(col1TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, dive_Client.CompanyName)
        contents.DrawText(0.1, -0.3888892, -0.6111116, 0, diverName, Nothing)

        'text second line
        '1st box
        contents.DrawText(font_bold, 8, 0, -0.6666672, TextJustify.Left, Template_Str.Contact_EMail)
        ' Email and address use the wide width, 3.85, so their text can run across both cells of
        ' rows 3 and 4.
        diverName = New TextBox(wideTextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, dive_Client.Email)
        contents.DrawText(0.1, -0.6666672, -0.8888896, 0, diverName, Nothing)

        '2nd box
        contents.DrawText(font_bold, 8, 0, -0.9444452, TextJustify.Left, Template_Str.Company_Address)
        diverName = New TextBox(wideTextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, dive_Client.Address)
        contents.DrawText(0.1, -0.9444452, -1.1666676, 0, diverName, Nothing)

        '3th box
        contents.DrawText(font_bold, 8, 0, -1.2222232, TextJustify.Left, Template_Str.Company_City)
        diverName = New TextBox(col1TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, dive_Client.City)
        contents.DrawText(0.1, -1.2222232, -1.4444455999999999, 0, diverName, Nothing)

        '4th box
        contents.DrawText(font_bold, 8, 0, -1.5000011999999998, TextJustify.Left, Template_Str.Company_Country)
        diverName = New TextBox(col1TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, dive_Client.Country)
        contents.DrawText(0.1, -1.5000011999999998, -1.7222236, 0, diverName, Nothing)
        'END rectangles
        contents.RestoreGraphicsState()

        'rectangles
        'col1
        DiveLogUtilities.DrawRectangle(contents, col1Rectangle_X, DocSection_Z - 0, col1TextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col1Rectangle_X, DocSection_Z - rectangleHeight, col1TextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col1Rectangle_X, DocSection_Z - 2 * rectangleHeight, wideTextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col1Rectangle_X, DocSection_Z - 3 * rectangleHeight, wideTextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col1Rectangle_X, DocSection_Z - 4 * rectangleHeight, col1TextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col1Rectangle_X, DocSection_Z - 5 * rectangleHeight, col1TextBoxWidth, rectangleHeight)

        'col2
        '1st box
        contents.SaveGraphicsState()
        contents.Translate(colSecond_X, DocSection_Z)
        contents.DrawText(font_bold, 8, 0, -0.1111112, TextJustify.Left, Template_Str.Contact_LastName)
        diverName = New TextBox(col1TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, dive_Client.LastName)
        contents.DrawText(0.1, -0.1111112, -0.3333336, 0, diverName, Nothing)

        '2nd box
        contents.DrawText(font_bold, 8, 0, -0.3888892, TextJustify.Left, Template_Str.DiveLog_Template2_Phone)
        diverName = New TextBox(col2TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, dive_Client.PhoneNumber)
        contents.DrawText(0.1, -0.3888892, -0.6111116, 0, diverName, Nothing)

        '3th box
        contents.DrawText(font_bold, 8, 0, -1.2222232, TextJustify.Left, Template_Str.Company_State)
        diverName = New TextBox(col2TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, dive_Client.State)
        contents.DrawText(0.1, -1.2222232, -1.4444455999999999, 0, diverName, Nothing)

        '4th box
        contents.DrawText(font_bold, 8, 0, -1.5000011999999998, TextJustify.Left, Template_Str.Company_ZipCode)
        diverName = New TextBox(col2TextBoxWidth - 0.25, 0, 0.5)
        diverName.AddText(font_base, 8, dive_Client.ZipCode)
        contents.DrawText(0.1, -1.5000011999999998, -1.7222236, 0, diverName, Nothing)
        contents.RestoreGraphicsState()

        'Col2 rectangles
        DiveLogUtilities.DrawRectangle(contents, col2Rectangle_X, DocSection_Z - 0, col2TextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col2Rectangle_X, DocSection_Z - rectangleHeight, col2TextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col2Rectangle_X, DocSection_Z - 4 * rectangleHeight, col2TextBoxWidth, rectangleHeight)
        DiveLogUtilities.DrawRectangle(contents, col2Rectangle_X, DocSection_Z - 5 * rectangleHeight, col2TextBoxWidth, rectangleHeight)

        DocSection_Z = DocSection_Z - 6 * rectangleHeight
    End Sub


    'Define diving types section 
    '**********************************************
    Private Sub DefineDoc_Comments(ByVal pdfDoc As PdfDocument, ByVal font_base As PdfFont, ByVal font_bold As PdfFont, ByRef DocSection_Z As Double)
        ' Draws three checkbox lists. Activity types go in the left half of the left column.
        ' Diving environment types and, under them, decompression types go in the right half,
        ' which starts at 0.4 + 1.925 - 0.05 = 2.275. Each list prints one box per entry and marks
        ' the entry equal to the project's current value. DocSection_Z is returned as the lower of
        ' the two halves, so the next section clears both.
        Dim contents As PdfContents = New PdfContents(pdfDoc.GetPage(0))

        Dim strInstrument As String = Template_Str.TemplateStrNone
        Dim topLine As Integer = 0

        'Project Type Col
        Dim width As Double = 1.925
        Dim col1_X As Double = 0.4
        Dim col2_X As Double = col1_X + width - 0.05

        Dim leftColZ As Double = DocSection_Z
        Dim RightColZ As Double = DocSection_Z

        DiveLogUtilities.AddSectionTitle(contents, font_bold, leftColZ, Template_Str.DiveLog_Template2_Activity_Types, col1_X, 10, DiveLogUtilities.DEFAULTTITLELINEHEIGHT, TextJustify.Left)
        contents.SaveGraphicsState()
        contents.Translate(col1_X, leftColZ)

        'set selected project type col 1
        For i As Integer = 0 To dive.Project.DivingActivities.Count - 1
            strInstrument = dive.Project.DivingActivities.Item(i)
            contents.DrawRectangle(0, -1.5 * (i + 1) * 0.1111112, 0.1111112, 0.1111112, PaintOp.CloseStroke)
            If dive.Project.DivingActivity = dive.Project.DivingActivities.Item(i) Then
                contents.DrawText(font_bold, 10, 0, -1.5 * (i + 1) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Fields_DIVE_PROJECTS_TITLEDIVINGTYPE_Value1)
            End If

            contents.DrawText(font_base, 8, 0.15, -1.5 * (i + 1) * 0.1111112, TextJustify.Left, strInstrument)
            topLine = i
        Next
        contents.RestoreGraphicsState()
        ' topLine holds the last index drawn. For a list of n entries the column drops n ×
        ' 0.1666668; four entries, for example, move it down by 0.6667.
        leftColZ = leftColZ - 1.5 * (1 + topLine) * 0.1111112


        DiveLogUtilities.AddSectionTitle(contents, font_bold, RightColZ, Template_Str.DiveLog_Template2_Diving_Environment_Types, col2_X, 10, DiveLogUtilities.DEFAULTTITLELINEHEIGHT, TextJustify.Left)
        contents.SaveGraphicsState()
        contents.Translate(col2_X, RightColZ)

        'set selected project type col 2
        For i As Integer = 0 To dive.Project.DivingTypes.Count - 1
            strInstrument = dive.Project.DivingTypes.Item(i)
            contents.DrawRectangle(0, -1.5 * (i + 1) * 0.1111112, 0.1111112, 0.1111112, PaintOp.CloseStroke)
            If dive.Project.DivingType = dive.Project.DivingTypes.Item(i) Then
                contents.DrawText(font_bold, 10, 0, -1.5 * (i + 1) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Fields_DIVE_PROJECTS_TITLEDIVINGTYPE_Value1)
            End If
            contents.DrawText(font_base, 8, 0.15, -1.5 * (i + 1) * 0.1111112, TextJustify.Left, strInstrument)
            topLine = i
        Next
        contents.RestoreGraphicsState()
        ' The right half continues from where the environment list ended, so the decompression
        ' list's title is placed under it rather than at the section top.
        RightColZ = RightColZ - 1.5 * (1 + topLine) * 0.1111112

        DiveLogUtilities.AddSectionTitle(contents, font_bold, RightColZ, Template_Str.DiveLog_Template2_Decompression_Types, col2_X, 10, DiveLogUtilities.DEFAULTTITLELINEHEIGHT, TextJustify.Left)
        contents.SaveGraphicsState()
        contents.Translate(col2_X, RightColZ)

        'set selected decompression type col 2
        For i As Integer = 0 To dive.Project.DecompressionTypes.Count - 1
            strInstrument = dive.Project.DecompressionTypes.Item(i)
            contents.DrawRectangle(0, -1.5 * (i + 1) * 0.1111112, 0.1111112, 0.1111112, PaintOp.CloseStroke)
            If dive.Project.DecompressionType = dive.Project.DecompressionTypes.Item(i) Then
                contents.DrawText(font_bold, 10, 0, -1.5 * (i + 1) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Fields_DIVE_PROJECTS_TITLEDIVINGTYPE_Value1)
            End If
            contents.DrawText(font_base, 8, 0.15, -1.5 * (i + 1) * 0.1111112, TextJustify.Left, strInstrument)
            topLine = i
        Next
        contents.RestoreGraphicsState()
        RightColZ = RightColZ - 1.5 * (1 + topLine) * 0.1111112


        ' Z decreases downward, so the smaller value belongs to the longer column. Returning it
        ' keeps the next section below both columns.
        If leftColZ < RightColZ Then
            DocSection_Z = leftColZ
        Else
            DocSection_Z = RightColZ
        End If
    End Sub

    'Define team section
    '**********************************************
    Private Sub DefineDoc_Team(ByVal pdfDoc As PdfDocument, ByVal font_base As PdfFont, ByVal font_bold As PdfFont, ByRef DocSection_Z As Double)
        ' Draws the team in two sub-columns 1.875 apart. The left one, Z1, holds the supervisor,
        ' tenders and other roles. The right one, Z2, holds divers in the water and standby
        ' divers. The section returns the lower of the two Z values.
        Dim contents As PdfContents = New PdfContents(pdfDoc.GetPage(0))
        DiveLogUtilities.AddSectionTitle(contents, font_bold, DocSection_Z, Template_Str.DiveLog_Template2_TeamSection, 0.4, 10, DiveLogUtilities.DEFAULTTITLELINEHEIGHT, TextJustify.Left)
        'Team table definition
        Dim width As Double = 1.875
        Dim col1_X As Double = 0.4
        Dim col2_X As Double = 0.4 + width


        'Diver definition
        Dim Z1 As Double = DocSection_Z
        Dim Z2 As Double = DocSection_Z
        ' With no supervisor, the box prints TemplateStrNone. strValue is reused by every later
        ' list, and each loop overwrites it before use.
        Dim strValue As String = Template_Str.TemplateStrNone
        Dim topLine As Integer = 0

        'SUPERVISOR CONTENTS
        'SUPERVISOR Col
        If Not dive.Team.Supervisor Is Nothing Then
            strValue = dive.Team.Supervisor.Name
        End If
        contents.SaveGraphicsState()
        contents.Translate(col1_X, DocSection_Z)
        contents.DrawText(font_bold, 8, 0, -0.1111112, TextJustify.Left, Template_Str.Team_Supervisor)
        '1)Fill the TextBox
        Dim rolename As New TextBox(width - 0.25, 0, 0.5)
        rolename.AddText(font_base, 8, strValue)
        contents.DrawText(0.1, -0.1111112, -0.3333336, 0, rolename, Nothing)
        contents.RestoreGraphicsState()
        ' The supervisor block always takes one 20-point row (0.277778), whatever the name's
        ' length.
        Z1 -= 0.277778

        'TENDERS CONTENTS
        'Tenders sub-title
        topLine = 0
        contents.SaveGraphicsState()
        contents.Translate(col1_X, Z1)
        contents.DrawText(font_bold, 8, 0, -0.1111112, TextJustify.Left, Template_Str.Team_Tender)
        '1)Fill the TextBox
        For i As Integer = 0 To dive.Team.Tenders.Count - 1
            strValue = dive.Team.Tenders.Item(i).Name
            rolename = New TextBox(width - 0.25, 0, 0.5)
            rolename.AddText(font_base, 8, strValue)
            contents.DrawText(0.1, -(i + 1) * 0.1111112, -(i + 3) * 0.1111112, 0, rolename, Nothing)
            topLine = i
        Next
        contents.RestoreGraphicsState()
        ' Each list block takes 2.5 steps plus one step per entry after the first. Three tenders,
        ' for example, give (2.5 + 2) × 0.1111 = 0.5. An empty list still reserves 2.5 steps for
        ' its heading.
        Z1 -= (2.5 + topLine) * 0.1111112


        'OTHER TEAM  MEMBERS CONTENTS
        'Others sub-title
        topLine = 0
        contents.SaveGraphicsState()
        contents.Translate(col1_X, Z1)
        contents.DrawText(font_bold, 8, 0, -0.1111112, TextJustify.Left, Template_Str.Team_OtherRole)

        '1)Fill the TextBox
        For i As Integer = 0 To dive.Team.Others.Count - 1
            ' Other team members print as their role, the colon separator and then their name.
            strValue = dive.Team.Others.Item(i).OtherRole & Template_Str.DiveLog_Template2_ColonSpace & dive.Team.Others.Item(i).Name
            rolename = New TextBox(width - 0.25, 0, 0.5)
            rolename.AddText(font_base, 8, strValue)
            contents.DrawText(0.1, -(i + 1) * 0.1111112, -(i + 3) * 0.1111112, 0, rolename, Nothing)
            topLine = i
        Next
        contents.RestoreGraphicsState()
        Z1 -= (2.5 + topLine) * 0.1111112


        'Calculate the right number of lines
        Dim deplacingdiver As New List(Of Diver)
        Dim standbydiver As New List(Of Diver)

        ' Diver1 to Diver4 and then OtherDivers are sorted by their Standby flag into two lists,
        ' keeping that order. Empty diver slots are skipped.
        If dive.Team.Diver1 IsNot Nothing Then
            If dive.Team.Diver1.Standby Then
                standbydiver.Add(dive.Team.Diver1)
            Else
                deplacingdiver.Add(dive.Team.Diver1)
            End If
        End If
        If dive.Team.Diver2 IsNot Nothing Then
            If dive.Team.Diver2.Standby Then
                standbydiver.Add(dive.Team.Diver2)
            Else
                deplacingdiver.Add(dive.Team.Diver2)
            End If
        End If
        If dive.Team.Diver3 IsNot Nothing Then
            If dive.Team.Diver3.Standby Then
                standbydiver.Add(dive.Team.Diver3)
            Else
                deplacingdiver.Add(dive.Team.Diver3)
            End If
        End If
        If dive.Team.Diver4 IsNot Nothing Then
            If dive.Team.Diver4.Standby Then
                standbydiver.Add(dive.Team.Diver4)
            Else
                deplacingdiver.Add(dive.Team.Diver4)
            End If
        End If
        For Each aDiver As Diver In dive.Team.OtherDivers
            If aDiver.Standby Then
                standbydiver.Add(aDiver)
            Else
                deplacingdiver.Add(aDiver)
            End If
        Next

        'DIVING TEAM MEMBERS CONTENTS
        'Diving divers sub-title
        topLine = 0
        ' The right sub-column starts from the section's original Z (Z2) rather than from Z1, so
        ' it sits beside the supervisor block and not below it.
        contents.SaveGraphicsState()
        contents.Translate(col2_X, Z2)

        'col2
        contents.DrawText(font_bold, 8, 0, -0.1111112, TextJustify.Left, Template_Str.Team_Divers)
        'Fill the TextBox
        For i As Integer = 0 To deplacingdiver.Count - 1
            strValue = deplacingdiver.Item(i).Name
            rolename = New TextBox(width - 0.25, 0, 0.5)
            rolename.AddText(font_base, 8, strValue)
            contents.DrawText(0.1, -(i + 1) * 0.1111112, -(i + 3) * 0.1111112, 0, rolename, Nothing)
            topLine = i
        Next
        contents.RestoreGraphicsState()
        Z2 -= (2.5 + topLine) * 0.1111112


        'STANDBY DIVERS CONTENTS
        'Standby divers sub-title
        topLine = 0
        contents.SaveGraphicsState()
        contents.Translate(col2_X, Z2)
        contents.DrawText(font_bold, 8, 0, -0.1111112, TextJustify.Left, Template_Str.Team_Standby)
        'Fill the TextBox
        For i As Integer = 0 To standbydiver.Count - 1
            strValue = standbydiver.Item(i).Name
            rolename = New TextBox(width - 0.25, 0, 0.5)
            rolename.AddText(font_base, 8, strValue)
            contents.DrawText(0.1, -(i + 1) * 0.1111112, -(i + 3) * 0.1111112, 0, rolename, Nothing)
            topLine = i
        Next
        contents.RestoreGraphicsState()
        Z2 -= (2.5 + topLine) * 0.1111112


        ' The lower sub-column wins, for the same reason as in DefineDoc_Comments.
        If Z1 < Z2 Then
            DocSection_Z = Z1
        Else
            DocSection_Z = Z2
        End If

    End Sub

    'Define project descriptions, comments and checklists section
    '**********************************************
    Private Sub DefineDoc_Descriptions(ByVal pdfDoc As PdfDocument, ByVal font_base As PdfFont, ByVal font_bold As PdfFont, ByRef DocSection_Z As Double)
        ' Writes the free-text parts of the left column in a fixed order. This is the only
        ' left-column section that can overflow onto later pages. Each block is sized before
        ' drawing, and if its bottom would fall below Z 1, the position moves to the top of the
        ' next page. topLine counts the breaks taken, which makes it the index of the page
        ' currently drawn on.
        Dim contents As PdfContents = New PdfContents(pdfDoc.GetPage(0))
        Dim topLine As Integer = 0
        Dim project As DiveProject = dive.Project
        Dim descriptionBox As TextBox
        Dim descriptionBottom_Z As Double

        'Project description
        If Not String.IsNullOrWhiteSpace(project.ProjectDescription) Then
            ' Every text block is a TextBox 3.75 wide with a trailing new line. Its BoxHeight
            ' gives the space the text needs, and descriptionBottom_Z is the bottom allowed for
            ' it, counting one 12-point heading row.
            descriptionBox = New TextBox(3.75, 0, 0.5)
            descriptionBox.AddText(font_base, 8, project.ProjectDescription & Template_Str.DiveLog_Template2_NewLine)
            descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            ' On overflow, NewPageConditionDiveLog(pdfDoc, topLine) returns contents for page
            ' topLine + 1. Every later block in this method draws on that page. The bottom is then
            ' recomputed from rowTop_Z.
            If descriptionBottom_Z < 1 Then
                DocSection_Z = rowTop_Z
                contents = NewPageConditionDiveLog(pdfDoc, topLine)
                topLine += 1
                descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            End If
            contents.SaveGraphicsState()
            contents.Translate(col1_X, DocSection_Z)
            contents.DrawText(font_bold, 10, 0, -0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Project_Description)
            contents.RestoreGraphicsState()
            DocSection_Z = DocSection_Z - 0.1666668
            contents.SaveGraphicsState()
            ' The translation is horizontal only, so DocSection_Z and descriptionBottom_Z are
            ' passed to the text call as absolute page positions.
            contents.Translate(col1_X, 0)
            contents.DrawText(0, DocSection_Z, descriptionBottom_Z, 0, 0, 0, TextBoxJustify.FitToWidth, descriptionBox, Nothing)
            contents.RestoreGraphicsState()
            DocSection_Z = DocSection_Z - 0.1666668
        End If

        'Experience type
        contents.SaveGraphicsState()
        contents.Translate(col1_X, DocSection_Z)
        contents.DrawText(font_bold, 10, 0, -0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Experience_Type)
        ' The experience type always prints on one line, with its value at x 1.25 beside the
        ' heading. There is no size check for it.
        contents.DrawText(font_base, 8, 1.25, -0.1111112, TextJustify.Left, dive.Project.ExperienceType)
        contents.RestoreGraphicsState()
        DocSection_Z = DocSection_Z - 0.1666668

        'Tasks description
        If Not String.IsNullOrWhiteSpace(project.TasksDescription) Then
            descriptionBox = New TextBox(3.75, 0, 0.5)
            descriptionBox.AddText(font_base, 8, project.TasksDescription & Template_Str.DiveLog_Template2_NewLine)
            descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            If descriptionBottom_Z < 1 Then
                DocSection_Z = rowTop_Z
                contents = NewPageConditionDiveLog(pdfDoc, topLine)
                topLine += 1
                descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            End If
            contents.SaveGraphicsState()
            contents.Translate(col1_X, DocSection_Z)
            contents.DrawText(font_bold, 10, 0, -0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Tasks_Description)
            contents.RestoreGraphicsState()
            DocSection_Z = DocSection_Z - 0.1666668
            contents.SaveGraphicsState()
            contents.Translate(col1_X, 0)
            contents.DrawText(0, DocSection_Z, descriptionBottom_Z, 0, 0, 0, TextBoxJustify.FitToWidth, descriptionBox, Nothing)
            contents.RestoreGraphicsState()
            DocSection_Z = DocSection_Z - 0.1666668
        End If

        'Comments title
        contents.SaveGraphicsState()
        contents.Translate(col1_X, DocSection_Z)
        contents.DrawText(font_bold, 10, 0, -0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Comments)
        contents.RestoreGraphicsState()
        DocSection_Z = DocSection_Z - 0.1666668

        'Project comments
        Dim commentsText As String = Template_Str.TemplateStrNone
        ' The comments are taken line by line. Blank lines are skipped. If all of them are blank,
        ' the box is left out and only the heading prints.
        For Each comment As String In If(project.Comments, String.Empty).Split(ControlChars.Lf)
            If Not String.IsNullOrWhiteSpace(comment) Then
                commentsText += comment
                commentsText += Template_Str.DiveLog_Template2_NewLine
            End If
        Next
        If Not String.IsNullOrWhiteSpace(commentsText) Then
            descriptionBox = New TextBox(3.75, 0, 0.5)
            descriptionBox.AddText(font_base, 8, commentsText & Template_Str.DiveLog_Template2_NewLine)
            descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            If descriptionBottom_Z < 1 Then
                DocSection_Z = rowTop_Z
                contents = NewPageConditionDiveLog(pdfDoc, topLine)
                topLine += 1
                descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            End If
            contents.SaveGraphicsState()
            contents.Translate(col1_X, 0)
            contents.DrawText(0, DocSection_Z, descriptionBottom_Z, 0, 0, 0, TextBoxJustify.FitToWidth, descriptionBox, Nothing)
            contents.RestoreGraphicsState()
            DocSection_Z = DocSection_Z - 0.1666668
        End If

        'Checklists
        Dim checklistText As String = Template_Str.TemplateStrNone
        ' The checklist block appears only when the project's Checklists flag is set. It is then
        ' always drawn, even when none of the five slots qualifies and only its heading line is in
        ' the box.
        If dive.Project.Checklists Then
            checklistText += Template_Str.DiveLog_Template2_Checklists
            checklistText += Template_Str.DiveLog_Template2_NewLine

            ' A slot prints when it has a name or a checker ID. The checker is shown by the stored
            ' name when there is one. Otherwise it is looked up by ID in the database's employee
            ' list, where the first match's RefName is used; with no match, nothing follows the
            ' CheckedBy text.
            If Not String.IsNullOrWhiteSpace(dive.Project.Checklist_Name1) Or Not String.IsNullOrWhiteSpace(dive.Project.Checklist_CheckedBy1) Then
                checklistText = checklistText & dive.Project.Checklist_Name1 & Template_Str.DiveLog_Template2_CheckedBy
                If Not String.IsNullOrWhiteSpace(dive.Project.Checklist_CheckedByName1) Then
                    checklistText += dive.Project.Checklist_CheckedByName1
                Else
                    For Each employee As AxEmployee_ViewModel In AppGlobals.Database.Employees
                        If employee.ID = dive.Project.Checklist_CheckedBy1 Then
                            checklistText += employee.RefName
                            Exit For
                        End If
                    Next
                End If
                checklistText += Template_Str.DiveLog_Template2_NewLine
            End If

            ' Slots 2 to 4 follow the same rule as slot 1, each using its own numbered properties.
            If Not String.IsNullOrWhiteSpace(dive.Project.Checklist_Name2) Or Not String.IsNullOrWhiteSpace(dive.Project.Checklist_CheckedBy2) Then
                checklistText = checklistText & dive.Project.Checklist_Name2 & Template_Str.DiveLog_Template2_CheckedBy
                If Not String.IsNullOrWhiteSpace(dive.Project.Checklist_CheckedByName2) Then
                    checklistText += dive.Project.Checklist_CheckedByName2
                Else
                    For Each employee As AxEmployee_ViewModel In AppGlobals.Database.Employees
                        If employee.ID = dive.Project.Checklist_CheckedBy2 Then
                            checklistText += employee.RefName
                            Exit For
                        End If
                    Next
                End If
                checklistText += Template_Str.DiveLog_Template2_NewLine
            End If

            If Not String.IsNullOrWhiteSpace(dive.Project.Checklist_Name3) Or Not String.IsNullOrWhiteSpace(dive.Project.Checklist_CheckedBy3) Then
                checklistText = checklistText & dive.Project.Checklist_Name3 & Template_Str.DiveLog_Template2_CheckedBy
                If Not String.IsNullOrWhiteSpace(dive.Project.Checklist_CheckedByName3) Then
                    checklistText += dive.Project.Checklist_CheckedByName3
                Else
                    For Each employee As AxEmployee_ViewModel In AppGlobals.Database.Employees
                        If employee.ID = dive.Project.Checklist_CheckedBy3 Then
                            checklistText += employee.RefName
                            Exit For
                        End If
                    Next
                End If
                checklistText += Template_Str.DiveLog_Template2_NewLine
            End If

            If Not String.IsNullOrWhiteSpace(dive.Project.Checklist_Name4) Or Not String.IsNullOrWhiteSpace(dive.Project.Checklist_CheckedBy4) Then
                checklistText = checklistText & dive.Project.Checklist_Name4 & Template_Str.DiveLog_Template2_CheckedBy
                If Not String.IsNullOrWhiteSpace(dive.Project.Checklist_CheckedByName4) Then
                    checklistText += dive.Project.Checklist_CheckedByName4
                Else
                    For Each employee As AxEmployee_ViewModel In AppGlobals.Database.Employees
                        If employee.ID = dive.Project.Checklist_CheckedBy4 Then
                            checklistText += employee.RefName
                            Exit For
                        End If
                    Next
                End If
                checklistText += Template_Str.DiveLog_Template2_NewLine
            End If

            ' Slot 5 also follows that rule, but here the stored-name branch adds a new line of
            ' its own before the shared one.
            If Not String.IsNullOrWhiteSpace(dive.Project.Checklist_Name5) Or Not String.IsNullOrWhiteSpace(dive.Project.Checklist_CheckedBy5) Then
                checklistText = checklistText & dive.Project.Checklist_Name5 & Template_Str.DiveLog_Template2_CheckedBy
                If Not String.IsNullOrWhiteSpace(dive.Project.Checklist_CheckedByName5) Then
                    checklistText += dive.Project.Checklist_CheckedByName5
                    checklistText += Template_Str.DiveLog_Template2_NewLine
                Else
                    For Each employee As AxEmployee_ViewModel In AppGlobals.Database.Employees
                        If employee.ID = dive.Project.Checklist_CheckedBy5 Then
                            checklistText += employee.RefName
                            Exit For
                        End If
                    Next
                End If
                checklistText += Template_Str.DiveLog_Template2_NewLine
            End If

            descriptionBox = New TextBox(3.75, 0, 0.5)
            descriptionBox.AddText(font_base, 8, checklistText & Template_Str.DiveLog_Template2_NewLine)
            descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            If descriptionBottom_Z < 1 Then
                DocSection_Z = rowTop_Z
                contents = NewPageConditionDiveLog(pdfDoc, topLine)
                topLine += 1
                descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            End If
            contents.SaveGraphicsState()
            contents.Translate(col1_X, 0)
            contents.DrawText(0, DocSection_Z, descriptionBottom_Z, 0, 0, 0, TextBoxJustify.FitToWidth, descriptionBox, Nothing)
            contents.RestoreGraphicsState()
            DocSection_Z = DocSection_Z - 0.1666668
        End If

        'Dive comments
        Dim diveCommentsText As String = Template_Str.TemplateStrNone
        ' Each dive comment becomes one line, starting with its time stamp formatted through
        ' TimeTS with the user's time format, followed by a space and its text. An empty
        ' DiveComments collection leaves the block out.
        If dive.DiveComments.Count > 0 Then
            diveCommentsText += Template_Str.DiveLog_Template2_Dive_Comments
            diveCommentsText += Template_Str.DiveLog_Template2_NewLine
            For Each diveComment As TimeStampedString In dive.DiveComments
                diveCommentsText = diveCommentsText & StringUtilities.TimeTS(diveComment.TimeStamp, True, AppGlobals.Settings.TimeFormat) & Template_Str.DiveLog_Template2_Space
                diveCommentsText += diveComment.Value
                diveCommentsText += Template_Str.DiveLog_Template2_NewLine
            Next
            descriptionBox = New TextBox(3.75, 0, 0.5)
            descriptionBox.AddText(font_base, 8, diveCommentsText & Template_Str.DiveLog_Template2_NewLine)
            descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            If descriptionBottom_Z < 1 Then
                DocSection_Z = rowTop_Z
                contents = NewPageConditionDiveLog(pdfDoc, topLine)
                topLine += 1
                descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            End If
            contents.SaveGraphicsState()
            contents.Translate(col1_X, 0)
            contents.DrawText(0, DocSection_Z, descriptionBottom_Z, 0, 0, 0, TextBoxJustify.FitToWidth, descriptionBox, Nothing)
            contents.RestoreGraphicsState()
            DocSection_Z = DocSection_Z - 0.1666668
        End If

        'Bailout values
        Dim bailoutText As String = Template_Str.TemplateStrNone
        ' Each bailout entry prints its time stamp, then Value and Value2 separated by spaces, one
        ' entry per line.
        If dive.BailoutValues.Count > 0 Then
            bailoutText += Template_Str.DiveLog_Template2_Bailout_Values
            bailoutText += Template_Str.DiveLog_Template2_NewLine
            For Each bailout As TimeStampedString In dive.BailoutValues
                bailoutText = bailoutText & StringUtilities.TimeTS(bailout.TimeStamp, True, AppGlobals.Settings.TimeFormat) & Template_Str.DiveLog_Template2_Space
                bailoutText = bailoutText & bailout.Value & Template_Str.DiveLog_Template2_Space & bailout.Value2
                bailoutText += Template_Str.DiveLog_Template2_NewLine
            Next
            descriptionBox = New TextBox(3.75, 0, 0.5)
            descriptionBox.AddText(font_base, 8, bailoutText & Template_Str.DiveLog_Template2_NewLine)
            descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            If descriptionBottom_Z < 1 Then
                DocSection_Z = rowTop_Z
                contents = NewPageConditionDiveLog(pdfDoc, topLine)
                topLine += 1
                descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            End If
            contents.SaveGraphicsState()
            contents.Translate(col1_X, 0)
            contents.DrawText(0, DocSection_Z, descriptionBottom_Z, 0, 0, 0, TextBoxJustify.FitToWidth, descriptionBox, Nothing)
            contents.RestoreGraphicsState()
            DocSection_Z = DocSection_Z - 0.1666668
        End If

        'Emergency response exercices
        If Not String.IsNullOrWhiteSpace(project.EmergencyResponseExercicesDescription) Then
            descriptionBox = New TextBox(3.75, 0, 0.5)
            descriptionBox.AddText(font_base, 8, project.EmergencyResponseExercicesDescription & Template_Str.DiveLog_Template2_NewLine)
            descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            If descriptionBottom_Z < 1 Then
                DocSection_Z = rowTop_Z
                contents = NewPageConditionDiveLog(pdfDoc, topLine)
                topLine += 1
                descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            End If
            contents.SaveGraphicsState()
            contents.Translate(col1_X, DocSection_Z)
            contents.DrawText(font_bold, 10, 0, -0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Emergency_Response_Exercices)
            contents.RestoreGraphicsState()
            DocSection_Z = DocSection_Z - 0.1666668
            contents.SaveGraphicsState()
            contents.Translate(col1_X, 0)
            contents.DrawText(0, DocSection_Z, descriptionBottom_Z, 0, 0, 0, TextBoxJustify.FitToWidth, descriptionBox, Nothing)
            contents.RestoreGraphicsState()
            DocSection_Z = DocSection_Z - 0.1666668
        End If

        'Non conformities
        If Not String.IsNullOrWhiteSpace(project.NonConformitiesDescription) Then
            descriptionBox = New TextBox(3.75, 0, 0.5)
            descriptionBox.AddText(font_base, 8, project.NonConformitiesDescription & Template_Str.DiveLog_Template2_NewLine)
            descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            If descriptionBottom_Z < 1 Then
                DocSection_Z = rowTop_Z
                contents = NewPageConditionDiveLog(pdfDoc, topLine)
                topLine += 1
                descriptionBottom_Z = DocSection_Z - 0.1666668 - descriptionBox.BoxHeight
            End If
            contents.SaveGraphicsState()
            contents.Translate(col1_X, DocSection_Z)
            contents.DrawText(font_bold, 10, 0, -0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Non_Conformities)
            contents.RestoreGraphicsState()
            DocSection_Z = DocSection_Z - 0.1666668
            contents.SaveGraphicsState()
            contents.Translate(col1_X, 0)
            contents.DrawText(0, DocSection_Z, descriptionBottom_Z, 0, 0, 0, TextBoxJustify.FitToWidth, descriptionBox, Nothing)
            ' No Z decrement follows the final block. Define_Document reads no left-column Z after
            ' this call.
            contents.RestoreGraphicsState()
        End If
    End Sub

#End Region

#Region "Dive Values Context"

    ''' <summary>
    ''' Fills the right column with the outline summary, as two sub-columns of rows counted in
    ''' 8-point steps of 0.1111112. The left sub-column at 4.3 holds table, oxygen level, risk
    ''' factors and schedule. The right one at 6.225 holds times, depths and pressures. Values from
    ''' the dive's outline print in bold at x 0.25, matching Planning values in 7-point italic at
    ''' 0.75, and units in regular at 1.25. The legend drawn first labels these three styles.
    ''' </summary>
    Private Sub DefineDoc_DiveOutlineValues(ByVal pdfDoc As PdfDocument, ByVal font_base As PdfFont, ByVal font_bold As PdfFont, ByRef DocSection_Z As Double)
        Dim contents As PdfContents = New PdfContents(pdfDoc.GetPage(0))

        'Outline table definition
        Dim width As Double = (colRight_X - 4.25) / 2
        Dim colText_X As Double = col2_X
        Dim colValue_X As Double = 4.25 + width + 0.05

        Dim strValue As String

        'HEADER
        Dim font As PdfFont = PdfFont.CreatePdfFont(pdfDoc, Template_Str.SansSerifFontName, FontStyle.Italic, True)
        ' Planning values print only when the outline has a Planning object. Every later Planning
        ' access below is guarded by this flag.
        Dim appendIDecoModelling As Boolean = False
        If dive.Outline.Planning IsNot Nothing Then
            appendIDecoModelling = True
        End If

        contents.SaveGraphicsState()
        contents.Translate(colRight_X, DocSection_Z)
        ' The three legend labels are right-aligned just above the section (Z + 0.05). They sit
        ' 1.05, 0.35 and 0.05 left of the right edge, in the same bold, italic and regular fonts
        ' that the values below use.
        contents.DrawText(font_bold, 6, -1.05, 0.05, TextJustify.Right, Template_Str.DecoSummary_Value1)
        contents.DrawText(font, 6, -0.35, 0.05, TextJustify.Right, Template_Str.DecoSummary_Value2)
        contents.DrawText(font_base, 6, -0.05, 0.05, TextJustify.Right, Template_Str.DecoSummary_Value3)
        contents.RestoreGraphicsState()


        contents.SaveGraphicsState()
        contents.Translate(colText_X, DocSection_Z)
        contents.DrawText(font_bold, 8, 0, -0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Tables)

        strValue = dive.Outline.DecoTableManager.SelectedTable
        contents.DrawText(font_base, 8, 0.1, -0.2222224, TextJustify.Left, strValue)

        ' The oxygen level prints with one decimal. Its label is on step 3.5 and its value on step
        ' 4.5. Workload follows on steps 6 and 7, and thermal comfort on step 8.
        strValue = StringUtilities.DoubleTS(dive.Outline.OxygenLevel, 1)
        contents.DrawText(font_bold, 8, 0, -0.3888892, TextJustify.Left, Template_Str.OxygenLevel)
        contents.DrawText(font_base, 8, 0.1, -0.5000004, TextJustify.Left, strValue)

        'Workload
        contents.DrawText(font_bold, 8, 0, -0.6666672, TextJustify.Left, Template_Str.DiveLog_Template2_Workload)
        strValue = DecoStringUtilities.GetWorkloadStr(dive.Outline.ScheduleEditor.ModRiskFactors.Workload) & Template_Str.Workload
        contents.DrawText(font_base, 8, 0.1, -0.7777784, TextJustify.Left, strValue)

        'Thermal
        strValue = DecoStringUtilities.GetThermalComfortStr(dive.Outline.ScheduleEditor.ModRiskFactors.ThermalComfort) & Template_Str.ThermalComfort
        contents.DrawText(font_base, 8, 0.1, -0.8888896, TextJustify.Left, strValue)

        'Others
        contents.DrawText(font_bold, 8, 0, -1.0555564, TextJustify.Left, Template_Str.DiveLog_Template2_Others_Risk_Factors)
        ' NoRF counts the risk-factor lines printed from step 10.5 down. With none set, the None
        ' line is printed and counted, so NoRF is at least 1 and the schedule block below always
        ' starts at step 12 or later.
        Dim NoRF As Integer = 0
        If dive.Outline.ScheduleEditor.ModRiskFactors.BMIOver30 = True Then
            strValue = Template_Str.BMIOver30
            contents.DrawText(font_base, 8, 0.1, -1.1666676, TextJustify.Left, strValue)
            NoRF += 1
        End If

        If dive.Outline.ScheduleEditor.ModRiskFactors.AgeOver50 = True Then
            strValue = Template_Str.AgeOver50
            contents.DrawText(font_base, 8, 0.1, -(10.5 + NoRF) * 0.1111112, TextJustify.Left, strValue)
            NoRF += 1
        End If

        If dive.Outline.ScheduleEditor.ModRiskFactors.Sedentary = True Then
            strValue = Template_Str.Sedentary
            contents.DrawText(font_base, 8, 0.1, -(10.5 + NoRF) * 0.1111112, TextJustify.Left, strValue)
            NoRF += 1
        End If

        'If no others workload risk are present 
        If NoRF = 0 Then
            strValue = Template_Str.None
            contents.DrawText(font_base, 8, 0.1, -1.1666676, TextJustify.Left, strValue)
            NoRF += 1
        End If

        'Selected table
        contents.DrawText(font_bold, 8, 0, -(11 + NoRF) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Schedule)
        contents.DrawText(font_bold, 8, 0, -(13.5 + NoRF) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_No_Decompression_Schedule_Limit)
        contents.DrawText(font_bold, 8, 0, -(16 + NoRF) * 0.1111112, TextJustify.Left, Template_Str.RepetitiveGroup_RowHeader)

        ' The time unit sits on the no-decompression row at x 1.25, to the right of the outline
        ' value at 0.25 and the Planning value at 0.75.
        contents.DrawText(font_base, 8, 1.25, -(14.5 + NoRF) * 0.1111112, TextJustify.Center, Template_Str.TimeUnit)
        strValue = dive.Outline.SelectedDecoSchedule.Name
        contents.DrawText(font_bold, 8, 0.25, -(12 + NoRF) * 0.1111112, TextJustify.Center, strValue)
        'No decompression
        strValue = StringUtilities.DoubleTS(dive.Outline.SelectedDecoSchedule.NoDLimit, 0)
        contents.DrawText(font_bold, 8, 0.25, -(14.5 + NoRF) * 0.1111112, TextJustify.Center, strValue)
        'Repetitive group
        strValue = dive.Outline.SelectedDecoSchedule.RepetitionGroup
        contents.DrawText(font_bold, 8, 0.25, -(17 + NoRF) * 0.1111112, TextJustify.Center, strValue)
        'IDeco
        If appendIDecoModelling = True Then
            strValue = dive.Outline.Planning.SelectedDecoSchedule.Name
            contents.DrawText(font, 7, 0.75, -(12 + NoRF) * 0.1111112, TextJustify.Center, strValue)
            'No decompression
            strValue = StringUtilities.DoubleTS(dive.Outline.Planning.SelectedDecoSchedule.NoDLimit, 0)
            contents.DrawText(font, 7, 0.75, -(14.5 + NoRF) * 0.1111112, TextJustify.Center, strValue)
            'Repetitive group
            strValue = dive.Outline.Planning.SelectedDecoSchedule.RepetitionGroup
            contents.DrawText(font, 7, 0.75, -(17 + NoRF) * 0.1111112, TextJustify.Center, strValue)
        End If
        contents.RestoreGraphicsState()

        ' In the right sub-column, i counts the parameters printed. Each takes 2.5 steps, with its
        ' label on step 2.5i + 1 and its value on 2.5i + 2. Dive start is on steps 1 and 2, and
        ' the fourth entry (i = 3) on 8.5 and 9.5.
        Dim i As Integer = 0
        contents.SaveGraphicsState()
        contents.Translate(colValue_X, DocSection_Z)
        'Dive started time
        contents.DrawText(font_bold, 8, 0, -(2.5 * i + 1) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Dive_Started)
        strValue = StringUtilities.DateTimeTS(dive.Outline.DiveStartedTime, True, AppGlobals.Settings.DateFormat, AppGlobals.Settings.TimeFormat, False)
        contents.DrawText(font_base, 8, 0.05, -(2.5 * i + 2) * 0.1111112, TextJustify.Left, strValue)
        i += 1


        'Surface reached time
        contents.DrawText(font_bold, 8, 0, -(2.5 * i + 1) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Surface_Reached)
        strValue = StringUtilities.DateTimeTS(dive.Outline.SurfaceReachedTime, True, AppGlobals.Settings.DateFormat, AppGlobals.Settings.TimeFormat, False)
        contents.DrawText(font_base, 8, 0.05, -(2.5 * i + 2) * 0.1111112, TextJustify.Left, strValue)
        i += 1

        'Dive time
        contents.DrawText(font_bold, 8, 0, -(2.5 * i + 1) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Dive_Time)
        strValue = StringUtilities.TimeDoubleTS(dive.Outline.DiveTime)
        contents.DrawText(font_bold, 8, 0.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
        If appendIDecoModelling = True Then
            strValue = StringUtilities.TimeDoubleTS(dive.Outline.Planning.GetDiveTime())
            contents.DrawText(font, 7, 0.75, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
        End If
        contents.DrawText(font_base, 8, 1.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, Template_Str.TimeUnit)
        i += 1

        'Total Bottom time
        contents.DrawText(font_bold, 8, 0, -(2.5 * i + 1) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Total_Bottom_Time)
        strValue = StringUtilities.TimeDoubleTS(dive.Outline.TotalBottomTime)
        contents.DrawText(font_bold, 8, 0.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
        If appendIDecoModelling = True Then
            strValue = StringUtilities.TimeDoubleTS(dive.Outline.Planning.TotalBottomTime)
            contents.DrawText(font, 7, 0.75, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
        End If
        contents.DrawText(font_base, 8, 1.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, Template_Str.TimeUnit)
        i += 1

        'First depth level
        contents.DrawText(font_bold, 8, 0, -(2.5 * i + 1) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_First_Level)
        strValue = StringUtilities.DoubleTS(dive.Outline.FirstLevel.Depth, 1)
        contents.DrawText(font_bold, 8, 0.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
        If appendIDecoModelling = True Then
            strValue = StringUtilities.DoubleTS(dive.Outline.Planning.FirstLevelDepth, 1)
            contents.DrawText(font, 7, 0.75, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
        End If
        strValue = DecoStringUtilities.GetDepthUnitStr(dive.Outline.DecoTableManager.FamilyDetail.DepthUnit)
        contents.DrawText(font_base, 8, 1.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue) 'values unit
        i += 1

        'PPO2
        contents.DrawText(font_bold, 8, 0, -(2.5 * i + 1) * 0.1111112, TextJustify.Left, Template_Str.Dive_Profile_PPO2)
        strValue = StringUtilities.DoubleTS(dive.Outline.FirstLevel.PartialPressureOxygen, 3)
        contents.DrawText(font_bold, 8, 0.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
        If appendIDecoModelling = True Then
            strValue = StringUtilities.DoubleTS(dive.Outline.Planning.FirstLevel.PartialPressureOxygen, 3)
            contents.DrawText(font, 7, 0.75, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
        End If
        contents.DrawText(font_base, 8, 1.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, Template_Str.Pressure_Unit) 'values unit
        i += 1

        ' The effective bottom time row appears only while the repetitive module is active. When
        ' it is left out, every later row moves up by 2.5 steps.
        If dive.Outline.ScheduleEditor.ModRepetitive.IsRepetitiveActive = True Then
            'EBT value
            contents.DrawText(font_bold, 8, 0, -(2.5 * i + 1) * 0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_EBT)
            strValue = StringUtilities.TimeDoubleTS(dive.Outline.ScheduleEditor.ModRepetitive.EffectiveBottomTime)
            contents.DrawText(font_bold, 8, 0.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
            If appendIDecoModelling = True Then
                strValue = StringUtilities.TimeDoubleTS(dive.Outline.Planning.ScheduleEditor.ModRepetitive.EffectiveBottomTime)
                contents.DrawText(font, 7, 0.75, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
            End If
            contents.DrawText(font_base, 8, 1.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, Template_Str.TimeUnit)
            i += 1
        End If

        'EAD
        If dive.Outline.OxygenLevel <> 21 Then
            contents.DrawText(font_bold, 8, 0, -(2.5 * i + 1) * 0.1111112, TextJustify.Left, Template_Str.EquivAirDepth)
            strValue = StringUtilities.DoubleTS(dive.Outline.FirstLevel.EquivalentAirDepth, 1)
            contents.DrawText(font_bold, 8, 0.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
            If appendIDecoModelling = True Then
                strValue = StringUtilities.DoubleTS(dive.Outline.Planning.FirstLevel.EquivalentAirDepth, 1)
                contents.DrawText(font, 7, 0.75, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue)
            End If
            strValue = DecoStringUtilities.GetDepthUnitStr(dive.Outline.DecoTableManager.FamilyDetail.DepthUnit)
            contents.DrawText(font_base, 8, 1.25, -(2.5 * i + 2) * 0.1111112, TextJustify.Center, strValue) 'values unit
            i += 1
        End If
        contents.RestoreGraphicsState()

        'END in 1.5 * no. of params
        If 17 + NoRF > 2.5 * i + 2 Then
            DocSection_Z = DocSection_Z - ((17 + NoRF) + 0.1) * 0.1111112
        Else
            DocSection_Z = DocSection_Z - (2.5 * i + 2 + 0.1) * 0.1111112
        End If

    End Sub

    ''' <summary>
    ''' Draws the profile heading, moves down 12 points, then rebuilds the chart bitmap. The bitmap
    ''' goes in a 3.75-wide box between the current Z and 2.6 below it, and Z ends at the box's
    ''' bottom. If no bitmap is produced, or anything throws, only the heading's 12 points are used.
    ''' </summary>
    Private Sub DefineDoc_Graphic(ByVal pdfDoc As PdfDocument, ByVal font_base As PdfFont, ByRef DocSection_Z As Double)
        Dim contents As PdfContents = New PdfContents(pdfDoc.GetPage(0))

        contents.SaveGraphicsState()
        contents.Translate(col2_X, DocSection_Z)
        contents.DrawText(font_base, 8, 0, -0.1111112, TextJustify.Left, Template_Str.DiveLog_Template2_Dive_Profile)
        contents.RestoreGraphicsState()
        DocSection_Z -= 0.1666668

        'Call Write Graph
        'Try to add /Convert the image to bitMap
        Try
            PopulateGraph()

            If imgCurve IsNot Nothing Then
                Dim imgCurveZLimit As Double = DocSection_Z - 2.5
                contents.SaveGraphicsState()
                Dim imageCurve As PdfImage = New PdfImage(pdfDoc, imgCurve, Nothing)
                ' The image is stretched to 3.75 by 2.6, whatever the bitmap's own size (1200 by
                ' 600 pixels when taken from the chart).
                contents.DrawImage(imageCurve, col2_X, imgCurveZLimit - 0.1, 3.75, DocSection_Z - imgCurveZLimit + 0.1)
                contents.RestoreGraphicsState()
                DocSection_Z = imgCurveZLimit - 0.1
            End If
        Catch ex As Exception
            'There Was an error 
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds imgCurve from the dive's data file. Each line holds fields separated by semicolons:
    ''' time stamp, pressure, surface reference and temperature. Readings from five minutes before
    ''' the dive start onwards become depth points against time. Chosen planning series are laid
    ''' over them, and the chart is rendered to a bitmap. When something goes wrong, the reasons are
    ''' collected in graphError and appended to a log file at the end.
    ''' </summary>
    Private Sub PopulateGraph()

        'Collect the points necessary to draw the graph
        Dim graphError As StringBuilder = New StringBuilder()
        'Add title
        graphError.AppendLine(Template_Str.DiveLog_Template2_DiveProfile & dive.DiveDataFullPath)
        Dim failureFlag As Boolean

        Dim ScanData_list As List(Of LiveMeasurements.DmReadingData) = New List(Of LiveMeasurements.DmReadingData)
        ' A missing file is logged, not thrown. Processing carries on with an empty reading list,
        ' so the later checks add their own messages too.
        If (File.Exists(dive.DiveDataFullPath)) Then
            Try
                'Collect the data from DiveData File
                Using reader As StreamReader = New StreamReader(dive.DiveDataFullPath)
                    Dim line As String


                    While Not reader.EndOfStream
                        line = reader.ReadLine()
                        Dim scandata As String() = line.Split(New Char() {";"c})

                        Try
                            'collect the data as a  DmReadingData
                            Dim scan As New LiveMeasurements.DmReadingData
                            ' A line with fewer than four fields, or a field DoubleFS cannot read,
                            ' throws here. The inner Catch then drops only that line, and reading
                            ' continues with the next one.
                            scan.Pressure = StringUtilities.DoubleFS(scandata(1))
                            scan.SurfaceReference = StringUtilities.DoubleFS(scandata(2))
                            scan.Temperature = StringUtilities.DoubleFS(scandata(3))

                            ' Time stamps written with dots have the dots in their date part turned
                            ' into dashes, and the dots in their time part into colons, before
                            ' parsing, as LiveMeasurements reads them back. This relies on a single
                            ' space between date and time; otherwise parts(1) is missing and the
                            ' line is dropped by the inner Try.
                            If scandata(0)?.Contains(EchoMessages.CHAR_DOT) Then
                                Dim parts() As String = scandata(0).Split(" "c)
                                parts(0) = parts(0).Replace("."c, "-"c)
                                parts(1) = parts(1).Replace("."c, ":"c)
                                scandata(0) = String.Join(Template_Str.DiveLog_Template2_Space, parts)
                            End If
                            Dim myCInfo As CultureInfo = CultureInfo.InvariantCulture
                            ' The format LiveMeasurements writes and reads the time stamps with.
                            Dim myFormat As String = EchoMessages.TIMEFORMAT_MILLISECONDS
                            Dim dtm As Date
                            ' The exact invariant format is tried first, then a general parse in
                            ' the current culture. When both fail, the reading is dropped without
                            ' any error being recorded.
                            If Date.TryParseExact(scandata(0), myFormat, myCInfo, DateTimeStyles.None, dtm) AndAlso dtm <> Nothing Then
                                scan.Time = dtm
                                ScanData_list.Add(scan)
                            ElseIf DateTime.TryParse(scandata(0), dtm) Then
                                scan.Time = dtm
                                ScanData_list.Add(scan)
                            End If

                        Catch ex As Exception
                            'Could not read the data
                        End Try

                    End While
                    reader.Close()
                End Using
            Catch ex As Exception
                graphError.Append(ex.Message)
                failureFlag = True
            End Try

        Else
            'Graphic Datafile does not exists 
            graphError.AppendLine(Template_Str.DiveLog_Template2_IOFile)
            failureFlag = True
        End If

        Dim GraphPoints As List(Of AxPoint) = New List(Of AxPoint)

        'DiveCurve
        If ScanData_list.Count > 0 Then

            Dim secondStop As DateTime 'variable to draw real dive curve

            ' In VB, Nothing for a Date is its default value (the earliest DateTime). The check
            ' below therefore means the dive has a start time. Until then no point is plotted.
            If dive.Outline.DiveIsStarted = True Then
                secondStop = dive.Outline.DiveStartedTime.Subtract(New TimeSpan(0, 5, 0))
            Else
                secondStop = Nothing
            End If

            'Draw real dive profile
            For Each scan As LiveMeasurements.DmReadingData In ScanData_list
                'if diveStartedTime doesn't exist do not draw dive 
                If (secondStop <> Nothing) Then
                    ' Readings from up to five minutes before the recorded start are kept, so the
                    ' curve includes the time just before the descent.
                    If (scan.Time > secondStop) Then
                        'Points' values
                        Dim lvl As Double
                        ' The depth comes from the difference between gauge pressure and surface
                        ' reference, negated, then converted in the table family's depth unit. X
                        ' is the reading's OLE Automation date, a day count with the time of day
                        ' as its fraction.
                        lvl = scan.Pressure - scan.SurfaceReference
                        Dim depth As Double = DecoConversionUtilities.BarToDepth(-lvl, dive.Outline.DecoTableManager.FamilyDetail.DepthUnit)
                        Dim dtm As DateTime
                        dtm = scan.Time
                        Dim x As Double = dtm.ToOADate
                        Dim y As Double = depth
                        'add real dive points to the list
                        Dim p As New AxPoint(x, y, Nothing)
                        GraphPoints.Add(p)
                    End If
                End If
            Next
        Else
            graphError.AppendLine(Template_Str.DiveLog_Template2_GraphData)
            failureFlag = True
        End If

        If GraphPoints.Count = 0 Then
            graphError.AppendLine(Template_Str.DiveLog_Template2_GraphPoints)
            failureFlag = True
        End If

        'Dive profile series with points from table 
        Dim divePoints As AxSeries
        ' A single solid FastLine series holds the measured points. If it ends up empty, the chart
        ' is still built and rendered, and the failure is logged.
        divePoints = New AxSeries(True, Template_Str.TemplateStrNone, 4, System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine, System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid, Nothing)

        'Add points to series
        divePoints.AddPoints(GraphPoints)

        If divePoints.Points.Count = 0 Then
            graphError.AppendLine(Template_Str.DiveLog_Template2_SeriePoints)
            failureFlag = True
        End If

        'Adding image for graphic 
        Dim chart As WinChart = New WinChart(AppGlobals.GDIObjects, True)
        chart.AddSeries(divePoints, True, True)

        ' Each overlay is refreshed on its source object just before it is added, so the chart
        ' shows that object's current series.
        If append_DecoPlanning And Not dive.Outline.Planning Is Nothing Then
            dive.Outline.Planning.UpdateOutputSeries_Planning()
            chart.AddSeries(dive.Outline.Planning.Series_Planning, False, True)
        End If

        If append_DecoMaxValues And Not dive.Outline.Planning Is Nothing Then
            dive.Outline.Planning.UpdateOutputSeries_Max()
            chart.AddSeries(dive.Outline.Planning.Series_Max, False, True)
        End If

        ' The selected series is added only when DiveStatus compares at or above
        ' Stage3_dive_is_finished.
        If append_DecoDiveSelection And dive.Outline.DiveStatus >= DecoStatus.Stage3_dive_is_finished Then
            dive.Outline.UpdateSelectedSeries()
            chart.AddSeries(dive.Outline.Series_Selected, False, True)
        End If

        Dim bmp As Bitmap = Nothing
        Try
            'Get From the Chart
            Using MS As MemoryStream = New MemoryStream
                ' The chart is rendered at 1200 by 600 into a memory stream, as BMP, and read
                ' back. It is then copied into a new Bitmap, because an image loaded with
                ' Image.FromStream needs its stream for as long as it lives, and this stream is
                ' closed at End Using.
                chart.Chart.Width = 1200
                chart.Chart.Height = 600
                chart.ZoomAuto()
                chart.Chart.SaveImage(MS, System.Windows.Forms.DataVisualization.Charting.ChartImageFormat.Bmp)
                bmp = CType(Image.FromStream(MS), Bitmap)

                Dim width As Integer = bmp.Width
                Dim height As Integer = bmp.Height

                Me.imgCurve = New Bitmap(width, height)
                With System.Drawing.Graphics.FromImage(Me.imgCurve)
                    ' The copy is drawn one pixel larger than the target in each direction, so the
                    ' last row and column are covered as well.
                    .DrawImage(bmp, 0, 0, Me.imgCurve.Width + 1, Me.imgCurve.Height + 1)
                End With

                bmp.Dispose()
            End Using
        Catch ex As Exception
            ' On a rendering failure, both bitmaps are released and imgCurve is set back to
            ' Nothing. DefineDoc_Graphic then places no image.
            If Not bmp Is Nothing Then
                bmp.Dispose()
                bmp = Nothing
            End If
            If Not Me.imgCurve Is Nothing Then
                Me.imgCurve.Dispose()
                Me.imgCurve = Nothing
            End If
        End Try

        If failureFlag Then
            WriteGraphicErrorFile(graphError.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Appends one entry to a text log in a folder under the user's documents. The entry holds two
    ''' time-stamp lines from Now, the collected messages and blank separator lines. The file name
    ''' is Now formatted with the same date format plus a fixed suffix, so runs whose Now formats to
    ''' the same text write to one file. Any failure to create the folder or write the file is
    ''' ignored.
    ''' </summary>
    Private Sub WriteGraphicErrorFile(graphError As String)
        Dim errorMessage As StringBuilder = New StringBuilder()

        errorMessage.Append(Now.ToString(Template_Str.DocumentationGraphicError_DateFormat))
        errorMessage.Append(Environment.NewLine)
        errorMessage.Append(Now.ToString(Template_Str.DocumentationGraphicError_GraphicError))
        errorMessage.Append(Environment.NewLine)
        errorMessage.Append(graphError)
        errorMessage.Append(Environment.NewLine)
        errorMessage.Append(Environment.NewLine)
        errorMessage.Append(Environment.NewLine)
        Try
            Dim folder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) &
                   Template_Str.DocumentationGraphicError_DorvitorDatasDebug
            My.Computer.FileSystem.CreateDirectory(folder)
            Dim fileName As String = Now.ToString(Template_Str.DocumentationGraphicError_DateFormat) &
                Template_Str.DocumentationGraphicError_GraphicErrorStoryFile
            File.AppendAllText(folder + Template_Str.Antislash + fileName, errorMessage.ToString() + Environment.NewLine, System.Text.Encoding.UTF8)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Dive Table Context"

    ''' <summary>
    ''' Draws the stage table in the right column, one 8-point row per stage. The rows are: dive
    ''' start, bottom reached, optional multi-level rows, start of decompression, each decompression
    ''' step, and surface. After each row except the last, a Z below 1.2 moves drawing to the top of
    ''' the next page. As in the descriptions, topLine is the current page index.
    ''' </summary>
    Private Sub DefineDoc_DiveTable(ByVal pdfDoc As PdfDocument, ByVal font_base As PdfFont, ByVal font_bold As PdfFont, ByRef ZSection As Double)
        Dim contents As PdfContents = New PdfContents(pdfDoc.GetPage(0))
        Dim topLine As Integer = 0
        Dim strValue As String

        'Table
        'Table definition
        Dim col6_X As Double = 7.85
        Dim col5_X As Double = col6_X - 0.5
        Dim col4_X As Double = col5_X - 0.5
        Dim col3_X As Double = col4_X - 0.5
        Dim col2_X As Double = col3_X - 0.5
        Dim col1_X As Double = col2_X - 0.4
        Dim colText_X As Double = 4.4
        Dim title_Z As Double = 0.1111112
        Const rowLimit_Z As Double = 1.2000000000000002

        'Table title
        contents.SaveGraphicsState()
        contents.Translate(0, ZSection)
        contents.DrawText(font_bold, 7, colText_X, -title_Z, TextJustify.Left, Template_Str.DiveLog_Template2_Stages)
        contents.DrawText(font_bold, 7, col1_X, -title_Z, TextJustify.Center, Template_Str.DiveLog_Template2_Gas)
        contents.DrawText(font_bold, 7, col2_X, -title_Z, TextJustify.Center, Template_Str.Reached)
        contents.DrawText(font_bold, 7, col3_X, -title_Z, TextJustify.Center, Template_Str.DiveLog_Template2_Planned)
        contents.DrawText(font_bold, 7, col4_X, -title_Z, TextJustify.Center, Template_Str.DiveLog_Template2_Planned)
        contents.DrawText(font_bold, 7, col5_X, -title_Z, TextJustify.Center, Template_Str.DiveLog_Template2_Run)
        contents.DrawText(font_bold, 7, col6_X, -title_Z, TextJustify.Center, Template_Str.DiveLog_Template2_Elapsed)
        contents.RestoreGraphicsState()
        ZSection = ZSection - title_Z

        contents.SaveGraphicsState()
        contents.Translate(0, ZSection)
        ' The second header row finishes the two-line titles of the four right-hand columns, such
        ' as Planned over Depth and Run over Time.
        contents.DrawText(font_bold, 7, col3_X, -title_Z, TextJustify.Center, Template_Str.DiveLog_Template2_Title_Depth)
        contents.DrawText(font_bold, 7, col4_X, -title_Z, TextJustify.Center, Template_Str.Time)
        contents.DrawText(font_bold, 7, col5_X, -title_Z, TextJustify.Center, Template_Str.Time)
        contents.DrawText(font_bold, 7, col6_X, -title_Z, TextJustify.Center, Template_Str.Time)
        contents.RestoreGraphicsState()
        ZSection = ZSection - title_Z

        If ZSection < rowLimit_Z Then
            ZSection = rowTop_Z
            ' topLine starts at 0 here as well. The first break therefore asks for page 1, which
            ' the left column's descriptions may already have created. In that case the page is
            ' reused, and no second frame is drawn on it.
            contents = NewPageConditionDiveLog(pdfDoc, topLine)
            topLine += 1
        End If

        Dim gasName As String = Template_Str.Dive_Profile_Air
        If dive.Outline.IsNitroxDive Then
            gasName = Template_Str.DiveLog_Template2_Nitrox
        End If

        'Write dive start
        contents.SaveGraphicsState()
        contents.Translate(0, ZSection)
        contents.DrawText(font_base, 6, colText_X, -title_Z, TextJustify.Left, Template_Str.DiveLog_Template2_Dive_Start)
        strValue = StringUtilities.TimeTS(dive.Outline.DiveStartedTime, True, AppGlobals.Settings.TimeFormat)
        contents.DrawText(font_base, 6, col2_X, -title_Z, TextJustify.Center, strValue)
        ' The dive start row shows zero elapsed time, as the reference point for all later elapsed
        ' values.
        strValue = StringUtilities.TimeDoubleTS(0)
        contents.DrawText(font_base, 6, col6_X, -title_Z, TextJustify.Center, strValue)
        contents.RestoreGraphicsState()
        ZSection = ZSection - title_Z

        If ZSection < rowLimit_Z Then
            ZSection = rowTop_Z
            contents = NewPageConditionDiveLog(pdfDoc, topLine)
            topLine += 1
        End If

        'Write BottomReached
        contents.SaveGraphicsState()
        contents.Translate(0, ZSection)
        contents.DrawText(font_base, 6, colText_X, -title_Z, TextJustify.Left, Template_Str.DiveLog_Template2_Bottom_Reached)
        strValue = StringUtilities.TimeTS(dive.Outline.BottomReachedTime, True, AppGlobals.Settings.TimeFormat)
        contents.DrawText(font_base, 6, col2_X, -title_Z, TextJustify.Center, strValue)
        Dim tsBottomTime As TimeSpan
        ' Elapsed times are measured from the dive start and clamped to zero when the event time
        ' is earlier. An unset bottom-reached time, the default Date, therefore prints as zero.
        If dive.Outline.BottomReachedTime >= dive.Outline.DiveStartedTime Then
            tsBottomTime = dive.Outline.BottomReachedTime.Subtract(dive.Outline.DiveStartedTime)
        Else
            tsBottomTime = New TimeSpan
        End If
        strValue = StringUtilities.TimespanTS(tsBottomTime)
        contents.DrawText(font_base, 6, col6_X, -title_Z, TextJustify.Center, strValue)
        contents.RestoreGraphicsState()
        ZSection = ZSection - title_Z

        If ZSection < rowLimit_Z Then
            ZSection = rowTop_Z
            contents = NewPageConditionDiveLog(pdfDoc, topLine)
            topLine += 1
        End If

        ' Multi-level rows need both the MultiLevelDive flag and a Planning object. The first row
        ' takes its repetition group from the outline's first-level schedule, but its depth and
        ' table bottom time from Planning's.
        If dive.Outline.MultiLevelDive And Not dive.Outline.Planning Is Nothing Then
            contents.SaveGraphicsState()
            contents.Translate(0, ZSection)
            strValue = Template_Str.DiveLog_Template2_Carousel & dive.Outline.ScheduleEditor.FirstLevelSchedule.RepetitionGroup & Template_Str.DiveLog_Template2_Dive_LevelRG
            contents.DrawText(font_base, 6, colText_X, -title_Z, TextJustify.Left, strValue)
            contents.DrawText(font_base, 6, col1_X, -title_Z, TextJustify.Center, gasName)
            strValue = StringUtilities.TimeTS(dive.Outline.DiveStartedTime, True, AppGlobals.Settings.TimeFormat)
            contents.DrawText(font_base, 6, col2_X, -title_Z, TextJustify.Center, strValue)
            strValue = StringUtilities.DoubleTS(dive.Outline.Planning.ScheduleEditor.FirstLevelSchedule.TableDepth, 0)
            contents.DrawText(font_base, 6, col3_X, -title_Z, TextJustify.Center, strValue)
            strValue = StringUtilities.TimeDoubleTS(dive.Outline.Planning.ScheduleEditor.FirstLevelSchedule.TableBottomTime)
            contents.DrawText(font_base, 6, col4_X, -title_Z, TextJustify.Center, strValue)
            ' The run and elapsed cells of the first level show the same value, the time from the
            ' dive start to the first target being reached. They are printed only when both times
            ' are set.
            If dive.Outline.DiveStartedTime <> Nothing And dive.Outline.MultiLevelDive_Targets.First.Reached <> Nothing Then
                Dim tempsltm As TimeSpan
                If dive.Outline.MultiLevelDive_Targets.First.Reached >= dive.Outline.DiveStartedTime Then
                    tempsltm = dive.Outline.MultiLevelDive_Targets.First.Reached.Subtract(dive.Outline.DiveStartedTime)
                Else
                    tempsltm = New TimeSpan
                End If
                strValue = StringUtilities.TimespanTS(tempsltm)
                contents.DrawText(font_base, 6, col5_X, -title_Z, TextJustify.Center, strValue)
                contents.DrawText(font_base, 6, col6_X, -title_Z, TextJustify.Center, strValue)
            End If
            contents.RestoreGraphicsState()
            ZSection = ZSection - title_Z

            If ZSection < rowLimit_Z Then
                ZSection = rowTop_Z
                contents = NewPageConditionDiveLog(pdfDoc, topLine)
                topLine += 1
            End If
            For Each carTpl As MultiLevel In dive.Outline.MultiLevelDive_Targets
                contents.SaveGraphicsState()
                contents.Translate(0, ZSection)
                strValue = Template_Str.DiveLog_Template2_Carousel & carTpl.RepetitionGroup & Template_Str.DiveLog_Template2_Dive_LevelRG
                contents.DrawText(font_base, 6, colText_X, -title_Z, TextJustify.Left, strValue)
                contents.DrawText(font_base, 6, col1_X, -title_Z, TextJustify.Center, gasName)
                strValue = StringUtilities.TimeTS(carTpl.Reached, True, AppGlobals.Settings.TimeFormat)
                contents.DrawText(font_base, 6, col2_X, -title_Z, TextJustify.Center, strValue)
                strValue = StringUtilities.DoubleTS(carTpl.Depth, 0)
                contents.DrawText(font_base, 6, col3_X, -title_Z, TextJustify.Center, strValue)
                strValue = StringUtilities.TimeDoubleTS(carTpl.TargetTime)
                contents.DrawText(font_base, 6, col4_X, -title_Z, TextJustify.Center, strValue)
                ' A target's run time (Left minus Reached) and elapsed time (Left minus the dive
                ' start) print only once it has a Left time. The run cell also needs a Reached
                ' time, and a negative gap shows as zero.
                If carTpl.Left <> Nothing Then
                    If carTpl.Reached <> Nothing Then
                        Dim rtm As TimeSpan
                        If carTpl.Left >= carTpl.Reached Then
                            rtm = carTpl.Left.Subtract(carTpl.Reached)
                        Else
                            rtm = New TimeSpan
                        End If
                        strValue = StringUtilities.TimespanTS(rtm)
                        contents.DrawText(font_base, 6, col5_X, -title_Z, TextJustify.Center, strValue)
                    End If

                    Dim eltm As TimeSpan
                    If carTpl.Left >= dive.Outline.DiveStartedTime Then
                        eltm = carTpl.Left.Subtract(dive.Outline.DiveStartedTime)
                    Else
                        eltm = New TimeSpan
                    End If
                    strValue = StringUtilities.TimespanTS(eltm)
                    contents.DrawText(font_base, 6, col6_X, -title_Z, TextJustify.Center, strValue)
                End If
                contents.RestoreGraphicsState()
                ZSection = ZSection - title_Z

                If ZSection < rowLimit_Z Then
                    ZSection = rowTop_Z
                    contents = NewPageConditionDiveLog(pdfDoc, topLine)
                    topLine += 1
                End If
            Next
        End If


        'Write deco    
        contents.SaveGraphicsState()
        contents.Translate(0, ZSection)
        ' The row label depends on whether the table family is saturation. Its elapsed value is
        ' the ascent start minus the dive start, clamped at zero like the others.
        If dive.Outline.DecoTableManager.Family = TableFamily.Saturation Then
            strValue = Template_Str.DiveLog_Template2_Saturation_Decompression
        Else
            strValue = Template_Str.DiveLog_Template2_Start_Decompression
        End If

        contents.DrawText(font_base, 6, colText_X, -title_Z, TextJustify.Left, strValue)
        strValue = StringUtilities.TimeTS(dive.Outline.AscentStartedTime, True, AppGlobals.Settings.TimeFormat)
        contents.DrawText(font_base, 6, col2_X, -title_Z, TextJustify.Center, strValue)
        If dive.Outline.AscentStartedTime >= dive.Outline.DiveStartedTime Then
            tsBottomTime = dive.Outline.AscentStartedTime.Subtract(dive.Outline.DiveStartedTime)
        Else
            tsBottomTime = New TimeSpan
        End If
        strValue = StringUtilities.TimespanTS(tsBottomTime)
        contents.DrawText(font_base, 6, col6_X, -title_Z, TextJustify.Center, strValue)
        contents.RestoreGraphicsState()
        ZSection = ZSection - title_Z

        If ZSection < rowLimit_Z Then
            ZSection = rowTop_Z
            contents = NewPageConditionDiveLog(pdfDoc, topLine)
            topLine += 1
        End If

        'Write each stop on separate line
        For Each step2 As DecoStep In dive.Outline.SelectedDecoSchedule.Steps
            contents.SaveGraphicsState()
            contents.Translate(0, ZSection)

            contents.DrawText(font_base, 6, colText_X, -title_Z, TextJustify.Left, step2.Name)
            If step2.Gas = Template_Str.Dive_Profile_Air Or String.IsNullOrWhiteSpace(step2.Gas) Then
                contents.DrawText(font_base, 6, col1_X, -title_Z, TextJustify.Center, gasName)
            Else
                contents.DrawText(font_base, 6, col1_X, -title_Z, TextJustify.Center, step2.Gas)
            End If
            strValue = StringUtilities.TimeTS(step2.Reached, True, AppGlobals.Settings.TimeFormat)
            contents.DrawText(font_base, 6, col2_X, -title_Z, TextJustify.Center, strValue)
            strValue = StringUtilities.DoubleTS(step2.Depth, 0)
            contents.DrawText(font_base, 6, col3_X, -title_Z, TextJustify.Center, strValue)
            strValue = StringUtilities.TimeDoubleTS(step2.TotalTime)
            contents.DrawText(font_base, 6, col4_X, -title_Z, TextJustify.Center, strValue)
            ' The same Left and Reached rules as the multi-level rows. A step not yet left shows
            ' only its name, gas, reached time, depth and planned time.
            If step2.Left <> Nothing Then
                If step2.Reached <> Nothing Then
                    Dim rtm As TimeSpan
                    If step2.Left >= step2.Reached Then
                        rtm = step2.Left.Subtract(step2.Reached)
                    Else
                        rtm = New TimeSpan
                    End If
                    strValue = StringUtilities.TimespanTS(rtm)
                    contents.DrawText(font_base, 6, col5_X, -title_Z, TextJustify.Center, strValue)
                End If

                Dim eltm As TimeSpan
                If step2.Left >= dive.Outline.DiveStartedTime Then
                    eltm = step2.Left.Subtract(dive.Outline.DiveStartedTime)
                Else
                    eltm = New TimeSpan
                End If
                strValue = StringUtilities.TimespanTS(eltm)
                contents.DrawText(font_base, 6, col6_X, -title_Z, TextJustify.Center, strValue)

            End If
            contents.RestoreGraphicsState()
            ZSection = ZSection - title_Z

            If ZSection < rowLimit_Z Then
                ZSection = rowTop_Z
                contents = NewPageConditionDiveLog(pdfDoc, topLine)
                topLine += 1
            End If
        Next

        'Write Surface
        contents.SaveGraphicsState()
        contents.Translate(0, ZSection)
        ' The surface row shows only the time the surface was reached, and no page check follows
        ' because nothing is drawn after it.
        contents.DrawText(font_base, 6, colText_X, -title_Z, TextJustify.Left, Template_Str.DiveLog_Template2_Diving_Surface)
        strValue = StringUtilities.TimeTS(dive.Outline.SurfaceReachedTime, True, AppGlobals.Settings.TimeFormat)
        contents.DrawText(font_base, 6, col2_X, -title_Z, TextJustify.Center, strValue)
        contents.RestoreGraphicsState()

    End Sub

    ''' <summary>
    ''' Returns contents for the page with index page + 1. A page is created only when the document
    ''' does not have it yet, and a new page gets the two column frames (tops at 10.6, 9.45 tall).
    ''' An existing page gets a fresh contents layer and no frames.
    ''' </summary>
    Private Function NewPageConditionDiveLog(ByVal pdfDoc As PdfDocument, ByVal page As Integer) As PdfContents
        Dim tempPage As PdfPage
        Dim tempContents As PdfContents

        If pdfDoc.PageCount <= page + 1 Then
            tempPage = New PdfPage(pdfDoc)
            tempContents = New PdfContents(tempPage)
            DiveLogUtilities.DrawRectangle(tempContents, col1_X - 0.05, rowTop_Z, 3.85, 9.45)
            DiveLogUtilities.DrawRectangle(tempContents, 4.25, rowTop_Z, colRight_X - 4.25, 9.45)
            tempPage.AddContents(tempContents)
        Else
            tempPage = pdfDoc.GetPage(page + 1)
            tempContents = New PdfContents(tempPage)
            tempPage.AddContents(tempContents)
        End If

        Return tempContents
    End Function


#End Region

#End Region

    ''' <summary>
    ''' Always draws on page 0 at fixed heights. Two bold labels are centred at 2.375 and 6.125, Z
    ''' 0.5. The two DrawTextLine calls span 0.65 to 4.1 and 4.4 to 7.85, each centred on one of the
    ''' labels.
    ''' </summary>
    Private Sub DefineDoc_ListCheck(ByVal pdfDoc As PdfDocument, ByVal font_bold As PdfFont)
        Dim contents As PdfContents = New PdfContents(pdfDoc.GetPage(0))

        Dim col1_X As Double = 2.375

        'Checklist
        contents.SaveGraphicsState()
        contents.Translate(col1_X, 0.5)
        contents.DrawText(font_bold, 8, 0, 0, TextJustify.Center, Template_Str.DiveLog_Template2_Client)
        contents.RestoreGraphicsState()

        Dim col2_X As Double = 6.125
        contents.SaveGraphicsState()
        contents.Translate(col2_X, 0.5)
        contents.DrawText(font_bold, 8, 0, 0, TextJustify.Center, Template_Str.OutOfWater_CheckListText)
        contents.RestoreGraphicsState()

        DiveLogUtilities.DrawTextLine(contents, 0.6666668, 0.65, 4.1, True, 0.01)
        DiveLogUtilities.DrawTextLine(contents, 0.6666668, 4.4, 7.85, True, 0.01)
    End Sub

    'Set the company logo image given the parameters, the resulting image is stored in imgCompanyLogo.
    Private Sub SetImageData(ByVal path As String, ByVal minWidth As Integer, ByVal minHeight As Integer, ByVal ratio As Double, ByVal whiteBackground As Boolean)
        ' Loads the picture at path and stores a scaled copy in imgCompanyLogo. The copy is shrunk
        ' to fit within minWidth by minHeight, never enlarged, and then multiplied by ratio
        ' clamped to 0.1–1. For example, 1000 by 300 with 500, 200 and 1 gives scales 0.5 and
        ' 0.667; the smaller one wins, so the result is 500 by 150.
        Dim currentImage As Bitmap = Nothing
        Try
            Dim myRatio As Double = ratio
            If myRatio < 0.1 Then
                myRatio = 0.1
            ElseIf myRatio > 1.0 Then
                myRatio = 1.0
            End If
            Dim finalRatio As Double = 1.0
            ' New Bitmap throws for a missing, unreadable or empty path. The Catch below then
            ' leaves imgCompanyLogo as Nothing, and the header prints without a logo.
            currentImage = New Bitmap(path)
            If currentImage.Width > minWidth Then
                finalRatio = minWidth / currentImage.Width
            End If
            If currentImage.Height > minHeight Then
                Dim tmpRatio As Double = minHeight / currentImage.Height
                If tmpRatio < finalRatio Then
                    finalRatio = tmpRatio
                End If
            End If
            finalRatio *= myRatio
            Dim finalWidth As Integer = CInt(currentImage.Width * finalRatio)
            Dim finalHeight As Integer = CInt(currentImage.Height * finalRatio)

            Me.imgCompanyLogo = New Bitmap(finalWidth, finalHeight)
            With System.Drawing.Graphics.FromImage(Me.imgCompanyLogo)
                ' Clearing to white first turns any transparent parts of the logo white in the
                ' copy. The copy is drawn one pixel past each edge, as for the chart.
                If whiteBackground Then .Clear(Color.White)
                .DrawImage(currentImage, 0, 0, Me.imgCompanyLogo.Width + 1, Me.imgCompanyLogo.Height + 1)
            End With
            currentImage.Dispose()
        Catch
            If Not currentImage Is Nothing Then
                currentImage.Dispose()
                currentImage = Nothing
            End If
            If Not Me.imgCompanyLogo Is Nothing Then
                Me.imgCompanyLogo.Dispose()
                Me.imgCompanyLogo = Nothing
            End If
        End Try
    End Sub


End Class
