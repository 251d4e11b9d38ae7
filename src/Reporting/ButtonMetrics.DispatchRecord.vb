' Turns one numbered record into an array of cell descriptors. First, recordType picks one of many
' layout builders or record parsers, and that handler supplies the row count and the text lines.
' Then each line from 1 to count is split into fields and mapped onto a CellRecord according to
' the type code in field 2. Most types share one field layout: field 1 is the index, 4 the
' columns, 5 the min/max pair, 7 the position, 8 the key, 9 the value, 10 or 11 the caption, and
' one optional trailing field goes to SeriesBuilder.ParseEntry. Last, a tag in each caption is
' turned into indented display text, so the dispatch must finish before any row is read.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Module ButtonMetrics

    ''' <summary>
    ''' count and cells are ByRef: when count is positive, the caller's cells array is replaced by a
    ''' freshly allocated one. text and calculator are only passed on to the chosen handler. Every
    ''' statement after the dispatch reads count and lines, so the handler selected by recordType is
    ''' the only source of the rows parsed here.
    ''' </summary>
    Public Sub DispatchRecord(ByRef recordType As Integer, ByRef count As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef text As String, ByRef calculator As ButtonWidthCalculator)
        ' ignored takes the second number of a position pair when a locked caption keeps only one
        ' coordinate. lineNumber is a running counter that starts at 8 once rows exist.
        Dim ignored, lineNumber As Integer
        Dim lines() As String
        ' The values are grouped in ranges with gaps. A recordType listed in no Case runs no
        ' handler, so lines stays unassigned and count keeps whatever the caller passed. For
        ' example, 22, 25, 26, 55 and 90 appear in no list. A Select Case runs only the first
        ' matching Case, so the order of the lists matters only if a value were listed twice.
        Select Case recordType
            Case 1, 2, 3, 4, 5, 6, 7, 8, 9, 10
                ' Every branch passes the same five arguments in the same order. The code below
                ' relies on count and lines as they are after this call.
                BasicRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 11, 12, 13, 14, 15, 16, 17, 18, 19, 20
                ExtendedRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 21, 23, 24, 27, 28, 29, 30
                ArrayRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 31, 32, 33, 34, 35, 36, 37, 38, 39, 40
                ScreenLayouts2.BuildScreenLayout(recordType, text, count, lines, calculator)
            Case 41, 42, 43, 44, 45, 46, 47, 48, 49, 50
                ControlLayouts.FillControlLayout(recordType, text, count, lines, calculator)
            Case 51, 52, 53, 54, 56, 57, 58, 418, 419, 420
                ' This list mixes a low range with 418 to 420, so widely separated record numbers
                ' can share one builder.
                PageLayouts4.BuildPageLayout(recordType, text, count, lines, calculator)
            Case 61, 63, 70
                ColumnRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 72, 74, 75, 76, 78, 79
                GroupRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 81, 82, 83, 84, 85, 86, 87, 88, 89, 387, 388
                ' 387 and 388 go to the value parser even though the numbers around them go to
                ' PageLayouts2 and the group-end parser.
                ValueRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 91, 92, 93, 96, 97, 98, 99, 100
                DialogFactory.BuildDialogPage(recordType, text, count, lines, calculator)
            Case 101, 102, 103, 104, 105, 106, 107, 108, 109, 110
                LayoutTables.FillLayout(recordType, text, count, lines, calculator)
            Case 111, 112, 113, 114, 115, 116, 117, 118, 119
                FieldRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 120
                ReferenceRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 121
                LinkRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 136, 137, 138, 139
                FormLayout.BuildPage(recordType, text, count, lines, calculator)
            Case 144, 145, 147, 150, 415, 416, 417
                ScreenLayouts.BuildScreen(recordType, text, count, lines, calculator)
            ' The summary parser also takes 427 to 430, far from its main range of 151 to 160.
            Case 151, 153, 154, 155, 156, 157, 158, 159, 160, 427, 428, 429, 430
                SummaryRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 161, 164, 165, 166
                HeadingRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 162, 421, 422, 423
                LayoutBuilder2.FillControls(recordType, text, count, lines, calculator)
            ' 393 and 397 sit inside the 390s but go to the footer parser, while their neighbours
            ' go to GroupEndRecordParser or PageLayouts3.
            Case 393, 397, 424, 425, 426
                FooterRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 171, 172, 173, 174, 175, 176, 177, 178, 179, 180
                CommentRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 181, 182, 184, 186, 187
                PageLayouts.BuildPage(recordType, text, count, lines, calculator)
            Case 200
                StartRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 201
                EndRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 202
                PageRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 203
                BreakRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 260
                SymbolRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 261, 262, 263
                ImageRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 282, 286, 287, 288, 297, 298, 299
                DialogLayouts.BuildDialogLayout(recordType, text, count, lines, calculator)
            Case 300, 301, 302, 303, 304, 305, 306, 307, 308, 309
                MetaRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 310, 311, 312, 313, 314, 315, 316, 317, 318, 319
                ScriptRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 320, 321, 322, 323, 324, 325, 326, 327, 328, 329
                StyleRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 330, 331, 333, 334
                LayoutRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 332, 335, 336, 337, 338
                LayoutBuilder.BuildLayout(recordType, text, count, lines, calculator)
            Case 339, 349, 350, 351
                FormLayoutModule.BuildControls(recordType, text, count, lines, calculator)
            Case 340, 341, 342, 343, 344, 345, 346, 347, 348
                BorderRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 352, 353, 354, 355
                ShapeRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 356, 394
                PageLayouts3.BuildPage(recordType, text, count, lines, calculator)
            Case 361, 362, 363, 364, 365, 366, 367, 368, 369
                LineRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 370, 371, 372, 373, 374, 375, 376, 377, 378, 379
                PathRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 380, 381, 382, 383, 384, 385, 386, 389
                PageLayouts2.BuildPage(recordType, text, count, lines, calculator)
            Case 390, 391, 392, 395, 396, 398, 399
                GroupEndRecordParser.Parse(recordType, text, count, lines, calculator)
            Case 400
                LayoutBuilder3.BuildControlLayout(recordType, text, count, lines, calculator)
            Case 401
                DialogLayout.BuildLayout(recordType, text, count, lines, calculator)
            Case 410, 411, 412, 413, 414
                ImageDataRecordParser.Parse(recordType, text, count, lines, calculator)
        End Select
        ' baseValue holds the number read from the first line. row walks the data lines, which
        ' start at index 1.
        Dim baseValue, row As Integer
        Dim rawText As String
        ' Allocation and header parsing happen only for a positive count. With zero or a negative
        ' count, cells is left exactly as the caller passed it and the row loop below does not
        ' run.
        If count > 0 Then
            ' ReDim without Preserve throws away any earlier contents. ReDim cells(count) makes
            ' count + 1 elements, 0 through count. Element 0 is initialised below, but the row
            ' loop never fills it.
            ReDim cells(count)
            ' Every element, including index 0, gets a Series array of six slots (0 to 5, from
            ' SeriesCount = 5) and a Kinds array of four slots (0 to 3). Kinds entries are used
            ' from index 1, so types with more than three kinds must reallocate it.
            For item As Integer = 0 To count
                With cells(item)
                    .SeriesCount = 5
                    ReDim cells(item).Series(.SeriesCount)
                    ReDim .Kinds(3)
                End With
            Next
            ' The counter starts at 8 only when rows exist. Otherwise it keeps its default of 0.
            lineNumber = 8
            If Len(lines(0)) > 0 Then
                baseValue = CInt(MathHelper.ParseNumber(lines(0)))
            Else
                baseValue = 0
            End If
        End If
        ' Rows are numbered from 1, so lines(row) and cells(row) share the same index. With count
        ' of 0 or less this loop does not run.
        For row = 1 To count
            ' Every row, blank or not, starts enabled with State 0 before its type is looked at.
            cells(row).Enabled = 1
            cells(row).State = 0
            ' One step per row. Types 14, 16, 18 to 24, 34, 35, 38, 39, 48, 97 and the large group
            ' at 809 add a second step. For example, three rows where only one is type 16 leave
            ' lineNumber at 8 + 3 + 1 = 12.
            lineNumber = lineNumber + 1
            ' A line of zero or one character is not parsed. It becomes a placeholder with
            ' TypeCode and Rows of -1 in the Else branch at the end.
            If Len(lines(row)) > 1 Then
                ' The first four characters are compared with a table string. On a match the row
                ' is marked visible and those four characters are cut off, so a 30-character line
                ' is split as its last 26 characters. Lines without the prefix are parsed whole
                ' and marked not visible.
                If Left(lines(row), 4) = StringTable.GetString(1362011) Then
                    cells(row).Visible = 1
                    lines(row) = Right(lines(row), lines(row).Length - 4)
                Else
                    cells(row).Visible = 0
                End If
                ' fields is declared with two slots. The code below reads indexes up to 32, so
                ' those reads are valid only when SplitFields has enlarged this array.
                Dim fields(1) As String
                Dim k, fieldCount As Integer
                ' fieldCount is the number SplitFields returns. The type branches compare it
                ' against fixed indexes to decide whether optional trailing fields such as a
                ' series entry or extra settings are present.
                fieldCount = StringSplitter.SplitFields(lines(row), StringTable.GetString(76846), fields, 8, 1)
                ' Field 8 gets a table string plus the row number appended. Keys taken from field
                ' 8 therefore differ from row to row: row 12 yields a key ending in "12". Types 22
                ' and 28 take their key from other fields, so they do not get this suffix.
                fields(8) = fields(8) & StringTable.GetString(233995) & row
                With cells(row)
                    ' TypeCode from field 2 and Rows from field 3 go through ParseNumber. Fields
                    ' converted with a bare CInt, such as 1 and 4 below, must hold numeric text,
                    ' because a failed CInt raises an exception that this method does not catch,
                    ' ending the whole call.
                    .TypeCode = CInt(MathHelper.ParseNumber(fields(2)))
                    .Rows = CInt(MathHelper.ParseNumber(fields(3)))
                    ' Each type code fixes KindCount and the Kinds codes from index 1 upward. It
                    ' also sizes Values and Defaults to ValueCount + 1 slots and picks which field
                    ' holds the caption, the value and the trailing series entry.
                    Select Case .TypeCode
                        ' Types 0, 30 and 99 take their caption from field 10 and can mark it
                        ' locked with a leading character.
                        Case 0, 30, 99
                            .KindCount = 2
                            .Kinds(1) = 2
                            .Kinds(2) = 14
                            .ValueCount = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            rawText = Trim(fields(10))
                            ' A caption starting with the table character is locked and loses that
                            ' character. For example, a seven-character raw caption becomes a
                            ' six-character Caption. A locked caption also changes how field 7 is
                            ' read: only its first number is kept, as PosY, and PosX keeps its
                            ' existing value.
                            If Left(rawText, 1) = StringTable.GetString(545872) Then
                                .Locked = 1
                                .Caption = Right(rawText, Len(rawText) - 1)
                                SeriesBuilder.ParseIntPair(fields(7), .PosY, ignored)
                            Else
                                .Locked = 0
                                .Caption = rawText
                                ' An unlocked caption uses both numbers of field 7, the first as
                                ' PosX and the second as PosY.
                                SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            End If
                            .Columns = CInt(fields(4))
                            ' ParseValues splits field 5 into the MinValue and MaxValue pair.
                            ' Every typed branch except 22 does the same with field 5.
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            ' StripEnclosingMarkers splits field 9 into the stored value and a
                            ' separate Marker. The numeric-format branches use ApplyNumberFormat
                            ' on field 9 instead.
                            StripEnclosingMarkers(fields(9), .Values(0), .Marker)
                            ' A series entry is read only when it exists: fieldCount greater than
                            ' 10 means field 11 is present. ParseEntry receives the row and the
                            ' whole cells array rather than just this cell.
                            If fieldCount > 10 Then
                                SeriesBuilder.ParseEntry(fields(11), row, cells)
                            End If
                        ' Type 102 has five kinds. Field 10 is its Format, so the caption moves to
                        ' field 11 and the series entry to field 12.
                        Case 102
                            .KindCount = 5
                            ' Five kinds need indexes 1 to 5, beyond the four-slot Kinds array
                            ' made at allocation, so it is reallocated to six slots here.
                            ReDim .Kinds(5)
                            .Kinds(1) = 20
                            .Kinds(2) = 21
                            .Kinds(3) = 22
                            .Kinds(4) = 14
                            .Kinds(5) = 15
                            .ValueCount = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            rawText = Trim(fields(11))
                            If Left(rawText, 1) = StringTable.GetString(545872) Then
                                .Locked = 1
                                .Caption = Right(rawText, Len(rawText) - 1)
                                SeriesBuilder.ParseIntPair(fields(7), .PosY, ignored)
                            Else
                                .Locked = 0
                                .Caption = rawText
                                SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            End If
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Format = CInt(MathHelper.ParseNumber(fields(10)))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            If fieldCount > 11 Then
                                SeriesBuilder.ParseEntry(fields(12), row, cells)
                            End If
                        ' Types 1 and 40 read no Decimals. Field 10 is the Format and the trimmed
                        ' caption comes from field 11.
                        Case 1, 40
                            .ValueCount = 0
                            .KindCount = 1
                            .Kinds(1) = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Format = CInt(MathHelper.ParseNumber(fields(10)))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Caption = Trim(fields(11))
                            If fieldCount > 11 Then
                                SeriesBuilder.ParseEntry(fields(12), row, cells)
                            End If
                        ' Types 2 and 29 store field 9 converted with CInt, so the value must be
                        ' numeric. The caption in field 10 is taken untrimmed.
                        Case 2, 29
                            .ValueCount = 0
                            .KindCount = 1
                            .Kinds(1) = 3
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Caption = fields(10)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = CInt(fields(9))
                            If fieldCount > 10 Then
                                SeriesBuilder.ParseEntry(fields(11), row, cells)
                            End If
                        ' Same layout as types 2 and 29, with kind code 16.
                        Case 25
                            .ValueCount = 0
                            .KindCount = 1
                            .Kinds(1) = 16
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Caption = fields(10)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = CInt(fields(9))
                            If fieldCount > 10 Then
                                SeriesBuilder.ParseEntry(fields(11), row, cells)
                            End If
                        ' Types 3 and 33 read up to three optional fields in order. For example, a
                        ' fieldCount of 13 reads the series entry from 11, Extra1 from 12 and
                        ' Extra2 from 13, while a fieldCount of 11 reads only the entry.
                        Case 3, 33
                            .ValueCount = 0
                            .KindCount = 1
                            .Kinds(1) = 4
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            StripEnclosingMarkers(fields(9), .Values(0), .Marker)
                            .Caption = Trim(fields(10))
                            If fieldCount > 10 Then
                                SeriesBuilder.ParseEntry(fields(11), row, cells)
                            End If
                            If fieldCount > 11 Then
                                .Extra1 = CInt(fields(12))
                            End If
                            If fieldCount > 12 Then
                                .Extra2 = CInt(fields(13))
                            End If
                        ' Types 98 and 101 share one layout, a formatted value in field 9 and a
                        ' trimmed caption in field 10, and differ only in kind code.
                        Case 98
                            .ValueCount = 0
                            .KindCount = 1
                            .Kinds(1) = 19
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Caption = Trim(fields(10))
                            If fieldCount > 10 Then
                                SeriesBuilder.ParseEntry(fields(11), row, cells)
                            End If
                        Case 101
                            .ValueCount = 0
                            .KindCount = 1
                            .Kinds(1) = 18
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Caption = Trim(fields(10))
                            If fieldCount > 10 Then
                                SeriesBuilder.ParseEntry(fields(11), row, cells)
                            End If
                        ' Types 4 and 41 follow the layout of 1 and 40 with kind code 1: no
                        ' Decimals, Format from field 10, caption from 11.
                        Case 4, 41
                            .KindCount = 1
                            .Kinds(1) = 1
                            .ValueCount = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Format = CInt(MathHelper.ParseNumber(fields(10)))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Caption = Trim(fields(11))
                            If fieldCount > 11 Then
                                SeriesBuilder.ParseEntry(fields(12), row, cells)
                            End If
                        ' Types 5, 13, 31 and 49 share kinds 5 and 14. Type 5 keeps one value
                        ' slot; the others get six (ValueCount 5), of which only slot 0 is filled
                        ' here.
                        Case 5, 13, 31, 49
                            .KindCount = 2
                            .Kinds(1) = 5
                            .Kinds(2) = 14
                            If .TypeCode = 5 Then
                                .ValueCount = 0
                            Else
                                .ValueCount = 5
                            End If
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            ' These types also recognise the locked-caption marker. Unlike types
                            ' 0, 30, 99 and 102, both coordinates of field 7 are read either way.
                            rawText = Trim(fields(10))
                            If Left(rawText, 1) = StringTable.GetString(545872) Then
                                .Locked = 1
                                .Caption = Right(rawText, Len(rawText) - 1)
                            Else
                                .Locked = 0
                                .Caption = rawText
                            End If
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            StripEnclosingMarkers(fields(9), .Values(0), .Marker)
                            ' Both branches read the series entry from field 11 when more than 10
                            ' fields are present.
                            If .TypeCode = 13 Then
                                If fieldCount > 10 Then
                                    SeriesBuilder.ParseEntry(fields(11), row, cells)
                                End If
                            ElseIf fieldCount > 10 Then
                                SeriesBuilder.ParseEntry(fields(11), row, cells)
                            End If
                        ' Types 6 and 27 always get a key but no Index. Columns, limits, position
                        ' and caption are filled only when field 10 holds non-blank text;
                        ' otherwise they keep their freshly allocated defaults.
                        Case 6, 27
                            .KindCount = 1
                            .Kinds(1) = 6
                            .ValueCount = 0
                            .Key = fields(8)
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            If Len(Trim(fields(10))) > 0 Then
                                .Columns = CInt(fields(4))
                                ParseValues(fields(5), .MinValue, .MaxValue)
                                SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                                .Caption = fields(10)
                            End If
                        ' Type 28 matches 6 and 27 except that its key comes from field 6, which
                        ' does not carry the row-number suffix added to field 8.
                        Case 28
                            .KindCount = 1
                            .Kinds(1) = 17
                            .ValueCount = 0
                            .Key = fields(6)
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            If Len(Trim(fields(10))) > 0 Then
                                .Columns = CInt(fields(4))
                                ParseValues(fields(5), .MinValue, .MaxValue)
                                SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                                .Caption = fields(10)
                            End If
                        ' Type 7 reads three settings from fields 11 to 13. It then assigns field
                        ' 14 to PosX after ParseIntPair has already set it, so field 14 is the
                        ' PosX this cell keeps. The series entry moves to field 15.
                        Case 7
                            .KindCount = 1
                            .Kinds(1) = 7
                            .ValueCount = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Setting1 = CInt(fields(11))
                            .Setting2 = CInt(fields(12))
                            .Setting3 = CInt(fields(13))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .PosX = CInt(fields(14))
                            .Caption = Trim(fields(10))
                            If fieldCount > 14 Then
                                SeriesBuilder.ParseEntry(fields(15), row, cells)
                            End If
                        ' Types 8 to 12 share kinds 4 and 14 and the common layout, with a
                        ' formatted value and a trimmed caption from field 10.
                        Case 8, 9, 10, 11, 12
                            .KindCount = 2
                            .Kinds(1) = 4
                            .Kinds(2) = 14
                            .ValueCount = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Caption = Trim(fields(10))
                            If fieldCount > 10 Then
                                SeriesBuilder.ParseEntry(fields(11), row, cells)
                            End If
                        ' Type 35 gets the single kind 10, type 23 records a KindCount of one, and
                        ' types 14 and 21 record three kinds: 10, 11 and 3.
                        Case 14, 21, 23, 35
                            If .TypeCode = 35 Then
                                .KindCount = 1
                                .Kinds(1) = 10
                            Else
                                If .TypeCode = 23 Then
                                    .KindCount = 1
                                    .Kinds(1) = 10
                                    .Kinds(2) = 11
                                Else
                                    .KindCount = 3
                                    .Kinds(1) = 10
                                    .Kinds(2) = 11
                                    .Kinds(3) = 3
                                End If
                            End If
                            ' Four value slots hold the formatted field 9, the preset text looked
                            ' up from field 11, and fields 12 and 13 as raw text.
                            .ValueCount = 3
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(fields(6))
                            .PosY = CInt(MathHelper.ParseNumber(fields(7)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Caption = fields(10)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Values(1) = ChartPresets.GetPresetText(fields(11))
                            .Values(2) = fields(12)
                            .Values(3) = fields(13)
                            lineNumber = lineNumber + 1
                            If fieldCount > 13 Then
                                SeriesBuilder.ParseEntry(fields(14), row, cells)
                            End If
                        ' Type 15 has six values. Only field 12 goes through the preset lookup;
                        ' fields 11 and 13 to 15 are stored as they are.
                        Case 15
                            .KindCount = 2
                            .Kinds(1) = 4
                            .Kinds(2) = 15
                            .ValueCount = 5
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Caption = Trim(fields(10))
                            .Values(1) = fields(11)
                            .Values(2) = ChartPresets.GetPresetText(fields(12))
                            .Values(3) = fields(13)
                            .Values(4) = fields(14)
                            .Values(5) = fields(15)
                            If fieldCount > 15 Then
                                SeriesBuilder.ParseEntry(fields(16), row, cells)
                            End If
                        ' Type 32 allocates two value slots but fills only slot 0, through
                        ' StripEnclosingMarkers.
                        Case 32
                            .KindCount = 2
                            .Kinds(1) = 4
                            .Kinds(2) = 14
                            .ValueCount = 1
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(fields(6))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            StripEnclosingMarkers(fields(9), .Values(0), .Marker)
                            .Caption = Trim(fields(10))
                            If fieldCount > 10 Then
                                SeriesBuilder.ParseEntry(fields(11), row, cells)
                            End If
                        ' Type 16 applies the preset lookup to fields 11 and 13 only. Its Index
                        ' goes through ParseNumber instead of a bare CInt.
                        Case 16
                            .KindCount = 2
                            .Kinds(1) = 10
                            .Kinds(2) = 11
                            .ValueCount = 5
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(fields(6))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Caption = fields(10)
                            .Key = fields(8)
                            .Index = CInt(MathHelper.ParseNumber(fields(1)))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Values(1) = ChartPresets.GetPresetText(fields(11))
                            .Values(2) = fields(12)
                            .Values(3) = ChartPresets.GetPresetText(fields(13))
                            .Values(4) = fields(14)
                            .Values(5) = fields(15)
                            lineNumber = lineNumber + 1
                            If fieldCount > 15 Then
                                SeriesBuilder.ParseEntry(fields(16), row, cells)
                            End If
                        ' Type 17 fills eight values: the formatted field 9, then fields 11 to 17.
                        ' Field 12 goes through the preset lookup. The series entry comes from
                        ' field 18.
                        Case 17
                            .KindCount = 2
                            .Kinds(1) = 9
                            .Kinds(2) = 15
                            .ValueCount = 7
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Caption = Trim(fields(10))
                            .Values(1) = fields(11)
                            .Values(2) = ChartPresets.GetPresetText(fields(12))
                            .Values(3) = fields(13)
                            .Values(4) = fields(14)
                            .Values(5) = fields(15)
                            .Values(6) = fields(16)
                            .Values(7) = fields(17)
                            If fieldCount > 17 Then
                                SeriesBuilder.ParseEntry(fields(18), row, cells)
                            End If
                        ' Types 18, 19, 20 and 34 store the preset text of field 9 as the first
                        ' value instead of a formatted number.
                        Case 18
                            .KindCount = 2
                            .Kinds(1) = 10
                            .Kinds(2) = 11
                            .ValueCount = 2
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Caption = fields(10)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = ChartPresets.GetPresetText(fields(9))
                            .Values(1) = fields(11)
                            .Values(2) = fields(12)
                            lineNumber = lineNumber + 1
                            If fieldCount > 12 Then
                                SeriesBuilder.ParseEntry(fields(13), row, cells)
                            End If
                        ' Type 19 keeps field 9 as preset text, stores fields 11 to 14 raw, and
                        ' reads the series entry from field 15.
                        Case 19
                            .KindCount = 2
                            .Kinds(1) = 10
                            .Kinds(2) = 11
                            .ValueCount = 4
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Caption = fields(10)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = ChartPresets.GetPresetText(fields(9))
                            .Values(1) = fields(11)
                            .Values(2) = fields(12)
                            .Values(3) = fields(13)
                            .Values(4) = fields(14)
                            lineNumber = lineNumber + 1
                            If fieldCount > 14 Then
                                SeriesBuilder.ParseEntry(fields(15), row, cells)
                            End If
                        ' Type 20 records kinds 10 and 11, while type 34 records only kind 10.
                        ' Both keep a single value slot.
                        Case 20, 34
                            If .TypeCode = 20 Then
                                .KindCount = 2
                                .Kinds(1) = 10
                                .Kinds(2) = 11
                            Else
                                .KindCount = 1
                                .Kinds(1) = 10
                            End If
                            .ValueCount = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(fields(6))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Caption = fields(10)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = ChartPresets.GetPresetText(fields(9))
                            lineNumber = lineNumber + 1
                            If fieldCount > 10 Then
                                SeriesBuilder.ParseEntry(fields(11), row, cells)
                            End If
                        ' Type 22 has no kinds and uses a short layout: key from field 4, index
                        ' from field 1, value from field 5. No position, limits or caption are
                        ' read, so its display text comes from the default caption.
                        Case 22
                            .KindCount = 0
                            .ValueCount = 1
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Key = fields(4)
                            .Index = CInt(MathHelper.ParseNumber(fields(1)))
                            .Values(0) = fields(5)
                            lineNumber = lineNumber + 1
                        ' Types 24 and 97 store field 5 raw as their value, the same text that
                        ' ParseValues also splits into the min and max pair.
                        Case 24, 97
                            .KindCount = 1
                            .Kinds(1) = 11
                            .ValueCount = 1
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Key = fields(8)
                            .Index = CInt(MathHelper.ParseNumber(fields(1)))
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(fields(6))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Caption = fields(10)
                            .Values(0) = fields(5)
                            lineNumber = lineNumber + 1
                        ' Type 48 matches 24 and 97 but sets its value to an empty string.
                        Case 48
                            .KindCount = 1
                            .Kinds(1) = 11
                            .ValueCount = 1
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Key = fields(8)
                            .Index = CInt(MathHelper.ParseNumber(fields(1)))
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(fields(6))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Caption = fields(10)
                            .Values(0) = ""
                            lineNumber = lineNumber + 1
                        ' Type 36 reads everything only when field 10 is non-blank, and takes its
                        ' Format from field 9 instead of a value.
                        Case 36
                            .KindCount = 1
                            .Kinds(1) = 12
                            .ValueCount = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            If Len(Trim(fields(10))) > 0 Then
                                .Columns = CInt(fields(4))
                                ParseValues(fields(5), .MinValue, .MaxValue)
                                .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                                SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                                .Format = CInt(MathHelper.ParseNumber(fields(9)))
                                .Caption = fields(10)
                            End If
                        ' Type 37 sets no caption. Fields 8, 9 and 10 go to Setting1, Setting3 and
                        ' Setting2 in that order, and field 11 replaces the PosX set from field 7.
                        Case 37
                            .KindCount = 1
                            .Kinds(1) = 13
                            .ValueCount = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            If Len(Trim(fields(10))) > 0 Then
                                .Columns = CInt(fields(4))
                                ParseValues(fields(5), .MinValue, .MaxValue)
                                .Decimals = CInt(fields(6))
                                SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                                .Setting1 = CInt(fields(8))
                                .Setting3 = CInt(fields(9))
                                .Setting2 = CInt(fields(10))
                                .PosX = CInt(fields(11))
                            End If
                        Case 38
                            .KindCount = 3
                            .Kinds(1) = 10
                            .Kinds(2) = 11
                            .Kinds(3) = 3
                            .ValueCount = 1
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(fields(6))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Caption = fields(10)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Values(0) = fields(9)
                            .Values(1) = ChartPresets.GetPresetText(fields(11))
                            If fieldCount > 11 Then
                                SeriesBuilder.ParseEntry(fields(12), row, cells)
                            End If
                            lineNumber = lineNumber + 1
                        ' Type 39 has 22 value slots (ValueCount 21), filled in order from fields
                        ' 10 to 31, and its caption comes from field 9. The series entry is field
                        ' 32, read when fieldCount exceeds 31.
                        Case 39
                            .KindCount = 2
                            .Kinds(1) = 10
                            .Kinds(2) = 11
                            .ValueCount = 21
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(fields(6))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Caption = fields(9)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            lineNumber = lineNumber + 1
                            ' k runs from 0 to 21, so Values(k) takes fields(k + 10): Values(0) is
                            ' field 10 and Values(21) is field 31.
                            For k = 0 To .ValueCount
                                .Values(k) = fields(k + 10)
                            Next
                            If fieldCount > .ValueCount + 10 Then
                                SeriesBuilder.ParseEntry(fields(.ValueCount + 10 + 1), row, cells)
                            End If
                        ' Type 42 repeats the layout of 1 and 40, and type 100 adds Decimals from
                        ' field 6 to the same layout.
                        Case 42
                            .ValueCount = 0
                            .KindCount = 1
                            .Kinds(1) = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Format = CInt(MathHelper.ParseNumber(fields(10)))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Caption = Trim(fields(11))
                            If fieldCount > 11 Then
                                SeriesBuilder.ParseEntry(fields(12), row, cells)
                            End If
                        Case 100
                            .ValueCount = 0
                            .KindCount = 1
                            .Kinds(1) = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(fields(6))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Format = CInt(MathHelper.ParseNumber(fields(10)))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Caption = Trim(fields(11))
                            If fieldCount > 11 Then
                                SeriesBuilder.ParseEntry(fields(12), row, cells)
                            End If
                        ' Types 43 and 44 use the 4/41 layout with a second kind, 14.
                        Case 43, 44
                            .KindCount = 2
                            .Kinds(1) = 1
                            .Kinds(2) = 14
                            .ValueCount = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Format = CInt(MathHelper.ParseNumber(fields(10)))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            .Caption = Trim(fields(11))
                            If fieldCount > 11 Then
                                SeriesBuilder.ParseEntry(fields(12), row, cells)
                            End If
                        ' Type 45 takes its caption from field 12 only when field 11 equals a
                        ' table string. Otherwise the caption stays at its default. Its series
                        ' entry is field 14, read when more than 13 fields are present.
                        Case 45
                            .KindCount = 1
                            .Kinds(1) = 1
                            .ValueCount = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Key = fields(8)
                            .Index = CInt(fields(1))
                            .Format = CInt(MathHelper.ParseNumber(fields(10)))
                            .Values(0) = ApplyNumberFormat(fields(9))
                            If fields(11) = StringTable.GetString(1362020) Then
                                .Caption = Trim(fields(12))
                            End If
                            If fieldCount > 13 Then
                                SeriesBuilder.ParseEntry(fields(14), row, cells)
                            End If
                        ' Type 51 is handled exactly like type 36.
                        Case 51
                            .KindCount = 1
                            .Kinds(1) = 12
                            .ValueCount = 0
                            ReDim .Defaults(0)
                            ReDim .Values(0)
                            If Len(Trim(fields(10))) > 0 Then
                                .Columns = CInt(fields(4))
                                ParseValues(fields(5), .MinValue, .MaxValue)
                                .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                                SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                                .Format = CInt(MathHelper.ParseNumber(fields(9)))
                                .Caption = fields(10)
                            End If
                        ' This large group shares kind 23, two value slots with the raw field 9 in
                        ' slot 0, and an extra counter step. Mode comes from field 10 when
                        ' fieldCount is at least 10; this group tests with >= where the other
                        ' branches use >. The nested Select then reads up to four integer
                        ' parameters or a caption, depending on the type.
                        Case 46, 47, 50, 52, 53, 54, 56, 57, 58, 59, 60, 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 71, 72, 73, 74, 75, 77, 78, 79, 80, 81, 82, 83, 84, 85, 86, 94, 95, 96, 103, 104, 105, 106, 107
                            .KindCount = 1
                            .Kinds(1) = 23
                            .ValueCount = 1
                            ReDim .Defaults(.ValueCount)
                            ReDim .Values(.ValueCount)
                            .Key = fields(8)
                            .Index = CInt(MathHelper.ParseNumber(fields(1)))
                            .Columns = CInt(fields(4))
                            ParseValues(fields(5), .MinValue, .MaxValue)
                            .Decimals = CInt(MathHelper.ParseNumber(fields(6)))
                            SeriesBuilder.ParseIntPair(fields(7), .PosX, .PosY)
                            .Values(0) = fields(9)
                            lineNumber = lineNumber + 1
                            If fieldCount >= 10 Then
                                .Mode = CInt(fields(10))
                            End If
                            Select Case .TypeCode
                                ' Up to four parameters come from fields 11 to 14, and any missing
                                ' one is set to 0. For example, a fieldCount of 12 reads Param1
                                ' and Param2 and sets Param3 and Param4 to 0.
                                Case 46, 50, 52, 54, 58, 59, 74
                                    If fieldCount >= 11 Then
                                        .Param1 = IntegerParser.ParseInteger(fields(11))
                                    Else
                                        .Param1 = 0
                                    End If
                                    If fieldCount >= 12 Then
                                        .Param2 = IntegerParser.ParseInteger(fields(12))
                                    Else
                                        .Param2 = 0
                                    End If
                                    If fieldCount >= 13 Then
                                        .Param3 = IntegerParser.ParseInteger(fields(13))
                                    Else
                                        .Param3 = 0
                                    End If
                                    If fieldCount >= 14 Then
                                        .Param4 = IntegerParser.ParseInteger(fields(14))
                                    Else
                                        .Param4 = 0
                                    End If
                                    ' Exit Select leaves only this inner Select, so the caption
                                    ' tag handling after the outer Select still runs.
                                    Exit Select
                                ' These types read only Param1, which defaults to 0 when field 11
                                ' is absent.
                                Case 47, 53, 56, 57, 71, 72, 79, 80, 84, 85, 86
                                    If fieldCount >= 11 Then
                                        .Param1 = IntegerParser.ParseInteger(fields(11))
                                    Else
                                        .Param1 = 0
                                    End If
                                ' Types 60 and 94 read two parameters, each defaulting to 0.
                                Case 60, 94
                                    If fieldCount >= 11 Then
                                        .Param1 = IntegerParser.ParseInteger(fields(11))
                                    Else
                                        .Param1 = 0
                                    End If
                                    If fieldCount >= 12 Then
                                        .Param2 = IntegerParser.ParseInteger(fields(12))
                                    Else
                                        .Param2 = 0
                                    End If
                                ' These types take their caption from field 11 when present. The
                                ' Try discards any exception from that read, so the caption keeps
                                ' its default value.
                                Case 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 75, 77, 81, 82, 83, 95, 96, 103, 104, 105, 106, 107
                                    Try
                                        If fieldCount >= 11 Then
                                            .Caption = fields(11)
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Case 73
                                    ' no values on this parameter
                                Case 78
                                    Try
                                        If fieldCount >= 11 Then
                                            .Caption = fields(11)
                                        End If
                                    Catch ex As Exception
                                    End Try
                                    If fieldCount >= 12 Then
                                        .Param1 = IntegerParser.ParseInteger(fields(12))
                                    End If
                            End Select
                        ' Unlisted types set only KindCount. Caption keeps its default, and Trim
                        ' of a Nothing string returns an empty string, so their display text ends
                        ' up empty.
                        Case Else
                            .KindCount = 0
                    End Select
                    ' InStr positions are 1-based and 0 when a marker is absent. Both markers must
                    ' appear for the tag branch to run.
                    Dim openPos As Integer = InStr(.Caption, StringTable.GetString(1362027))
                    Dim closePos As Integer = InStr(.Caption, StringTable.GetString(1362034))
                    ' And evaluates both sides without short-circuiting; both positions are
                    ' already computed, so that has no further effect.
                    If openPos > 0 And closePos > 0 Then
                        Dim tag As String = ""
                        ' The tag starts three characters after the opening marker's position and
                        ' ends just before the closing marker. For example, openPos 5 and closePos
                        ' 12 give Mid(.Caption, 8, 4), the characters at positions 8 to 11.
                        tag = Mid(.Caption, openPos + 3, closePos - openPos - 3)
                        ' The full sequence of opening marker, tag and closing marker is removed
                        ' from the caption wherever it occurs, using a case-sensitive comparison,
                        ' and the result is trimmed.
                        .Caption = Trim(Replace(.Caption, StringTable.GetString(1362027) & tag & StringTable.GetString(1362034), "", 1, -1, CompareMethod.Binary))
                        ' The tag is upper-cased before comparison, so any letter case matches
                        ' this table string. A match clears the display text entirely.
                        If UCase(tag) = StringTable.GetString(1362041) Then
                            tag = ""
                            .DisplayText = ""
                        Else
                            Dim indent As Integer = 0
                            If tag.Length > 0 Then
                                ' Each leading occurrence of the indent character is stripped and
                                ' counted, and each count adds two spaces. For example, a tag with
                                ' two indent characters before the word Total yields four spaces
                                ' followed by Total.
                                Do While Left(tag, 1) = StringTable.GetString(341362)
                                    tag = Right(tag, tag.Length - 1)
                                    indent = indent + 1
                                Loop
                            End If
                            ' When the tag held nothing but indent characters, the indentation is
                            ' applied to the trimmed caption instead.
                            If tag <> "" Then
                                .DisplayText = Space(indent * 2) & Trim(tag)
                            Else
                                .DisplayText = Space(indent * 2) & Trim(.Caption)
                            End If
                        End If
                    Else
                        ' Without both markers the display text is simply the trimmed caption.
                        .DisplayText = Trim(.Caption)
                    End If
                    ' This substitution runs on every path, including the cleared one. It replaces
                    ' every occurrence using a case-sensitive comparison.
                    .DisplayText = Replace(.DisplayText, StringTable.GetString(199626), StringTable.GetString(199631), 1, -1, CompareMethod.Binary)
                End With
            Else
                ' Too-short lines get TypeCode and Rows of -1 and single-slot value arrays.
                ' Enabled and State were already set above, while caption and display text are
                ' left untouched.
                With cells(row)
                    .TypeCode = -1
                    .Rows = -1
                    .ValueCount = 0
                    ReDim .Defaults(0)
                    ReDim .Values(0)
                End With
            End If
        Next
        ' lines is local to this method, so erasing it releases the handler's text lines once
        ' every row has been converted.
        Erase lines
    End Sub

End Module
End Namespace
