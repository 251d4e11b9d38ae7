' Builds the on-screen normality section of a box-plot report and the text labels for result
' sections. WriteNormalityReport sets the page width and tab rulers, writes the title block and
' heading rows, then writes one row per normality test. Each row comes from a FormatStatistic call
' that fills PlotState, PlotData and RightMargin just before the WriteCells that reads them.
' FormatRowText turns the variable values stored in an entry of _sections2 into a label, treating
' -1.7E+308 as a missing-value marker. WriteModeLines adds note lines whose wording depends on
' _reportKind and on the state of the first section.
#Region "Imports"
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.PowerPacks
#End Region

Namespace Reporting
Partial Friend NotInheritable Class BoxPlotDataBuilder

#Region " Reports "

    ''' <summary>
    ''' Writes five test rows in a fixed order, each reading a statistic and probability from
    ''' _options; every test is judged against the same _options.AlphaAssumptions that the heading
    ''' row prints.
    ''' </summary>
    Private Sub WriteNormalityReport()
        'This creates report that is displayed on the screen
        Dim Ruler As ReportTypes.RulerType

        With _panel 'Standard Code for Report Functions
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(905769))
            ReportSettings.PageLayout.OutputWidth = 10

            'Headings
            _document.FirstSectionTitle = 1
            ReportPrinter.ApplyTabStops(Ruler, _document)

            ReportPrinter.SetRulerSixTabStops(Ruler, 4, 0.5, 3.5, 4.5, 4.8, 6, 7, 8, 0, 1, 1, 0, 0, 0, 0)
            _document.TitleRuler = _rulers(2)

            ReportPrinter.WriteTitleBlock(_document)

            ReportPrinter.ApplyTabStops(Ruler, _document)

            ' Formatting (1, 1) covers only the section title and heading rows; it is switched
            ' back to (0, 0) before the statistic rows.
            ReportPrinter.ApplyFormatting(_document, 1, 1)

            ReportPrinter.WriteSectionTitle(StringTable.GetString(905832), 0, _document)
            ReportPrinter.WriteBlankLine(_document)

            'print notes
            ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(800326), 0, _document)
            'print note - alpha level
            ReportPrinter.WriteCells(StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(905903), 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(437238), 0, StringTable.GetString(340278), 0, StringTable.GetString(817308), 0, StringTable.GetString(898812) & _options.AlphaAssumptionsStr & StringTable.GetString(898819), 0, _document)

            ReportPrinter.ApplyFormatting(_document, 0, 0)

            ' The WriteCells that follows reads PlotState, PlotData and RightMargin as this call
            ' leaves them, so each FormatStatistic call must come directly before its own row.
            Me.FormatStatistic(_options.SWilk, _options.SWilkProb, PlotState, PlotData, _options.AlphaAssumptions, RightMargin, _options.Fmt(12), _options.Fmt(8))

            ' Choose picks the last cell by RightMargin: 1 gives an empty cell, and 2 and 3 give
            ' the two marker strings. Any other value makes Choose return Nothing. _rowCounter is
            ' passed as the format argument for both numeric cells.
            ReportPrinter.WriteCells(StringTable.GetString(905940), 0, PlotState, _rowCounter, PlotData, _rowCounter, Choose(RightMargin, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)

            Me.FormatStatistic(_options.AD, _options.ADProb, PlotState, PlotData, _options.AlphaAssumptions, RightMargin, _options.Fmt(12), _options.Fmt(8))

            ReportPrinter.WriteCells(StringTable.GetString(816586), 0, PlotState, _rowCounter, PlotData, _rowCounter, Choose(RightMargin, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)

            Me.FormatStatistic(_options.Ntd.Sb1z, _options.Ntd.Sb1Prob, PlotState, PlotData, _options.AlphaAssumptions, RightMargin, _options.Fmt(12), _options.Fmt(8))

            ReportPrinter.WriteCells(StringTable.GetString(905965), 0, PlotState, _rowCounter, PlotData, _rowCounter, Choose(RightMargin, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)

            Me.FormatStatistic(_options.Ntd.B2z, _options.Ntd.B2prob, PlotState, PlotData, _options.AlphaAssumptions, RightMargin, _options.Fmt(12), _options.Fmt(8))

            ReportPrinter.WriteCells(StringTable.GetString(906004), 0, PlotState, _rowCounter, PlotData, _rowCounter, Choose(RightMargin, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)

            Me.FormatStatistic(_options.Ntd.OmniK, _options.Ntd.OmniProb, PlotState, PlotData, _options.AlphaAssumptions, RightMargin, _options.Fmt(12), _options.Fmt(8))

            ReportPrinter.WriteCells(StringTable.GetString(906043), 0, PlotState, _rowCounter, PlotData, _rowCounter, Choose(RightMargin, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _document)

            ' Section breaks close the block after the fifth test row.
            ReportPrinter.WriteSectionBreaks(_document)
        End With
    End Sub


#End Region

    '   '********************************************************************
    Private Function FormatRowText(ByVal d As Integer, ByVal e As Integer) As String
        'd = result index, e = kind of label
        Dim i, n As Integer
        Dim StringClose As String
        Dim CloseFlag As Boolean
        Dim sVar As String

        With _sections2(d)
            ' The result is assigned only inside this check, so a section with no variables
            ' returns Nothing.
            If .NVars > 0 Then
                sVar = ""
                ' CloseFlag stays True only when every Vars entry up to NumNXVars equals the
                ' -1.7E+308 marker. In that case one shared suffix is added at the end instead of
                ' a suffix for each variable.
                CloseFlag = True
                StringClose = ""
                For i = 1 To _options.NumNXVars
                    If .Vars(i) <> -1.7E+308 Then
                        CloseFlag = False
                        Exit For
                    End If
                Next i
                For n = 1 To _options.NumNXVars
                    If .IsVars(n) Then
                        ' When some values are present, each included variable gets its own
                        ' suffix: the 902795 string if its Vars value is the marker, otherwise an
                        ' empty string.
                        If Not CloseFlag Then
                            If .Vars(n) = -1.7E+308 Then
                                StringClose = StringTable.GetString(902795)
                            Else
                                StringClose = ""
                            End If
                        End If
                        ' A variable is listed only when IsVars marks it and its VarsOD value is
                        ' not the marker. The text is the name, a separator, the value formatted
                        ' with Fmt(5), the suffix, the interaction symbol and a trailing string.
                        If .VarsOD(n) <> -1.7E+308 Then
                            sVar = sVar & _options.XVars(n).VarName & StringTable.GetString(567839) & ValueFormatter.FormatValue(.VarsOD(n), _options.Fmt(5)) & StringClose & DataTypes.InteractionSymbol & StringTable.GetString(50054)
                        End If
                    End If
                Next n
                ' Trimming first means the character dropped next is the last non-space character.
                sVar = Trim(sVar)
                sVar = Left(sVar, sVar.Length - 1) 'get rid of last separator
                ' When all values are marked missing, the single-variable and multi-variable cases
                ' get different closing strings.
                If .NVars = 1 Then
                    sVar = sVar & If(CloseFlag, StringTable.GetString(902795), "")
                Else
                    sVar = sVar & If(CloseFlag, StringTable.GetString(902810), "")
                End If

                ' e chooses the prefix. For 3, 4 or any other value, the variable text is returned
                ' without a prefix.
                Select Case e
                    Case 0
                        If .NVars = 1 Then
                            ' The label number is 1-based: d = 0 prints 1, and d = 2 prints 3.
                            sVar = StringTable.GetString(902827) & (d + 1) & StringTable.GetString(476397) & sVar
                        Else
                            sVar = StringTable.GetString(902860) & (d + 1) & StringTable.GetString(476397) & sVar
                        End If
                    Case 1
                        sVar = Space(1) & StringTable.GetString(902895) & sVar
                    Case 2
                        If .NVars = 1 Then
                            sVar = StringTable.GetString(902900) & sVar
                        Else
                            sVar = StringTable.GetString(902923) & sVar
                        End If
                    Case 3
                    Case 4
                End Select
                FormatRowText = sVar
            End If
        End With
    End Function


    '------------------------
    Private Sub WriteModeLines()
        ' Only kinds 427, 429 and 430 write anything, and each branch that writes starts with a
        ' blank line.
        Select Case _reportKind
            Case 427
                ' Kind 427 needs a valid first section. It writes four lines when that section has
                ' at least one variable and three lines otherwise.
                If _sections2(0).Valid Then
                    ReportPrinter.WriteBlankLine(_document)
                    If _sections2(0).NVars >= 1 Then
                        ReportPrinter.WriteCells(StringTable.GetString(902948), 0, _document)
                        ReportPrinter.WriteCells(StringTable.GetString(903176), 0, _document)
                        ReportPrinter.WriteCells(StringTable.GetString(903386), 0, _document)
                        ReportPrinter.WriteCells(StringTable.GetString(903610), 0, _document)
                    Else
                        ReportPrinter.WriteCells(StringTable.GetString(903838), 0, _document)
                        ReportPrinter.WriteCells(StringTable.GetString(904048), 0, _document)
                        ReportPrinter.WriteCells(StringTable.GetString(904250), 0, _document)
                    End If
                End If
            ' Kinds 429 and 430 share three lines when the first section is valid. When the
            ' section is invalid but has variables, one kind-specific line is followed by two
            ' shared lines; otherwise nothing is written.
            Case 429, 430
                If _sections2(0).Valid Then
                    ReportPrinter.WriteBlankLine(_document)
                    ReportPrinter.WriteCells(StringTable.GetString(904331), 0, _document)
                    ReportPrinter.WriteCells(StringTable.GetString(904543), 0, _document)
                    ReportPrinter.WriteCells(StringTable.GetString(904761), 0, _document)
                ElseIf _sections2(0).NVars >= 1 Then
                    ReportPrinter.WriteBlankLine(_document)
                    Select Case _reportKind
                        Case 429
                            ReportPrinter.WriteCells(StringTable.GetString(904909), 0, _document)
                        Case 430
                            ReportPrinter.WriteCells(StringTable.GetString(905127), 0, _document)
                    End Select
                    ReportPrinter.WriteCells(StringTable.GetString(905347), 0, _document)
                    ReportPrinter.WriteCells(StringTable.GetString(905567), 0, _document)
                End If
        End Select
    End Sub
End Class
End Namespace
