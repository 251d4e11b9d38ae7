' Gives callers fixed-count WriteRow entry points for rows of five to eleven cells, plus one
' nine-cell WriteColoredRow, and turns each call's interleaved per-cell arguments into parallel
' arrays. Overloads whose per-cell argument is a ReportTypes.CellKind pass their arrays to
' WriteFormattedLines. Overloads whose per-cell argument is an Integer pass them to
' WriteSummaryLine, and the colored form passes three arrays to WriteColoredRows. Every array is
' built with an empty slot at index 0, so cell n sits at index n and all arrays in one call share
' the same length. No state is kept here: each call is a single pass-through, with the row's
' lineType forwarded unchanged.
Namespace Reporting
Partial Module ReportPrinter

    ''' <summary>
    ''' Five cells, each typed by CellKind. A call passing CellKind values matches this signature
    ''' exactly, so it binds here rather than to the Integer form below, even though both forms take
    ''' the same number of arguments.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal kind1 As ReportTypes.CellKind, ByVal value2 As Object, ByVal kind2 As ReportTypes.CellKind, ByVal value3 As Object, ByVal kind3 As ReportTypes.CellKind, ByVal value4 As Object, ByVal kind4 As ReportTypes.CellKind, ByVal value5 As Object, ByVal kind5 As ReportTypes.CellKind, ByVal lineType As ReportTypes.HeType)
        ' Builds a six-element value array and a six-element kind array. The leading Nothing
        ' becomes the enum's zero value in the CellKind array, so value1 and kind1 both land at
        ' index 1. For example, five cells yield two arrays of length 6, with the cells at indices
        ' 1 through 5.
        WriteFormattedLines(New Object() {Nothing, value1, value2, value3, value4, value5}, New ReportTypes.CellKind() {Nothing, kind1, kind2, kind3, kind4, kind5}, lineType)
    End Sub

    ''' <summary>
    ''' Five cells with Integer format codes. Integer arguments bind here because converting an
    ''' Integer to CellKind is a narrowing conversion, while this overload needs none.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal format1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal lineType As ReportTypes.HeType)
        ' Nothing in an Integer array initializer becomes 0, so the format array is {0, format1,
        ' ..., format5}. That leading 0 is padding, not a cell's format; reading from index 1
        ' keeps each value paired with its own format.
        WriteSummaryLine(New Object() {Nothing, value1, value2, value3, value4, value5}, New Integer() {Nothing, format1, format2, format3, format4, format5}, lineType)
    End Sub

    ''' <summary>
    ''' Six-cell CellKind form, with the same layout as the five-cell form plus one more pair.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal kind1 As ReportTypes.CellKind, ByVal value2 As Object, ByVal kind2 As ReportTypes.CellKind, ByVal value3 As Object, ByVal kind3 As ReportTypes.CellKind, ByVal value4 As Object, ByVal kind4 As ReportTypes.CellKind, ByVal value5 As Object, ByVal kind5 As ReportTypes.CellKind, ByVal value6 As Object, ByVal kind6 As ReportTypes.CellKind, ByVal lineType As ReportTypes.HeType)
        ' Both arrays have length 7: slot 0 is padding and cells 1 through 6 follow in argument
        ' order.
        WriteFormattedLines(New Object() {Nothing, value1, value2, value3, value4, value5, value6}, New ReportTypes.CellKind() {Nothing, kind1, kind2, kind3, kind4, kind5, kind6}, lineType)
    End Sub

    ''' <summary>
    ''' Six-cell Integer form, forwarded to WriteSummaryLine.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal format1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal value6 As Object, ByVal format6 As Integer, ByVal lineType As ReportTypes.HeType)
        ' The two arrays are paired by position only. If a cell is added to one initializer but
        ' not the other, every later format shifts onto the wrong value, and the arrays no longer
        ' share a length.
        WriteSummaryLine(New Object() {Nothing, value1, value2, value3, value4, value5, value6}, New Integer() {Nothing, format1, format2, format3, format4, format5, format6}, lineType)
    End Sub

    ''' <summary>
    ''' Seven-cell form. The forms differ only in the column count they accept, so the
    ''' overload a call reaches depends on how many cells it passes.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal kind1 As ReportTypes.CellKind, ByVal value2 As Object, ByVal kind2 As ReportTypes.CellKind, ByVal value3 As Object, ByVal kind3 As ReportTypes.CellKind, ByVal value4 As Object, ByVal kind4 As ReportTypes.CellKind, ByVal value5 As Object, ByVal kind5 As ReportTypes.CellKind, ByVal value6 As Object, ByVal kind6 As ReportTypes.CellKind, ByVal value7 As Object, ByVal kind7 As ReportTypes.CellKind, ByVal lineType As ReportTypes.HeType)
        ' Arrays of length 8: the padding slot followed by cells 1 through 7.
        WriteFormattedLines(New Object() {Nothing, value1, value2, value3, value4, value5, value6, value7}, New ReportTypes.CellKind() {Nothing, kind1, kind2, kind3, kind4, kind5, kind6, kind7}, lineType)
    End Sub

    ''' <summary>
    ''' Seven-cell Integer form. Its slot-0 format is 0 from the Nothing initializer, exactly as in
    ''' the smaller forms.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal format1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal value6 As Object, ByVal format6 As Integer, ByVal value7 As Object, ByVal format7 As Integer, ByVal lineType As ReportTypes.HeType)
        ' Value k and format k are both placed at index k, so the receiver can walk one index over
        ' both arrays.
        WriteSummaryLine(New Object() {Nothing, value1, value2, value3, value4, value5, value6, value7}, New Integer() {Nothing, format1, format2, format3, format4, format5, format6, format7}, lineType)
    End Sub

    ''' <summary>
    ''' Eight-cell CellKind form; only the column count differs from the other CellKind overloads.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal kind1 As ReportTypes.CellKind, ByVal value2 As Object, ByVal kind2 As ReportTypes.CellKind, ByVal value3 As Object, ByVal kind3 As ReportTypes.CellKind, ByVal value4 As Object, ByVal kind4 As ReportTypes.CellKind, ByVal value5 As Object, ByVal kind5 As ReportTypes.CellKind, ByVal value6 As Object, ByVal kind6 As ReportTypes.CellKind, ByVal value7 As Object, ByVal kind7 As ReportTypes.CellKind, ByVal value8 As Object, ByVal kind8 As ReportTypes.CellKind, ByVal lineType As ReportTypes.HeType)
        ' Arrays of length 9, with cells at indices 1 through 8.
        WriteFormattedLines(New Object() {Nothing, value1, value2, value3, value4, value5, value6, value7, value8}, New ReportTypes.CellKind() {Nothing, kind1, kind2, kind3, kind4, kind5, kind6, kind7, kind8}, lineType)
    End Sub

    ''' <summary>
    ''' Eight-cell Integer form, forwarded to WriteSummaryLine with the same padding rule.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal format1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal value6 As Object, ByVal format6 As Integer, ByVal value7 As Object, ByVal format7 As Integer, ByVal value8 As Object, ByVal format8 As Integer, ByVal lineType As ReportTypes.HeType)
        ' Format array {0, format1, ..., format8}; the leading 0 stands for no cell.
        WriteSummaryLine(New Object() {Nothing, value1, value2, value3, value4, value5, value6, value7, value8}, New Integer() {Nothing, format1, format2, format3, format4, format5, format6, format7, format8}, lineType)
    End Sub

    ''' <summary>
    ''' Nine-cell CellKind form.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal kind1 As ReportTypes.CellKind, ByVal value2 As Object, ByVal kind2 As ReportTypes.CellKind, ByVal value3 As Object, ByVal kind3 As ReportTypes.CellKind, ByVal value4 As Object, ByVal kind4 As ReportTypes.CellKind, ByVal value5 As Object, ByVal kind5 As ReportTypes.CellKind, ByVal value6 As Object, ByVal kind6 As ReportTypes.CellKind, ByVal value7 As Object, ByVal kind7 As ReportTypes.CellKind, ByVal value8 As Object, ByVal kind8 As ReportTypes.CellKind, ByVal value9 As Object, ByVal kind9 As ReportTypes.CellKind, ByVal lineType As ReportTypes.HeType)
        ' Arrays of length 10. As in every overload, kind k must stay in the same initializer
        ' position as value k.
        WriteFormattedLines(New Object() {Nothing, value1, value2, value3, value4, value5, value6, value7, value8, value9}, New ReportTypes.CellKind() {Nothing, kind1, kind2, kind3, kind4, kind5, kind6, kind7, kind8, kind9}, lineType)
    End Sub

    ''' <summary>
    ''' Nine-cell Integer form. It shares the cell count of WriteColoredRow below but takes no
    ''' colors and goes to WriteSummaryLine instead.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal format1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal value6 As Object, ByVal format6 As Integer, ByVal value7 As Object, ByVal format7 As Integer, ByVal value8 As Object, ByVal format8 As Integer, ByVal value9 As Object, ByVal format9 As Integer, ByVal lineType As ReportTypes.HeType)
        ' Format array of length 10, with slot 0 holding 0 and formats 1 through 9 following.
        WriteSummaryLine(New Object() {Nothing, value1, value2, value3, value4, value5, value6, value7, value8, value9}, New Integer() {Nothing, format1, format2, format3, format4, format5, format6, format7, format8, format9}, lineType)
    End Sub

    ''' <summary>
    ''' Ten-cell CellKind form.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal kind1 As ReportTypes.CellKind, ByVal value2 As Object, ByVal kind2 As ReportTypes.CellKind, ByVal value3 As Object, ByVal kind3 As ReportTypes.CellKind, ByVal value4 As Object, ByVal kind4 As ReportTypes.CellKind, ByVal value5 As Object, ByVal kind5 As ReportTypes.CellKind, ByVal value6 As Object, ByVal kind6 As ReportTypes.CellKind, ByVal value7 As Object, ByVal kind7 As ReportTypes.CellKind, ByVal value8 As Object, ByVal kind8 As ReportTypes.CellKind, ByVal value9 As Object, ByVal kind9 As ReportTypes.CellKind, ByVal value10 As Object, ByVal kind10 As ReportTypes.CellKind, ByVal lineType As ReportTypes.HeType)
        ' Arrays of length 11, with cells at indices 1 through 10.
        WriteFormattedLines(New Object() {Nothing, value1, value2, value3, value4, value5, value6, value7, value8, value9, value10}, New ReportTypes.CellKind() {Nothing, kind1, kind2, kind3, kind4, kind5, kind6, kind7, kind8, kind9, kind10}, lineType)
    End Sub

    ''' <summary>
    ''' Ten-cell Integer form, forwarded to WriteSummaryLine.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal format1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal value6 As Object, ByVal format6 As Integer, ByVal value7 As Object, ByVal format7 As Integer, ByVal value8 As Object, ByVal format8 As Integer, ByVal value9 As Object, ByVal format9 As Integer, ByVal value10 As Object, ByVal format10 As Integer, ByVal lineType As ReportTypes.HeType)
        ' Arrays of length 11; value10 and format10 both sit at index 10.
        WriteSummaryLine(New Object() {Nothing, value1, value2, value3, value4, value5, value6, value7, value8, value9, value10}, New Integer() {Nothing, format1, format2, format3, format4, format5, format6, format7, format8, format9, format10}, lineType)
    End Sub

    ''' <summary>
    ''' Eleven-cell CellKind form, the largest cell count any WriteRow overload in this file
    ''' accepts.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal kind1 As ReportTypes.CellKind, ByVal value2 As Object, ByVal kind2 As ReportTypes.CellKind, ByVal value3 As Object, ByVal kind3 As ReportTypes.CellKind, ByVal value4 As Object, ByVal kind4 As ReportTypes.CellKind, ByVal value5 As Object, ByVal kind5 As ReportTypes.CellKind, ByVal value6 As Object, ByVal kind6 As ReportTypes.CellKind, ByVal value7 As Object, ByVal kind7 As ReportTypes.CellKind, ByVal value8 As Object, ByVal kind8 As ReportTypes.CellKind, ByVal value9 As Object, ByVal kind9 As ReportTypes.CellKind, ByVal value10 As Object, ByVal kind10 As ReportTypes.CellKind, ByVal value11 As Object, ByVal kind11 As ReportTypes.CellKind, ByVal lineType As ReportTypes.HeType)
        ' Arrays of length 12, with cells at indices 1 through 11 after the padding slot.
        WriteFormattedLines(New Object() {Nothing, value1, value2, value3, value4, value5, value6, value7, value8, value9, value10, value11}, New ReportTypes.CellKind() {Nothing, kind1, kind2, kind3, kind4, kind5, kind6, kind7, kind8, kind9, kind10, kind11}, lineType)
    End Sub

    ''' <summary>
    ''' Eleven-cell Integer form, the largest Integer-format overload in this file.
    ''' </summary>
    Public Sub WriteRow(ByVal value1 As Object, ByVal format1 As Integer, ByVal value2 As Object, ByVal format2 As Integer, ByVal value3 As Object, ByVal format3 As Integer, ByVal value4 As Object, ByVal format4 As Integer, ByVal value5 As Object, ByVal format5 As Integer, ByVal value6 As Object, ByVal format6 As Integer, ByVal value7 As Object, ByVal format7 As Integer, ByVal value8 As Object, ByVal format8 As Integer, ByVal value9 As Object, ByVal format9 As Integer, ByVal value10 As Object, ByVal format10 As Integer, ByVal value11 As Object, ByVal format11 As Integer, ByVal lineType As ReportTypes.HeType)
        ' Format array {0, format1, ..., format11}, length 12, matching the value array slot for
        ' slot.
        WriteSummaryLine(New Object() {Nothing, value1, value2, value3, value4, value5, value6, value7, value8, value9, value10, value11}, New Integer() {Nothing, format1, format2, format3, format4, format5, format6, format7, format8, format9, format10, format11}, lineType)
    End Sub

    ''' <summary>
    ''' Nine cells, each with a value, an Integer format and a System.Drawing.Color. This file
    ''' offers colored rows only at this one cell count, so callers must supply exactly nine cells.
    ''' </summary>
    Public Sub WriteColoredRow(ByVal value1 As Object, ByVal format1 As Integer, ByVal color1 As System.Drawing.Color, ByVal value2 As Object, ByVal format2 As Integer, ByVal color2 As System.Drawing.Color, ByVal value3 As Object, ByVal format3 As Integer, ByVal color3 As System.Drawing.Color, ByVal value4 As Object, ByVal format4 As Integer, ByVal color4 As System.Drawing.Color, ByVal value5 As Object, ByVal format5 As Integer, ByVal color5 As System.Drawing.Color, ByVal value6 As Object, ByVal format6 As Integer, ByVal color6 As System.Drawing.Color, ByVal value7 As Object, ByVal format7 As Integer, ByVal color7 As System.Drawing.Color, ByVal value8 As Object, ByVal format8 As Integer, ByVal color8 As System.Drawing.Color, ByVal value9 As Object, ByVal format9 As Integer, ByVal color9 As System.Drawing.Color, ByVal lineType As ReportTypes.HeType)
        ' Builds three parallel arrays of length 10. Nothing in the Color initializer gives the
        ' default Color value, so slot 0 carries no real color. As in the WriteRow forms, cell n
        ' is at index n in the value, format and color arrays alike.
        WriteColoredRows(New Object() {Nothing, value1, value2, value3, value4, value5, value6, value7, value8, value9}, New Integer() {Nothing, format1, format2, format3, format4, format5, format6, format7, format8, format9}, New System.Drawing.Color() {Nothing, color1, color2, color3, color4, color5, color6, color7, color8, color9}, lineType)
    End Sub

End Module
End Namespace
