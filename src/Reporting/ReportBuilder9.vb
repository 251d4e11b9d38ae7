' Declares the state of a report builder: many scalar settings, one- and two-dimensional data
' arrays, section and factor tables, a reference to the parent panel, and a ruler table. The
' class's methods share this state instead of passing it between them. Only the fixed-size arrays
' are allocated at construction. All other fields start at the language defaults: 0 for numbers
' and Nothing for strings and unsized arrays. The one method, InitializeRulers, hands the whole
' ruler array and its upper bound to ReportPrinter.SetStandardRulers. Option Strict Off lets the
' Object-typed fields be used through late binding.
Option Strict Off
Option Explicit On
Imports RENLEVO1.cGeneral
Imports RENLEVO1.cStrings
Imports RENLEVO1.clsUtility
Imports RENLEVO1.Reports
Imports Interprocess = RENLEVO1.cWinForms

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9

    'Constants used for Tabs
    Private Real01 As Double
    ''' <summary>
    ''' Like Real01 above, none of these fields has an initializer, so each reads as 0 until a
    ''' method assigns it.
    ''' </summary>
    Private Real02 As Double
    Private Real03 As Double
    Private Real04 As Double
    Private Real05 As Double
    Private Real06 As Double
    Private Real07 As Double
    Private Real08 As Double
    Private Real09 As Double

    ''' <summary>
    ''' String fields such as this start as Nothing, so calling a member on one before it is
    ''' assigned throws a NullReferenceException.
    ''' </summary>
    Private Text01 As String
    Private Number01 As Integer
    Private Number02 As Integer
    Private Number03 As Integer
    Private Number04 As Integer
    Private Number05 As Integer
    Private Number06 As Integer
    Private Number07 As Integer
    Private Number08 As Integer
    Private Number09 As Integer
    Private Number10 As Integer
    Private Number11 As Integer
    Private Text02 As String
    Private Number12 As Integer
    Private Number13 As Integer
    Private Number14 As Integer
    Private Number15 As Integer
    Private Number16 As Integer
    Private Number17 As Integer
    Private Number18 As Integer
    Private Text03 As String
    Private Number19 As Integer
    Private Text04 As String
    Private Number20 As Integer
    Private Number21 As Integer
    Private Text05 As String
    Private Number22 As Integer
    Private Number23 As Integer

    'NEW PLOTS in Version 7
    Private Real10 As Double
    Private _cellValue As Double
    ''' <summary>
    ''' Short holds only -32768 through 32767. Even with Option Strict Off, an implicit conversion
    ''' from a larger Integer or Double value throws an OverflowException at run time instead of
    ''' wrapping.
    ''' </summary>
    Private Code01 As Short
    Private Text06 As String
    Private Real12 As Double
    Private Text07 As String
    Private Number24 As Integer
    Private Number25 As Integer
    Private Number26 As Integer
    Private Text08 As String
    Private Number27 As Integer
    Private Number28 As Integer
    Private Text09 As String
    Private Number29 As Integer
    Private Number30 As Integer
    Private Number31 As Integer
    Private Number32 As Integer
    Private Number33 As Integer
    Private Number34 As Integer
    Private _totalCells As Integer
    Private Number36 As Integer
    Private Number37 As Integer
    Private Number38 As Integer
    Private Number39 As Integer
    Private Number40 As Integer
    Private Number41 As Integer
    Private Number42 As Integer
    Private Number43 As Integer
    Private Number44 As Integer

    'For Ruler Dimensions
    Private Real13 As Double
    Private Real14 As Double
    Private Real15 As Double
    Private Real16 As Double
    Private Real17 As Double
    Private Real18 As Double
    Private Real19 As Double
    Private Real20 As Double
    Private Real21 As Double
    Private Real22 As Double
    Private Real23 As Double
    Private Real24 As Double
    Private Real25 As Double
    Private Real26 As Double
    ''' <summary>
    ''' Integer fields hold -2147483648 through 2147483647, and arithmetic that leaves that range
    ''' raises an OverflowException.
    ''' </summary>
    Private Number45 As Integer
    Private Number46 As Integer
    Private Number47 As Integer
    Private Number48 As Integer
    Private Number49 As Integer
    Private Number50 As Integer
    Private Number51 As Integer
    Private Number52 As Integer
    Private Number53 As Integer

    'For Histogram
    Private Real27 As Double
    ''' <summary>
    ''' These fields start at 0.0 like the other Double fields.
    ''' </summary>
    Private Real28 As Double
    Private Number54 As Integer
    Private Number55 As Integer
    Private Number56 As Integer
    Private Number57 As Integer
    Private Number58 As Integer
    Private Real29 As Double
    Private Number59 As Integer
    Private Number60 As Integer
    Private Number61 As Integer
    Private Number62 As Integer
    Private Number63 As Integer
    Private Number64 As Integer
    Private Number65 As Integer
    Private Number66 As Integer
    Private Number67 As Integer
    Private Number68 As Integer
    Private Number69 As Integer
    Private Number70 As Integer

    Private Text10 As String
    Private Number71 As Integer
    Private Number72 As Integer
    Private Number73 As Integer
    Private Number74 As Integer
    Private Number75 As Integer
    Private Number76 As Integer
    Private Number77 As Integer
    Private Number78 As Integer
    Private Number79 As Integer
    Private Number80 As Integer
    Private Number81 As Integer
    Private Number82 As Integer
    Private Number83 As Integer
    Private Number84 As Integer
    Private Number85 As Integer
    Private Text11 As String
    Private Text12 As String
    Private Number86 As Integer
    Private Number87 As Integer

    'for Q-Q Plot Options
    Private Number88 As Integer
    Private Number89 As Integer
    Private Text13 As String
    Private Real30 As Double
    Private Number90 As Integer
    Private Number91 As Integer
    Private _rowCount As Integer
    Private Number93 As Integer
    Private Number94 As Integer
    Private Number95 As Integer
    Private Number96 As Integer
    Private Number97 As Integer
    Private Number98 As Integer
    Private Number99 As Integer
    Private Number100 As Integer
    Private IntegerValue101 As Integer
    Private Number102 As Integer

    'for QuadPlot

    Private Number103 As Integer
    'for 3D Options
    Private Number104 As Integer
    ''' <summary>
    ''' Numeric fields in this group start at 0 and strings at Nothing, the same as every other
    ''' scalar field here.
    ''' </summary>
    Private Number105 As Integer
    Private Text14 As String

    Private Number106 As Integer
    Private Text15 As String
    Private Number107 As Integer
    Private Number108 As Integer
    Private Text16 As String
    Private _baseName As String
    Private Text18 As String

    'for Profile Options
    Private Number109 As Integer
    Private Number110 As Integer
    Private Number111 As Integer
    Private Number112 As Integer
    Private Real31 As Double

    'For Slopes Added in Version 4.0.1
    Private Number113 As Integer
    Private Real32 As Double
    Private Real33 As Double


    'Additional Added Variables
    Private Number114 As Integer
    Private Real34 As Double
    Private Real35 As Double


    Private Number115 As Integer


    'Added in ver 12.0.2 to handle histogram input
    Private Text19 As String
    Private Number116 As Integer


    '--------------------------------------------
    'Variables describing reports
    '--------------------------------------------
    Private CurrentHeight As ReportTypes.HeType


    'Used to do an extra command
    Private Payload01 As Object

    'Variables describing sections
    Private SectionLists(1) As ReportTypes.SectionListType

    ''' <summary>
    ''' At class level, Dim declares a Private field. The array has no bounds, so it stays Nothing
    ''' until a ReDim, and indexing it or calling UBound on it before then throws.
    ''' </summary>
    Dim ValueItems() As DataTypes.ValueType

    ''' <summary>
    ''' Arrays declared with empty parentheses are not allocated. Each one needs a ReDim before its
    ''' first element is read or written.
    ''' </summary>
    Private Indices01() As Integer
    Private Matrix01(,) As Double
    Private CurrentItem As Factors.AnalysisModel
    Private Labels01() As String
    Private Samples01() As Double
    Private Samples02() As Double
    Private Samples03() As Double
    Private Labels02() As String
    Private Payload02 As Object
    Private Samples04() As Double
    Private Payloads02() As Object
    Private Payloads03() As Object
    Private Indices02() As Integer
    Private Labels03() As String
    Private Labels04() As String
    Private Indices03() As Integer
    Private Indices04() As Integer
    Private Factors01() As Factors.FactorType
    ''' <summary>
    ''' Declared with upper bound 11, this array has 12 elements, indexed 0 through 11. It is
    ''' allocated when the object is built, and each element starts at its type's default value.
    ''' </summary>
    Private _factors(11) As Factors.FactorType
    ''' <summary>
    ''' Upper bound 2 gives three elements, indexed 0 through 2.
    ''' </summary>
    Private Factors03(2) As Factors.FactorType
    ''' <summary>
    ''' This is a two-dimensional array with no bounds. A ReDim must give it both dimensions, and
    ''' ReDim Preserve can later change only the last one.
    ''' </summary>
    Private _labels(,) As String
    Private _dimensions() As Integer
    Private Indices06() As Integer
    Private Indices07() As Integer
    Private Indices08() As Integer
    Private Indices09() As Integer
    Private Indices10() As Integer
    Private Indices11() As Integer
    Private Indices12() As Integer
    Private Indices13() As Integer
    Private Samples05() As Double
    Private _values(,) As Double
    ''' <summary>
    ''' The elements are typed Object, so member calls on them are resolved at run time. A missing
    ''' member fails only when that line executes.
    ''' </summary>
    Private _cells() As Object
    Private Indices14() As Integer
    Private Indices15() As Integer
    Private Grid02(,) As String
    Private Grid03(,) As Integer
    Private Indices16() As Integer
    Private Indices17() As Integer
    Private Indices18() As Integer
    Private Indices19() As Integer
    Private Grid04(,) As Object
    Private Labels05() As String
    Private Grid05(,) As Object
    Private Payloads05() As Object
    Private Payloads06() As Object
    Private Samples06() As Double
    Private Indices20() As Integer
    Private Samples07() As Double
    Private Labels06() As String
    ''' <summary>
    ''' Upper bound 12 gives 13 rulers, indexed 0 through 12. InitializeRulers passes 12 along with
    ''' this array, so a change to one bound should be matched in the other.
    ''' </summary>
    Private Rulers(12) As ReportTypes.RulerType
    Private Number117 As Integer
    Private Number118 As Integer
    ''' <summary>
    ''' Each of these seven arrays has exactly one element at index 0, already allocated and holding
    ''' Nothing. Growing one needs ReDim Preserve to keep that first entry.
    ''' </summary>
    Private Labels07(0) As String
    Private Labels08(0) As String
    Private Labels09(0) As String
    Private Labels10(0) As String
    Private Labels11(0) As String
    Private Labels12(0) As String
    Private Labels13(0) As String
    ''' <summary>
    ''' This array has no bounds, so it stays Nothing until it is sized.
    ''' </summary>
    Private Entries() As ReportTypes.CellRecord


    ''' <summary>
    ''' Until assigned, this field is Nothing, and any call on the panel before then throws.
    ''' </summary>
    Private _panel As FENBEFEN.PanelFrm 'The parent form for the generated output

    'DATA VARIABLES
    Private Samples08() As Double
    Private Samples09() As Double
    Private Samples10() As Double
    Private Samples11() As Double
    Private Samples12() As Double
    Private Samples13() As Double
    Private Samples14() As Double
    Private Indices21() As Integer
    ''' <summary>
    ''' These matrices are unallocated two-dimensional arrays. Reading a dimension with
    ''' UBound(array, 2) works only after a ReDim.
    ''' </summary>
    Private Matrix03(,) As Double
    Private Matrix04(,) As Double
    Private Matrix05(,) As Double
    Private Samples15() As Double
    Private Indices22() As Integer
    Private Payloads07() As Object
    Private Payloads08() As Object
    Private Grid06(,) As Integer


    'Group variables
    Private Number119 As Integer 'The total number of rows defined
    Private Number120 As Integer 'The index of the current row.  A row may contain many values.

    Private Number121 As Integer 'The total number of values defined
    ''' <summary>
    ''' This index and the count above are separate fields, so nothing here keeps the index below
    ''' the count.
    ''' </summary>
    Private Number122 As Integer 'The index of the current value.

    'Summary variables
    Private Number123 As Integer 'frequency of currently in memory

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ' Passes the ruler array together with 12, its declared upper bound, so the call has the
        ' full index range 0 through 12 to work over.
        ReportPrinter.SetStandardRulers(Rulers, 12)
    End Sub

    End Class
End Namespace
