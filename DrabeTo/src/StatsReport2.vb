' Builds an Excel statistics sheet with ClosedXML, one row per dive. Export creates the workbook
' and an unnamed worksheet, writes the header row, writes one row per dive and saves to the given
' path. WriteHeaders and WriteDiveRow share the worksheet and the _row counter. Headers must be
' written first: they fill row 1 and set the sheet-wide style, and each WriteDiveRow call moves
' down one row before writing. Both methods use the same fixed column numbers 1 to 24.
Imports ClosedXML.Excel
Imports DecoLibrary

Public Class StatsReport2

  Private _Wb As XLWorkbook
  Private _Ws As IXLWorksheet
  ''' <summary>
  ''' The last row written. It starts at the header row, so the first WriteDiveRow call writes to
  ''' row 2, the second to row 3, and so on.
  ''' </summary>
  Private _row As Integer = 1
  ''' <summary>
  ''' Only stores the workbook and worksheet; nothing is written until the methods below are called.
  ''' </summary>
  Sub New(workbook As XLWorkbook, worksheet As IXLWorksheet)
    _Wb = workbook
    _Ws = worksheet
  End Sub

  ''' <summary>
  ''' Writes the headers and one row per dive to a new workbook saved at path.
  ''' </summary>
  Friend Shared Sub Export(dives As IEnumerable(Of AxDive), path As String)
    ' The Using block disposes the workbook once it has been saved. If any row throws, SaveAs is
    ' not reached and no file is written.
    Using wb As New XLWorkbook()
      Dim report As New StatsReport2(wb, wb.Worksheets.Add())
      report.WriteHeaders()
      For Each d As AxDive In dives
        report.WriteDiveRow(d)
      Next
      wb.SaveAs(path)
    End Using
  End Sub

  Friend Sub WriteHeaders()


    ' These styles apply to the whole sheet, so dive rows inherit the 8-point centred text. Only
    ' the header range is raised to 11-point bold afterwards.
    _Ws.ColumnWidth = 25
    _Ws.Style.Font.FontSize = 8
    _Ws.Style.Alignment.Vertical = XLAlignmentVerticalValues.Center
    _Ws.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center

    ' Column positions here must match the indexes in WriteDiveRow. Moving or inserting a column
    ' means changing both methods.
    _Ws.Cell(1, 1).SetValue(TS.NumeroImmersione)
    _Ws.Cell(1, 2).SetValue(TS.Data)
    _Ws.Cell(1, 3).SetValue(TS.Diver)
    _Ws.Cell(1, 4).SetValue(TS.BirthDate)
    _Ws.Cell(1, 5).SetValue(TS.Location)
    _Ws.Cell(1, 6).SetValue(TS.coordinates)
    _Ws.Cell(1, 7).SetValue(TS.ProjectTasks)
    _Ws.Cell(1, 8).SetValue(TS.DivingType)
    _Ws.Cell(1, 9).SetValue(TS.Supervisor)
    _Ws.Cell(1, 10).SetValue(TS.Divers)
    _Ws.Cell(1, 11).SetValue(TS.Tenders)

    _Ws.Cell(1, 12).SetValue(TS.Gas)
    _Ws.Cell(1, 13).SetValue(TS.Familia)
    _Ws.Cell(1, 14).SetValue(TS.Deco)
    _Ws.Cell(1, 15).SetValue(TS.WorkLoad)
    _Ws.Cell(1, 16).SetValue(TS.Increments)

    _Ws.Cell(1, 17).SetValue(TS.divingStartTime)
    _Ws.Cell(1, 18).SetValue(TS.BottomTime)
    _Ws.Cell(1, 19).SetValue(TS.DecoStop)

    _Ws.Cell(1, 20).SetValue(TS.MaxCompartmentDeltaP)
    _Ws.Cell(1, 21).SetValue(TS.RiarrivoRG)
    _Ws.Cell(1, 22).SetValue(TS.RG_dopoLaMs)
    _Ws.Cell(1, 23).SetValue(TS.MultiLevelDive)
    _Ws.Cell(1, 24).SetValue(TS.NonConformities)

    _Ws.Range(1, 1, 1, 24).Style.Font.SetBold().Font.FontSize = 11

  End Sub

  Friend Sub WriteDiveRow(DiveOutline As AxDive)

    ' Starts as true and is cleared when a nitrox dive or a non-air step gas fills column 12. If
    ' it stays true, column 12 gets the compressed-air label.
    Dim IsAirDive As Boolean = True

    _row += 1

    _Ws.Cell(_row, 1).SetValue(DiveOutline.DiveNumberPrefix & TS.Space & StringUtilities.DoubleTS(DiveOutline.DiveNumber, 0))
    _Ws.Cell(_row, 2).SetValue(DiveOutline.Creation)

    ' A missing diver, project, location or team leaves those cells empty. Outline and its nested
    ' objects are used without checks, so they must be set.
    If DiveOutline.Diver IsNot Nothing Then
      _Ws.Cell(_row, 3).SetValue(DiveOutline.Diver.Name)
      _Ws.Cell(_row, 4).SetValue(DiveOutline.Diver.BirthDate)
    End If

    If DiveOutline.Project IsNot Nothing Then
      If DiveOutline.Project.Location IsNot Nothing Then
        _Ws.Cell(_row, 5).SetValue(DiveOutline.Project.Location.Name)
        _Ws.Cell(_row, 6).SetValue(DiveOutline.Project.Location.Latitude & ", " & DiveOutline.Project.Location.Longitude)
      End If
      _Ws.Cell(_row, 7).SetValue(DiveOutline.Project.TasksDescription)
      _Ws.Cell(_row, 8).SetValue(DiveOutline.Project.DivingType)
      If DiveOutline.Project.NonConformities Then
        _Ws.Cell(_row, 24).SetValue(DiveOutline.Project.NonConformitiesDescription)
      End If

    End If

    If DiveOutline.Team IsNot Nothing Then
      If DiveOutline.Team.Supervisor IsNot Nothing Then
        _Ws.Cell(_row, 9).SetValue(DiveOutline.Team.Supervisor.Name)
      End If

      ' Names are joined with ", ", and a separator is added only after text already exists. For
      ' example, Diver1 missing, Diver2 "A" and Diver3 "B" gives "A, B" with no leading comma.
      Dim StrSubText As String = ""
      If DiveOutline.Team.Diver1 IsNot Nothing Then StrSubText &= DiveOutline.Team.Diver1.Name
      If DiveOutline.Team.Diver2 IsNot Nothing Then
        If Not String.IsNullOrWhiteSpace(StrSubText) Then StrSubText &= ", "
        StrSubText &= DiveOutline.Team.Diver2.Name
      End If
      If DiveOutline.Team.Diver3 IsNot Nothing Then
        If Not String.IsNullOrWhiteSpace(StrSubText) Then StrSubText &= ", "
        StrSubText &= DiveOutline.Team.Diver3.Name
      End If
      If DiveOutline.Team.Diver4 IsNot Nothing Then
        If Not String.IsNullOrWhiteSpace(StrSubText) Then StrSubText &= ", "
        StrSubText &= DiveOutline.Team.Diver4.Name
      End If
      ' OtherDivers and Tenders are looped over directly, so both must be non-null whenever Team
      ' is set.
      For Each Diver In DiveOutline.Team.OtherDivers
        If Not String.IsNullOrWhiteSpace(StrSubText) Then StrSubText &= ", "
        StrSubText &= Diver.Name
      Next
      _Ws.Cell(_row, 10).SetValue(StrSubText)

      StrSubText = ""
      For Each Tender In DiveOutline.Team.Tenders
        If Not String.IsNullOrWhiteSpace(StrSubText) Then StrSubText &= ", "
        StrSubText &= Tender.Name
      Next
      _Ws.Cell(_row, 11).SetValue(StrSubText)

    End If

    ' Decompression Gas
    If DiveOutline.Outline.IsNitroxDive Then
      _Ws.Cell(_row, 12).SetValue(TS.MiscelaGassosa)
      IsAirDive = False
    ElseIf DiveOutline.Outline.SelectedDecoSchedule IsNot Nothing Then
      For Each s In DiveOutline.Outline.SelectedDecoSchedule.Steps
        ' The step gas is lowercased before the comparison. The first step whose gas is not air
        ' fills column 12 and ends the loop, so any later gases are not listed.
        If Not String.IsNullOrWhiteSpace(s.Gas) AndAlso s.Gas.ToLower <> TS.Air Then
          _Ws.Cell(_row, 12).SetValue(s.Gas)
          IsAirDive = False
          Exit For
        End If
      Next
    End If
    If IsAirDive Then _Ws.Cell(_row, 12).SetValue(TS.AriaCompressa)

    _Ws.Cell(_row, 13).SetValue(DiveOutline.Outline.DecoTableManager.SelectedTable)

    If DiveOutline.Outline.SelectedDecoSchedule IsNot Nothing AndAlso DiveOutline.Outline.SelectedDecoSchedule.Decompression Then
      _Ws.Cell(_row, 14).SetValue(TS.InDeco)
    Else
      _Ws.Cell(_row, 14).SetValue(TS.NoDeco)
    End If

    _Ws.Cell(_row, 15).SetValue(DiveOutline.Outline.ScheduleEditor.ModRiskFactors.Workload.ToString)

    ' A positive count writes the lowercased increment label followed by the count, for example 2
    ' gives "<label> 2". Zero or a negative count writes the no-increment label.
    If DiveOutline.Outline.ScheduleEditor.AdditionalBottomTimeIncrements > 0 Then
      _Ws.Cell(_row, 16).SetValue(TS.IncrementDi.ToLower & " " & DiveOutline.Outline.ScheduleEditor.AdditionalBottomTimeIncrements.ToString)
    Else
      _Ws.Cell(_row, 16).SetValue(TS.NoIncrement)
    End If

    _Ws.Cell(_row, 17).SetValue(StringUtilities.TimeTS(DiveOutline.Outline.DiveStartedTime, True, My.Application.TimeFormat))
    _Ws.Cell(_row, 18).SetValue(StringUtilities.TimeDoubleTS(DiveOutline.Outline.TotalBottomTime))


    ' Converts the maximum pressure difference from bar to depth in the table family's unit,
    ' formats it to one decimal, then appends the unit text.
    _Ws.Cell(_row, 20).SetValue(DecoConversionUtilities.BarToDepth(DiveOutline.Outline.MaxWaterDeltaP, DiveOutline.Outline.DecoTableManager.FamilyDetail.DepthUnit).ToString("F1") & TS.Space & DiveOutline.Outline.DecoTableManager.FamilyDetail.DepthUnitStr)

    If DiveOutline.Outline.ScheduleEditor.ModRepetitive.IsRepetitiveActive Then
      _Ws.Cell(_row, 21).SetValue(DiveOutline.Outline.ScheduleEditor.ModRepetitive.LD_AdjustedGroup)
    Else
      _Ws.Cell(_row, 21).SetValue(TS.NoIncrement)
    End If

    ' Column 19 is filled here, after columns 20 and 21. Cells are addressed directly, so the
    ' write order does not affect the layout.
    If DiveOutline.Outline.SelectedDecoSchedule IsNot Nothing Then
      _Ws.Cell(_row, 19).SetValue(DiveOutline.Outline.SelectedDecoSchedule.TableDepth)
      _Ws.Cell(_row, 22).SetValue(DiveOutline.Outline.SelectedDecoSchedule.RepetitionGroup)
    Else
      _Ws.Cell(_row, 19).SetValue(TS.NoIncrement)
      _Ws.Cell(_row, 22).SetValue(TS.NoIncrement)
    End If

    ' The multi-level column reuses the in-deco and no-deco labels instead of having labels of its
    ' own.
    If DiveOutline.Outline.ScheduleEditor.MultiLevelDive_IsValid Then
        _Ws.Cell(_row, 23).SetValue(TS.InDeco)
    Else
        _Ws.Cell(_row, 23).SetValue(TS.NoDeco)
    End If


  End Sub

End Class
