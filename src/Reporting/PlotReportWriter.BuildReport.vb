Imports FENBEFEN
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class PlotReportWriter

#Region " Variable Declarations "

Friend Sub BuildReport(ByRef nPrograms As Integer, ByRef C1 As ReportTypes.CellRecord(), ByRef CA1 As PanelFrm)

_axisSettings = C1
_panelForm = CA1
                               
'First time around, drop into this code and prepare everything for a run.
ReportPrinter.InitializeRuler(_headerFormat.TitleRuler)
    
'Initialize parameters
ScatterPlotReport2.AllocateSummaryArrays(SessionConfig)
                   
' From here on, any runtime error jumps to ErrorTrap, which restores the cursor, shows the fatal
' error and resumes at ExitHere.
On Error GoTo ErrorTrap

Cursor.Current = Cursors.WaitCursor

'Change variable defaults
ReportSettings.RulerCounter = 0
                                
Call ReportPrinter.SetRulerSixTabStops( _
            _rulerSpecs(1), 2, 0.5, _
            1, 0, 0, 0, 0, 0, 0, 0, _
            0, 0, 0, 0, 0)
             
Call ValueTools.InitializeSectionNames(nPrograms, _sectionNames)

'Set bounding box column types in scatter dialog
ReDim SessionConfig.Factors(6)
' The first four dialog variables are required study columns and go into Factors(1) to Factors(4).
SessionConfig.[End] = 4
For _rowCursor = 1 To SessionConfig.[End]
  Call CellWriter.ReadVariables(_axisSettings(_rowCursor).Values(0), 0, 0, _variableCount, _factors)
  ' A zero width means the required variable was not selected, so the run stops with the message
  ' held in Prefix.
  If _variableCount = 0 Then
    SessionConfig.Prefix = StringTable.GetString(1124256)
    GoTo ShowMessage
  End If
  SessionConfig.Factors(_rowCursor) = _
    _factors(1).Clone
Next _rowCursor

'Optional Plotrow
Call CellWriter.ReadVariables(_axisSettings(5).Values(0), 0, 0, _variableCount, _factors)
' An optional plot row variable always takes slot 5 and raises End to 5.
If _variableCount > 0 Then
  SessionConfig.Precision = 5
  SessionConfig.Factors(SessionConfig.Precision) = _
    _factors(1).Clone
  SessionConfig.Factors(SessionConfig.Precision).Var.InternalType = Enums._InternalType.TextOrNumeric 'used overlap
  SessionConfig.[End] = SessionConfig.[End] + 1
End If

'Optional Plot by factor
Call CellWriter.ReadVariables(_axisSettings(6).Values(0), 0, 0, _variableCount, _factors)
If _variableCount > 0 Then
  _useFixedLayout = True 'used to be general_PLOTBY
  ' The plot-by factor goes in the next free slot, which is 5 without a plot row and 6 with one.
  ' Factors was sized to 6 so both fit.
  SessionConfig.Retries = SessionConfig.[End] + 1 'subtypeFACTOR
  SessionConfig.[End] = SessionConfig.Retries
  SessionConfig.Factors(SessionConfig.Retries) = _
    _factors(1).Clone
  SessionConfig.Factors(SessionConfig.Retries).Var.InternalType = Enums._InternalType.TextOrNumeric 'PLOTBYVARCOL
End If
SessionConfig.Threshold = MathHelper.ReadDouble(_axisSettings(12).Values(0))
SessionConfig.Scale = Abs(MathHelper.ReadDouble(_axisSettings(7).Values(0))) 'CIwidth
' Threshold / 2 splits the error rate over both tails, so 0.05 gives 0.025 per tail. Abs keeps the
' multiplier positive.
SessionConfig.Tolerance = Abs(NormalDistribution.ComputeNormalQuantile(SessionConfig.Threshold / 2))
' The title shows the confidence level as a percent, so a threshold of 0.05 gives 95.
SessionConfig.Title = StringTable.GetString(50054) & Format(100# * (1.0# - SessionConfig.Threshold), StringTable.GetString(896481)) & StringTable.GetString(29085) 'title1 $ = Confidence level
SessionConfig.Timeout = _axisSettings(21).Values(0) 'PctWTBRKCOL
SessionConfig.Width = _axisSettings(127).Values(0) 'PctWTcol
SessionConfig.Index = _axisSettings(87).Values(0) 'pctnwts
If SessionConfig.Index = 0 Then 'no weights
  SessionConfig.Note = StringTable.GetString(1124369)
Else 'weights
  SessionConfig.Note = StringTable.GetString(1124422)
End If
SessionConfig.Indices(1) = _axisSettings(9).Values(0) 'COLPLOT1
SessionConfig.Indices(2) = _axisSettings(10).Values(0) 'COLPLOT2
' Indices(3) and (4) are set only when a plot-by factor exists. Otherwise they keep their existing
' values, and the mode loop below still tests them.
If SessionConfig.Retries > 0 Then 'factor  PctWTCOL
  SessionConfig.Indices(3) = _axisSettings(14).Values(0) 'HistPLOT3
  SessionConfig.Indices(4) = _axisSettings(15).Values(0) 'HistPLOT4
End If
SessionConfig.Height = _axisSettings(16).Values(0) 'rotaterep
SessionConfig.Limit = _axisSettings(17).Values(0) 'rotatesym
SessionConfig.Offset = _axisSettings(13).Values(0) 'treenumplot
SessionConfig.Count = _axisSettings(44).Values(0) 'combinerows
SessionConfig.Depth = _axisSettings(83).Values(0) 'CompCont
SessionConfig.Group = 3 'start of seperate cardinal directions
SessionConfig.Sizes(1) = _axisSettings(18).Values(0) 'plot direction s/n
SessionConfig.Sizes(2) = _axisSettings(19).Values(0) 'plot direction e/w
SessionConfig.Sizes(3) = _axisSettings(20).Values(0) 'Switch direction
SessionConfig.Tags(1) = StringTable.GetString(237591) 'directions of plot
SessionConfig.Tags(2) = StringTable.GetString(1124477)
SessionConfig.Tags(3) = StringTable.GetString(1124498)
SessionConfig.Rows = _axisSettings(22).Values(0) 'CountWidth
' A dialog value of 1 becomes 0 and any other value becomes 2. FormatControlLabel then uses this
' to build the control labels.
If SessionConfig.Rows = 1 Then
  SessionConfig.Rows = 0 '1 and greater
Else
  SessionConfig.Rows = 2 'greater than 1
End If
SessionConfig.Path = ValueFormatter.GetFormat( _
     _axisSettings(84).Values(0), SessionConfig.Rows) 'colPlotControl1
SessionConfig.Format = ValueFormatter.GetFormat( _
     _axisSettings(85).Values(0), SessionConfig.Rows) 'colPlotControl2
SessionConfig.Pattern = ValueFormatter.GetFormat( _
     _axisSettings(86).Values(0), SessionConfig.Rows) 'colPlotControl3
SessionConfig.Labels(1) = SessionConfig.Pattern 'switch direction
SessionConfig.Labels(2) = SessionConfig.Pattern 'switch direction
SessionConfig.Labels(3) = SessionConfig.Format 'switch direction
'RichTextBox_Notes
With _panelForm
  NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(958050))
End With

Call ReportPrinter.ResetDocument(_headerFormat)

_sectionListIndex = 0   '// Help title set to 0 to show starting section in M8helpSList
Call ScatterPlotReport2.LoadStudyTable(SessionConfig, _sectionItems)
' LoadStudyTable reports missing study data through Prefix. A non-empty Prefix stops the run
' before any risks are computed.
If Len(SessionConfig.Prefix) > 0 Then GoTo ShowMessage
              
' The relative risks must exist before the summary tables are built from them.
Call ScatterPlotReport2.ComputeRelativeRisks(SessionConfig, _sectionItems)
Call ScatterPlotReport2.BuildSummaryTables(SessionConfig, _sectionItems)
                           
'Print out informations along bounding box.  Possible levels of print outs.
For _columnNumber = 1 To SessionConfig.Group
  ' Pass 1 is odds ratios, 2 is risk ratios and 3 is risk differences. Each has its own start and
  ' end string indexes.
  Select Case _columnNumber
  Case 1
    _forestPlotIndex = 71 'html string start
    _forestSpecIndex = 72 'html string end
    _forestSubType = Enums._ForestSubType.PropsOR
  Case 2
    _forestPlotIndex = 151 'html string start
    _forestSpecIndex = 152 'html string end
    _forestSubType = Enums._ForestSubType.PropsRR
  Case Else
    _forestPlotIndex = 153 'html string start
    _forestSpecIndex = 154 'html string end
    _forestSubType = Enums._ForestSubType.PropsRD
  End Select
  'If cardinal direction is selected, find requested percentage levels requested
  If SessionConfig.Sizes(_columnNumber) = 1 Then 'findpct
    _forestMode = 1      'percent levels Low,Medium, High, Reference, Highest, all
    ' Modes 1 to 4 each match Indices(1) to Indices(4). A mode's forest plot is written only when
    ' its index is 1.
    Do While _forestMode <= 4
      If SessionConfig.Indices(_forestMode) = 1 Then Call BuildForestPlot()
      _forestMode = _forestMode + 1
    Loop
  End If
Next _columnNumber

If SessionConfig.Count = 1 Then 'combine rows
  _scatterSpecIndex = 75 'combine row tables start
  _plotIndex = 76 'combine row tables end
  For _columnNumber = 1 To SessionConfig.Group
    If SessionConfig.Sizes(_columnNumber) = 1 Then Call BuildScatterPlotFromSE()
  Next _columnNumber
End If

If SessionConfig.Depth = 1 Then 'compare cont
  _scatterSpecIndex = 64
  _plotIndex = 65
  Call BuildScatterPlot()
End If

_headerFormat.Ptt.Title = StringTable.GetString(1128900)
If SessionConfig.Height <> 0 Then
  Call WriteSummaryTable()
  Call WriteConfidenceTable()
End If

If SessionConfig.Offset <> 0 Then 'plot number tables
  ' WriteRowsByColumnPooled reads _isPooledMode. It runs first with 0 and then with 1, so both
  ' tables come out in that order.
  _isPooledMode = 0
  Call WriteRowsByColumnPooled()
End If

If SessionConfig.Offset <> 0 Then 'plot number tables
  _isPooledMode = 1
  Call WriteRowsByColumnPooled()
End If

If SessionConfig.Offset <> 0 Then 'compare plots
  Call WriteRowsByColumn() 'final print out
End If

If SessionConfig.Limit <> 0 Then 'rotate sym
  For _columnNumber = 1 To SessionConfig.Group
    If SessionConfig.Sizes(_columnNumber) = 1 Then 'one cardinal direction found
      Call WriteLimitTable() 'print out for rotate sym
    End If
  Next _columnNumber
End If
                        
'make title ruler
_headerFormat.TitleRuler = _rulerSpecs(1)
' The tab stops must be applied to the header before WritePictureSection lays out the sections.
Call ReportPrinter.ApplyTabStops(_rulerSpecs(1), _headerFormat)
_headerFormat.FirstSectionTitle = 1
_headerFormat.PictureSizeFlag = 1
Call ReportPrinter.WritePictureSection(_metaFileIndex, _
  _sectionNames(2), 2, 2, 1, _metaFileNames, _
  _sectionListIndex, _sectionNames, _
  _rulerSpecs, _sectionLists, _headerFormat)
'make sure plots can be returned to the calling table
Call WriteScatterPlot()
' Section slots are reserved only after the last plot is written.
Call ReportPrinter.ReserveSectionSlots(0, _sectionListIndex, _
    _sectionLists, _sectionNames)
_panelForm.WriteProcSettingsReport(1, _headerFormat)
  
ExitHere:
' Both the normal end and ErrorTrap arrive here, so the page display is refreshed in both cases.
Call ReportPrinter.RefreshPageDisplay(True)
Cursor.Current = Cursors.Default
Exit Sub

ErrorTrap:
Cursor.Current = Cursors.Default
Call StringSplitter.ShowFatalError()
Resume ExitHere

ShowMessage:
' This path restores the cursor, shows Prefix and returns without refreshing the page display.
Cursor.Current = Cursors.Default
MsgBox(SessionConfig.Prefix)

End Sub

#End Region 'end sub main variables

End Class
End Namespace
