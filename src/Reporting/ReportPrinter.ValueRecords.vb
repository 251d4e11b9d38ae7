' Gives the ReportPrinter module fixed-length entry points that take one row of cells as separate
' positional arguments and pack them into parallel arrays for the array-based writers. Each row
' overload copies value N and its paired format, kind, color or style into slot N of 1-based
' arrays, leaving slot 0 at its default. It then hands those arrays and the header to one writer:
' WriteColoredRows, WriteBoldRows, WriteFormattedLines or WriteSummaryLine. The WriteValueRecord
' overloads come in pairs for 12 to 15 cells, and the type of each pair's second argument
' (CellKind or Integer) decides which writer gets the row. The module also forwards EMF image
' export to the editor host and offers two shorter WritePictureSection forms that fill the full
' form's extra text arguments with empty strings.
Namespace Reporting
Partial Module ReportPrinter

    ''' <summary>
    ''' Takes eleven cells as value, format and color triples and passes them to WriteColoredRows as
    ''' three parallel arrays. Cell N of the row is argument group N, so reordering whole groups in
    ''' a call moves values and their formatting together. Misplacing only one color argument
    ''' recolors a single cell.
    ''' </summary>
    Public Sub WriteColoredValues(ByVal value1 As Object, ByVal format1 As Integer, ByVal color1 As System.Drawing.Color, ByVal value2 As Object, ByVal format2 As Integer, ByVal color2 As System.Drawing.Color, ByVal value3 As Object, ByVal format3 As Integer, ByVal color3 As System.Drawing.Color, ByVal value4 As Object, ByVal format4 As Integer, ByVal color4 As System.Drawing.Color, ByVal value5 As Object, ByVal format5 As Integer, ByVal color5 As System.Drawing.Color, ByVal value6 As Object, ByVal format6 As Integer, ByVal color6 As System.Drawing.Color, ByVal value7 As Object, ByVal format7 As Integer, ByVal color7 As System.Drawing.Color, ByVal value8 As Object, ByVal format8 As Integer, ByVal color8 As System.Drawing.Color, ByVal value9 As Object, ByVal format9 As Integer, ByVal color9 As System.Drawing.Color, ByVal value10 As Object, ByVal format10 As Integer, ByVal color10 As System.Drawing.Color, ByVal value11 As Object, ByVal format11 As Integer, ByVal color11 As System.Drawing.Color, ByVal header As ReportTypes.HeType)
        ' Declaring values(11) gives indices 0 through 11, which is twelve slots. The copies below
        ' fill slots 1 through 11, so value1 lands in values(1) and values(0) stays Nothing;
        ' WriteColoredRows therefore receives 1-based data with an unused first slot.
        Dim values(11) As Object
        values(1) = value1
        values(2) = value2
        values(3) = value3
        values(4) = value4
        values(5) = value5
        values(6) = value6
        values(7) = value7
        values(8) = value8
        values(9) = value9
        values(10) = value10
        values(11) = value11
        ' Sized like values, so all three arrays share the upper bound 11 and an index taken from
        ' one is valid in the others. Slot 0 of colors and formats keeps the default Color and 0.
        Dim colors(11) As System.Drawing.Color
        Dim formats(11) As Integer
        formats(1) = format1
        formats(2) = format2
        formats(3) = format3
        formats(4) = format4
        formats(5) = format5
        formats(6) = format6
        formats(7) = format7
        formats(8) = format8
        formats(9) = format9
        formats(10) = format10
        formats(11) = format11
        colors(1) = color1
        colors(2) = color2
        colors(3) = color3
        colors(4) = color4
        colors(5) = color5
        colors(6) = color6
        colors(7) = color7
        colors(8) = color8
        colors(9) = color9
        colors(10) = color10
        colors(11) = color11
        ' The header is passed on unchanged, and this method does nothing beyond the packing
        ' above, so every rendering rule lives in WriteColoredRows.
        WriteColoredRows(values, formats, colors, header)
    End Sub

    ''' <summary>
    ''' Uses the same packing as WriteColoredValues but for ten cells. Each cell carries an Integer
    ''' style in place of a color, and the arrays go to WriteBoldRows instead.
    ''' </summary>
    Public Sub WriteIntValues(ByVal value1 As Object, ByVal format1 As Integer, ByVal style1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal style2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal style3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal style4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal style5 As Integer, ByVal value6 As Object, ByVal format6 As Integer, ByVal style6 As Integer, ByVal value7 As Object, ByVal format7 As Integer, ByVal style7 As Integer, ByVal value8 As Object, ByVal format8 As Integer, ByVal style8 As Integer, ByVal value9 As Object, ByVal format9 As Integer, ByVal style9 As Integer, ByVal value10 As Object, ByVal format10 As Integer, ByVal style10 As Integer, ByVal header As ReportTypes.HeType)
        Dim values(10) As Object
        values(1) = value1
        values(2) = value2
        values(3) = value3
        values(4) = value4
        values(5) = value5
        values(6) = value6
        values(7) = value7
        values(8) = value8
        values(9) = value9
        values(10) = value10
        ' Like values, styles and formats run from 0 to 10. For example, style7 ends up in
        ' styles(7) beside formats(7) and values(7), and slot 0 of each array stays 0 or Nothing.
        Dim styles(10) As Integer
        Dim formats(10) As Integer
        formats(1) = format1
        formats(2) = format2
        formats(3) = format3
        formats(4) = format4
        formats(5) = format5
        formats(6) = format6
        formats(7) = format7
        formats(8) = format8
        formats(9) = format9
        formats(10) = format10
        styles(1) = style1
        styles(2) = style2
        styles(3) = style3
        styles(4) = style4
        styles(5) = style5
        styles(6) = style6
        styles(7) = style7
        styles(8) = style8
        styles(9) = style9
        styles(10) = style10
        ' WriteBoldRows receives the arrays in the order values, formats, styles. Because formats
        ' and styles are both Integer arrays, swapping them here would still compile and would
        ' silently hand styles in as formats.
        WriteBoldRows(values, formats, styles, header)
    End Sub

    ''' <summary>
    ''' Twelve-cell record in which each cell carries a CellKind. This overload and the
    ''' Integer-format overload of the same length differ only in the type of every second argument.
    ''' A call made wholly with CellKind members binds here, because CellKind widens to Integer and
    ''' the exact enum match is the more specific candidate.
    ''' </summary>
    Public Sub WriteValueRecord(ByVal value1 As Object, ByVal kind1 As ReportTypes.CellKind, ByVal value2 As Object, ByVal kind2 As ReportTypes.CellKind, ByVal value3 As Object, ByVal kind3 As ReportTypes.CellKind, ByVal value4 As Object, ByVal kind4 As ReportTypes.CellKind, ByVal value5 As Object, ByVal kind5 As ReportTypes.CellKind, ByVal value6 As Object, ByVal kind6 As ReportTypes.CellKind, ByVal value7 As Object, ByVal kind7 As ReportTypes.CellKind, ByVal value8 As Object, ByVal kind8 As ReportTypes.CellKind, ByVal value9 As Object, ByVal kind9 As ReportTypes.CellKind, ByVal value10 As Object, ByVal kind10 As ReportTypes.CellKind, ByVal value11 As Object, ByVal kind11 As ReportTypes.CellKind, ByVal value12 As Object, ByVal kind12 As ReportTypes.CellKind, ByVal header As ReportTypes.HeType)
        Dim values(12) As Object
        values(1) = value1
        values(2) = value2
        values(3) = value3
        values(4) = value4
        values(5) = value5
        values(6) = value6
        values(7) = value7
        values(8) = value8
        values(9) = value9
        values(10) = value10
        values(11) = value11
        values(12) = value12
        ' kinds(0) is not set here, so it keeps the CellKind default, which is the member whose
        ' underlying value is 0.
        Dim kinds(12) As ReportTypes.CellKind
        kinds(1) = kind1
        kinds(2) = kind2
        kinds(3) = kind3
        kinds(4) = kind4
        kinds(5) = kind5
        kinds(6) = kind6
        kinds(7) = kind7
        kinds(8) = kind8
        kinds(9) = kind9
        kinds(10) = kind10
        kinds(11) = kind11
        kinds(12) = kind12
        ' WriteFormattedLines is the target of every CellKind overload in this module, so it
        ' receives arrays whose upper bound ranges from 12 to 15 depending on the overload.
        WriteFormattedLines(values, kinds, header)
    End Sub

    ''' <summary>
    ''' Twelve-cell record with Integer format codes. An Integer literal or variable in any format
    ''' slot means the CellKind overload could be used only through a narrowing conversion, so such
    ''' calls bind here.
    ''' </summary>
    Public Sub WriteValueRecord(ByVal value1 As Object, ByVal format1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal value6 As Object, ByVal format6 As Integer, ByVal value7 As Object, ByVal format7 As Integer, ByVal value8 As Object, ByVal format8 As Integer, ByVal value9 As Object, ByVal format9 As Integer, ByVal value10 As Object, ByVal format10 As Integer, ByVal value11 As Object, ByVal format11 As Integer, ByVal value12 As Object, ByVal format12 As Integer, ByVal header As ReportTypes.HeType)
        Dim values(12) As Object
        values(1) = value1
        values(2) = value2
        values(3) = value3
        values(4) = value4
        values(5) = value5
        values(6) = value6
        values(7) = value7
        values(8) = value8
        values(9) = value9
        values(10) = value10
        values(11) = value11
        values(12) = value12
        Dim formats(12) As Integer
        formats(1) = format1
        formats(2) = format2
        formats(3) = format3
        formats(4) = format4
        formats(5) = format5
        formats(6) = format6
        formats(7) = format7
        formats(8) = format8
        formats(9) = format9
        formats(10) = format10
        formats(11) = format11
        formats(12) = format12
        ' WriteSummaryLine is the single target of all four Integer-format overloads, and it gets
        ' arrays with upper bounds of 12, 13, 14 or 15.
        WriteSummaryLine(values, formats, header)
    End Sub

    ''' <summary>
    ''' Thirteen-cell CellKind form. It matches the twelve-cell one except for value13 and kind13,
    ''' which fill index 13 of each array.
    ''' </summary>
    Public Sub WriteValueRecord(ByVal value1 As Object, ByVal kind1 As ReportTypes.CellKind, ByVal value2 As Object, ByVal kind2 As ReportTypes.CellKind, ByVal value3 As Object, ByVal kind3 As ReportTypes.CellKind, ByVal value4 As Object, ByVal kind4 As ReportTypes.CellKind, ByVal value5 As Object, ByVal kind5 As ReportTypes.CellKind, ByVal value6 As Object, ByVal kind6 As ReportTypes.CellKind, ByVal value7 As Object, ByVal kind7 As ReportTypes.CellKind, ByVal value8 As Object, ByVal kind8 As ReportTypes.CellKind, ByVal value9 As Object, ByVal kind9 As ReportTypes.CellKind, ByVal value10 As Object, ByVal kind10 As ReportTypes.CellKind, ByVal value11 As Object, ByVal kind11 As ReportTypes.CellKind, ByVal value12 As Object, ByVal kind12 As ReportTypes.CellKind, ByVal value13 As Object, ByVal kind13 As ReportTypes.CellKind, ByVal header As ReportTypes.HeType)
        Dim values(13) As Object
        values(1) = value1
        values(2) = value2
        values(3) = value3
        values(4) = value4
        values(5) = value5
        values(6) = value6
        values(7) = value7
        values(8) = value8
        values(9) = value9
        values(10) = value10
        values(11) = value11
        values(12) = value12
        values(13) = value13
        Dim kinds(13) As ReportTypes.CellKind
        kinds(1) = kind1
        kinds(2) = kind2
        kinds(3) = kind3
        kinds(4) = kind4
        kinds(5) = kind5
        kinds(6) = kind6
        kinds(7) = kind7
        kinds(8) = kind8
        kinds(9) = kind9
        kinds(10) = kind10
        kinds(11) = kind11
        kinds(12) = kind12
        kinds(13) = kind13
        WriteFormattedLines(values, kinds, header)
    End Sub

    ''' <summary>
    ''' Thirteen-cell Integer-format form that feeds WriteSummaryLine. format13 goes to formats(13)
    ''' and value13 to values(13), giving both arrays an upper bound of 13.
    ''' </summary>
    Public Sub WriteValueRecord(ByVal value1 As Object, ByVal format1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal value6 As Object, ByVal format6 As Integer, ByVal value7 As Object, ByVal format7 As Integer, ByVal value8 As Object, ByVal format8 As Integer, ByVal value9 As Object, ByVal format9 As Integer, ByVal value10 As Object, ByVal format10 As Integer, ByVal value11 As Object, ByVal format11 As Integer, ByVal value12 As Object, ByVal format12 As Integer, ByVal value13 As Object, ByVal format13 As Integer, ByVal header As ReportTypes.HeType)
        Dim values(13) As Object
        values(1) = value1
        values(2) = value2
        values(3) = value3
        values(4) = value4
        values(5) = value5
        values(6) = value6
        values(7) = value7
        values(8) = value8
        values(9) = value9
        values(10) = value10
        values(11) = value11
        values(12) = value12
        values(13) = value13
        Dim formats(13) As Integer
        formats(1) = format1
        formats(2) = format2
        formats(3) = format3
        formats(4) = format4
        formats(5) = format5
        formats(6) = format6
        formats(7) = format7
        formats(8) = format8
        formats(9) = format9
        formats(10) = format10
        formats(11) = format11
        formats(12) = format12
        formats(13) = format13
        WriteSummaryLine(values, formats, header)
    End Sub

    ''' <summary>
    ''' Fourteen-cell CellKind form. No parameter is Optional, so each call must supply all fourteen
    ''' value and kind pairs plus the header; a row with a different cell count needs the overload
    ''' of that count.
    ''' </summary>
    Public Sub WriteValueRecord(ByVal value1 As Object, ByVal kind1 As ReportTypes.CellKind, ByVal value2 As Object, ByVal kind2 As ReportTypes.CellKind, ByVal value3 As Object, ByVal kind3 As ReportTypes.CellKind, ByVal value4 As Object, ByVal kind4 As ReportTypes.CellKind, ByVal value5 As Object, ByVal kind5 As ReportTypes.CellKind, ByVal value6 As Object, ByVal kind6 As ReportTypes.CellKind, ByVal value7 As Object, ByVal kind7 As ReportTypes.CellKind, ByVal value8 As Object, ByVal kind8 As ReportTypes.CellKind, ByVal value9 As Object, ByVal kind9 As ReportTypes.CellKind, ByVal value10 As Object, ByVal kind10 As ReportTypes.CellKind, ByVal value11 As Object, ByVal kind11 As ReportTypes.CellKind, ByVal value12 As Object, ByVal kind12 As ReportTypes.CellKind, ByVal value13 As Object, ByVal kind13 As ReportTypes.CellKind, ByVal value14 As Object, ByVal kind14 As ReportTypes.CellKind, ByVal header As ReportTypes.HeType)
        Dim values(14) As Object
        values(1) = value1
        values(2) = value2
        values(3) = value3
        values(4) = value4
        values(5) = value5
        values(6) = value6
        values(7) = value7
        values(8) = value8
        values(9) = value9
        values(10) = value10
        values(11) = value11
        values(12) = value12
        values(13) = value13
        values(14) = value14
        Dim kinds(14) As ReportTypes.CellKind
        kinds(1) = kind1
        kinds(2) = kind2
        kinds(3) = kind3
        kinds(4) = kind4
        kinds(5) = kind5
        kinds(6) = kind6
        kinds(7) = kind7
        kinds(8) = kind8
        kinds(9) = kind9
        kinds(10) = kind10
        kinds(11) = kind11
        kinds(12) = kind12
        kinds(13) = kind13
        kinds(14) = kind14
        WriteFormattedLines(values, kinds, header)
    End Sub

    ''' <summary>
    ''' Fourteen-cell Integer-format form. The format arguments map one to one onto formats(1)
    ''' through formats(14) and are copied as given, with no range check before WriteSummaryLine
    ''' sees them.
    ''' </summary>
    Public Sub WriteValueRecord(ByVal value1 As Object, ByVal format1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal value6 As Object, ByVal format6 As Integer, ByVal value7 As Object, ByVal format7 As Integer, ByVal value8 As Object, ByVal format8 As Integer, ByVal value9 As Object, ByVal format9 As Integer, ByVal value10 As Object, ByVal format10 As Integer, ByVal value11 As Object, ByVal format11 As Integer, ByVal value12 As Object, ByVal format12 As Integer, ByVal value13 As Object, ByVal format13 As Integer, ByVal value14 As Object, ByVal format14 As Integer, ByVal header As ReportTypes.HeType)
        Dim values(14) As Object
        values(1) = value1
        values(2) = value2
        values(3) = value3
        values(4) = value4
        values(5) = value5
        values(6) = value6
        values(7) = value7
        values(8) = value8
        values(9) = value9
        values(10) = value10
        values(11) = value11
        values(12) = value12
        values(13) = value13
        values(14) = value14
        Dim formats(14) As Integer
        formats(1) = format1
        formats(2) = format2
        formats(3) = format3
        formats(4) = format4
        formats(5) = format5
        formats(6) = format6
        formats(7) = format7
        formats(8) = format8
        formats(9) = format9
        formats(10) = format10
        formats(11) = format11
        formats(12) = format12
        formats(13) = format13
        formats(14) = format14
        WriteSummaryLine(values, formats, header)
    End Sub

    ''' <summary>
    ''' Fifteen-cell CellKind form, the longest record this module offers to WriteFormattedLines.
    ''' Both arrays get an upper bound of 15.
    ''' </summary>
    Public Sub WriteValueRecord(ByVal value1 As Object, ByVal kind1 As ReportTypes.CellKind, ByVal value2 As Object, ByVal kind2 As ReportTypes.CellKind, ByVal value3 As Object, ByVal kind3 As ReportTypes.CellKind, ByVal value4 As Object, ByVal kind4 As ReportTypes.CellKind, ByVal value5 As Object, ByVal kind5 As ReportTypes.CellKind, ByVal value6 As Object, ByVal kind6 As ReportTypes.CellKind, ByVal value7 As Object, ByVal kind7 As ReportTypes.CellKind, ByVal value8 As Object, ByVal kind8 As ReportTypes.CellKind, ByVal value9 As Object, ByVal kind9 As ReportTypes.CellKind, ByVal value10 As Object, ByVal kind10 As ReportTypes.CellKind, ByVal value11 As Object, ByVal kind11 As ReportTypes.CellKind, ByVal value12 As Object, ByVal kind12 As ReportTypes.CellKind, ByVal value13 As Object, ByVal kind13 As ReportTypes.CellKind, ByVal value14 As Object, ByVal kind14 As ReportTypes.CellKind, ByVal value15 As Object, ByVal kind15 As ReportTypes.CellKind, ByVal header As ReportTypes.HeType)
        Dim values(15) As Object
        values(1) = value1
        values(2) = value2
        values(3) = value3
        values(4) = value4
        values(5) = value5
        values(6) = value6
        values(7) = value7
        values(8) = value8
        values(9) = value9
        values(10) = value10
        values(11) = value11
        values(12) = value12
        values(13) = value13
        values(14) = value14
        values(15) = value15
        Dim kinds(15) As ReportTypes.CellKind
        kinds(1) = kind1
        kinds(2) = kind2
        kinds(3) = kind3
        kinds(4) = kind4
        kinds(5) = kind5
        kinds(6) = kind6
        kinds(7) = kind7
        kinds(8) = kind8
        kinds(9) = kind9
        kinds(10) = kind10
        kinds(11) = kind11
        kinds(12) = kind12
        kinds(13) = kind13
        kinds(14) = kind14
        kinds(15) = kind15
        WriteFormattedLines(values, kinds, header)
    End Sub

    ''' <summary>
    ''' Fifteen-cell Integer-format form and the widest input to WriteSummaryLine. values(15) and
    ''' formats(15) each hold sixteen elements, with slot 0 unused.
    ''' </summary>
    Public Sub WriteValueRecord(ByVal value1 As Object, ByVal format1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal value6 As Object, ByVal format6 As Integer, ByVal value7 As Object, ByVal format7 As Integer, ByVal value8 As Object, ByVal format8 As Integer, ByVal value9 As Object, ByVal format9 As Integer, ByVal value10 As Object, ByVal format10 As Integer, ByVal value11 As Object, ByVal format11 As Integer, ByVal value12 As Object, ByVal format12 As Integer, ByVal value13 As Object, ByVal format13 As Integer, ByVal value14 As Object, ByVal format14 As Integer, ByVal value15 As Object, ByVal format15 As Integer, ByVal header As ReportTypes.HeType)
        Dim values(15) As Object
        values(1) = value1
        values(2) = value2
        values(3) = value3
        values(4) = value4
        values(5) = value5
        values(6) = value6
        values(7) = value7
        values(8) = value8
        values(9) = value9
        values(10) = value10
        values(11) = value11
        values(12) = value12
        values(13) = value13
        values(14) = value14
        values(15) = value15
        Dim formats(15) As Integer
        formats(1) = format1
        formats(2) = format2
        formats(3) = format3
        formats(4) = format4
        formats(5) = format5
        formats(6) = format6
        formats(7) = format7
        formats(8) = format8
        formats(9) = format9
        formats(10) = format10
        formats(11) = format11
        formats(12) = format12
        formats(13) = format13
        formats(14) = format14
        formats(15) = format15
        WriteSummaryLine(values, formats, header)
    End Sub

    ''' <summary>
    ''' Hands image export straight to the editor host, passing all five arguments unchanged.
    ''' ReportSettings.EditorHost must refer to an object when this runs, and WriteNewEMFImage alone
    ''' decides how the file name, index, size and scaling are used.
    ''' </summary>
    Public Sub ExportEmfImage(ByVal fileName As String, ByVal index As Integer, ByVal width As Double, ByVal height As Double, ByVal scaling As Double)
        ReportSettings.EditorHost.WriteNewEMFImage(fileName, index, width, height, scaling)
    End Sub

    ''' <summary>
    ''' Starts a picture section with only a title. Both extra text fields handed to the full
    ''' WritePictureSection overload are empty strings.
    ''' </summary>
    Public Sub WritePictureSection(ByRef sectionIndex As Integer, ByRef title As String, ByRef setting1 As Integer, ByRef setting2 As Integer, ByRef setting3 As Integer, ByRef lines() As String, ByRef lineCount As Integer, ByRef labels() As String, ByRef rulers() As ReportTypes.RulerType, ByRef sections() As ReportTypes.SectionListType, ByRef header As ReportTypes.HeType)
        ' Each argument is passed on as the same variable, so wherever the full overload assigns
        ' to a ByRef parameter, that change reaches this method's caller. For the two empty-string
        ' literals, VB passes temporaries, so anything written back into those two slots is
        ' dropped.
        WritePictureSection(sectionIndex, title, "", "", setting1, setting2, setting3, lines, lineCount, labels, rulers, sections, header)
    End Sub

    ''' <summary>
    ''' Starts a picture section with both a title and a subtitle. It takes the same ByRef arguments
    ''' as the title-only form above and forwards to the same full overload.
    ''' </summary>
    Public Sub WritePictureSection(ByRef sectionIndex As Integer, ByRef title As String, ByRef subtitle As String, ByRef setting1 As Integer, ByRef setting2 As Integer, ByRef setting3 As Integer, ByRef lines() As String, ByRef lineCount As Integer, ByRef labels() As String, ByRef rulers() As ReportTypes.RulerType, ByRef sections() As ReportTypes.SectionListType, ByRef header As ReportTypes.HeType)
        ' The subtitle goes into the fourth argument, the second extra text field, while the third
        ' argument gets an empty string. Swapping these two would put the subtitle into the slot
        ' that receives it in neither shorter form; anything written back into the literal slot is
        ' lost.
        WritePictureSection(sectionIndex, title, "", subtitle, setting1, setting2, setting3, lines, lineCount, labels, rulers, sections, header)
    End Sub

End Module
End Namespace
