' Declares setting records for box plot rendering: a percentile-plot structure, a serializable
' histogram parameter record, and an enum with seven plot kinds. PTileStructure.SetDefaults is the
' only place shown that allocates Seg, so Seg stays Nothing until it runs. It passes the format
' source unread to each InitSeg call.
Imports FENBEFEN.Enums

Namespace Reporting
Partial Module BoxPlotRendering
#Region "Types"
   Partial Structure PTileStructure
      Implements ICloneable
      Dim Version As Integer
      Dim NumSegments As Integer
      Dim OutLine As LineType
      Dim PercentWidth As Integer
      Dim Seg() As PTileSegmentStructure
      ''' <summary>
      ''' SetDefaults never assigns this, so after defaulting it keeps the structure's zero value.
      ''' </summary>
      Dim ShowPercentilePlot As Integer
      ''' <summary>
      ''' Resets the scalar fields, sets a vertical black outline, and rebuilds the segment table
      ''' from scratch. Any earlier Seg contents are discarded.
      ''' </summary>
      Sub SetDefaults(ByVal d As _ObjectFormatSource)
         Version = 0
         NumSegments = 15
         PercentWidth = 100
         Call InitLine(_LineDirection.Vertical, Color.Black, OutLine)
         ' ReDim takes an upper bound, so NumSegments = 15 yields 16 slots, Seg(0) through
         ' Seg(15), and every slot is filled below.
         ReDim Seg(NumSegments)
         ' Seg(0) uses type None with zero sizes; from Seg(1) on, the fourth argument falls
         ' steadily from 100 to 2.
         Call InitSeg(Seg(0), 1, 0, 0, _PtileSegType.None, d, Color.White)
         Call InitSeg(Seg(1), 1, 25, 100, _PtileSegType.TriangleUp, d, Color.Blue)
         Call InitSeg(Seg(2), 0, 25, 98, _PtileSegType.Rectangle, d, Color.Purple)
         Call InitSeg(Seg(3), 0, 60, 95, _PtileSegType.Rectangle, d, Color.LimeGreen)
         Call InitSeg(Seg(4), 1, 65, 90, _PtileSegType.TrapezoidUp, d, Color.Green)
         Call InitSeg(Seg(5), 0, 70, 85, _PtileSegType.Rectangle, d, Color.Salmon)
         Call InitSeg(Seg(6), 1, 70, 75, _PtileSegType.Rectangle, d, Color.Red)
         Call InitSeg(Seg(7), 0, 70, 65, _PtileSegType.Rectangle, d, Color.Orange)
         Call InitSeg(Seg(8), 1, 100, 55, _PtileSegType.Diamond, d, Color.Yellow)
         Call InitSeg(Seg(9), 1, 70, 45, _PtileSegType.Rectangle, d, Color.Red)
         Call InitSeg(Seg(10), 0, 70, 35, _PtileSegType.Rectangle, d, Color.Red)
         Call InitSeg(Seg(11), 1, 65, 25, _PtileSegType.TrapezoidDown, d, Color.Green)
         Call InitSeg(Seg(12), 0, 50, 15, _PtileSegType.Rectangle, d, Color.Green)
         Call InitSeg(Seg(13), 1, 25, 10, _PtileSegType.TriangleDown, d, Color.Blue)
         Call InitSeg(Seg(14), 0, 25, 5, _PtileSegType.Rectangle, d, Color.Purple)
         Call InitSeg(Seg(15), 0, 35, 2, _PtileSegType.Rectangle, d, Color.Blue)
      End Sub
   End Structure
   <Serializable>
    Structure HistoParmsStructure
      Dim Version As Integer
      Dim Active As Integer
      ''' <summary>
      ''' Integer count; the related min, max and interval bounds are kept as strings.
      ''' </summary>
      Dim BinCountIn As Integer 'No of bins
      Dim BinNumMaxStr As String
      Dim BinNumMinStr As String
      Dim BinIntMinStr As String
      Dim BinType As Integer
      Dim BinUnitIn As Double   'used if bin unit is entered
      Dim BinUnitType As Integer 'If =0 find else user entered
      Dim CumulativeScale As Integer
      Dim InteriorLines As Integer
      Dim MaxUniques As Integer
      Dim PercentWidth As Integer
      Dim ShowBorder As Integer
      Dim ShowFill As Integer
      Dim ShowHisto As Integer
      Dim Border As LineType
      Dim Fill As FillGroupsStructure
   End Structure
   Friend Enum PlotKind As Integer
      First = 0
      Second = 1
      Third = 2
      Fourth = 3
      Fifth = 4
      Sixth = 5
      Seventh = 6
   End Enum
#End Region
End Module
End Namespace
