' Writes a report section that checks a computed interval against two sets of limits, using data
' from two columns. It first sets up the page and heading rows on HeData through ReportPrinter. It
' then derives ZScore and Sigma from the two column means and prints two verdict rows: one against
' SecondSample's limits and one against the symmetric range -Phi to Phi. Each verdict is kept in a
' shared field, TieCount or IterationCount, and the later detail tables read those fields, so the
' rows must be written first. When both columns have measurements and Chi is nonzero, two summary
' tables repeat the inputs and verdicts through PatternCatalog.
#Region "compiler options"
Option Explicit On
Option Infer Off
#End Region

Namespace Reporting

    Partial Friend NotInheritable Class ScatterPlotBuilder

#Region "Reports"

        Private Sub WriteEquivalenceLimits()

            'Load Variables
            HeData.FirstSectionTitle = 1
            ' The font size depends only on whether Chi is nonzero, the same flag that later
            ' decides whether the detail tables are printed.
            With ReportSettings.PageLayout
                .FontSize = If(Chi <> 0, 19, 8)
            End With
            ' The first ruler is passed again to both detail tables at the end, so the title and
            ' the tables share one layout.
            HeData.TitleRuler = _rulers(1)

            'Execute the Page Title Command
            ReportPrinter.WriteTitleBlock(HeData)

            'Execute the SubTitle Command
            ReportPrinter.ApplyTabStops(_rulers(5), HeData)

            'Execute the ColSelect Command
            ReportPrinter.ApplyFormatting(HeData, 1, 1)

            'Execute the Text Command
            ReportPrinter.WriteSection(StringTable.GetString(636637), 0, HeData)

            'Execute the TextClear Command
            ReportPrinter.WriteBlankLine(HeData)

            ' Three heading rows follow. Each WriteRow call takes text/offset pairs and ends with
            ' HeData, and OutputPath is appended to two of the column headings.
            ReportPrinter.WriteRow("", 0, _
               StringTable.GetString(84070), 0, _
               StringTable.GetString(416322) & OutputPath, 0, _
               StringTable.GetString(416393) & OutputPath, 0, _
               StringTable.GetString(84133), 0, _
               StringTable.GetString(962683), 0, HeData)

            ReportPrinter.WriteRow("", 0, _
               StringTable.GetString(962660), 0, _
               StringTable.GetString(840363), 0, _
               StringTable.GetString(840363), 0, _
               StringTable.GetString(962660), 0, _
               StringTable.GetString(962660), 0, HeData)

            ReportPrinter.WriteRow(StringTable.GetString(869722), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _defaultLabel, 0, HeData)

            ' This turns formatting back off before the data rows, undoing the
            ' ApplyFormatting(HeData, 1, 1) applied to the heading.
            ReportPrinter.ApplyFormatting(HeData, 0, 0)

            'Text Command
            _centerX = (_columns(1).Values(1).Mean + _columns(2).Values(2).Mean) / 2.0#
            ' With nonzero DegreesOfFreedom, Tolerance and LowerBound are read as percentages of
            ' _centerX, which averages Values(1) of column 1 and Values(2) of column 2. Example:
            ' means 10 and 12 give _centerX 11, so Tolerance 5 gives Sigma 0.55 and LowerBound -5
            ' gives ZScore -0.55.
            If DegreesOfFreedom <> 0 Then
                Sigma = _centerX * (Tolerance / 100.0#)
                ZScore = _centerX * (LowerBound / 100.0#)
            Else
                ' In absolute mode both bounds pass through unchanged and _centerX plays no part.
                Sigma = Tolerance
                ZScore = LowerBound
            End If

            'Display First Column Row.
            ReDim _cellValues(7)
            ' Slots 1 to 6 of _cellValues hold the six printed columns, and slots 0 and 7 are not
            ' written here.
            _cellValues(1) = StringTable.GetString(972275)
            _cellValues(2) = ValueFormatter.FormatValue(ZScore, FileName)
            _cellValues(3) = ValueFormatter.FormatValue(SecondSample.LowerLimit, FileName)
            _cellValues(4) = ValueFormatter.FormatValue(SecondSample.UpperLimit, FileName)
            _cellValues(5) = ValueFormatter.FormatValue(Sigma, FileName)
            ' The first verdict string is chosen only when SecondSample's interval lies strictly
            ' inside ZScore..Sigma, so equal endpoints fail. With ZScore -0.55, Sigma 0.55 and
            ' limits -0.3 and 0.4 the test passes and TieCount becomes 1.
            If ZScore < SecondSample.LowerLimit And Sigma > SecondSample.UpperLimit Then
                _cellValues(6) = StringTable.GetString(199614)
                TieCount = 1
            Else
                _cellValues(6) = StringTable.GetString(199621)
                TieCount = 0
            End If
            ' The last three cells are placed at Offset2 rather than 0.
            ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, HeData)

            'Display Second Column Row
            _cellValues(1) = StringTable.GetString(972302)
            _cellValues(2) = ValueFormatter.FormatValue(ZScore, FileName)
            _cellValues(3) = ValueFormatter.FormatValue(-Phi, FileName)
            _cellValues(4) = ValueFormatter.FormatValue(Phi, FileName)
            _cellValues(5) = ValueFormatter.FormatValue(Sigma, FileName)
            ' This repeats the same strict containment test against -Phi..Phi, and IterationCount
            ' keeps the result for the second detail table. With Phi 0.6 and Sigma 0.55 the test
            ' fails, because Sigma must exceed Phi.
            If ZScore < -Phi And Sigma > Phi Then
                _cellValues(6) = StringTable.GetString(199614)
                IterationCount = 1
            Else
                _cellValues(6) = StringTable.GetString(199621)
                IterationCount = 0
            End If
            ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, HeData)

            'Text Command for Fix Show Terms In New Line
            Dim InputString(4) As String
            ' The five pieces are joined by String.Concat into one line, with Mean and Median
            ' formatted using GroupName as the format string.
            InputString(0) = StringTable.GetString(973517)
            InputString(1) = Format(Mean, GroupName)
            InputString(2) = StringTable.GetString(973562)
            InputString(3) = Format(Median, GroupName)
            InputString(4) = StringTable.GetString(198807)
            ReportPrinter.WriteCells(String.Concat(InputString), 0, HeData)

            ' Detail tables appear only when both columns have at least one measurement and Chi is
            ' nonzero; otherwise the section ends after the Mean/Median line.
            If _columns(1).ColumnMeasure.Count > 0.0# And _columns(2).ColumnMeasure.Count > 0.0# And Chi <> 0 Then
                ' Only index 1 of Categories carries text, and JoinText builds it up piece by
                ' piece.
                ReDim Categories(1)
                Categories(1) = StringTable.GetString(972358)

                ' Arrays are reference types, so InputString = Categories makes both names share
                ' one array, and each following append lands in Categories(1). The earlier
                ' five-element InputString is no longer referenced.
                InputString = Categories
                InputString(1) = InputString(1) & StringTable.GetString(973583)
                InputString = Categories
                InputString(1) = InputString(1) & StringTable.GetString(972641)
                InputString = Categories
                InputString(1) = InputString(1) & StringTable.GetString(972732)
                InputString = Categories
                InputString(1) = InputString(1) & StringTable.GetString(972898)

                ' TieCount, set by the first verdict row, picks which pair of texts is joined
                ' here.
                If TieCount = 1 Then
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), StringTable.GetString(973044), StringTable.GetString(5586))
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), StringTable.GetString(973073), StringTable.GetString(5586))
                Else
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), StringTable.GetString(973096), StringTable.GetString(5586))
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), StringTable.GetString(973145), StringTable.GetString(5586))
                End If
                ' Column counts, _currentValue, the limits, ZScore and Sigma are added in order.
                ' The joins from _currentValue onward pass an empty last argument, where the
                ' earlier joins pass the string with id 5586.
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966940), CStr(_columns(1).ColumnMeasure.Count), StringTable.GetString(5586))
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966949), CStr(_columns(2).ColumnMeasure.Count), StringTable.GetString(5586))
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568207), Format(_currentValue, ""), "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973176), ValueFormatter.FormatValue(SecondSample.LowerLimit, FileName), "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973185), ValueFormatter.FormatValue(SecondSample.UpperLimit, FileName), "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(885213), ValueFormatter.FormatValue(ZScore, FileName), "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973194), ValueFormatter.FormatValue(Sigma, FileName), "")
                ' The first table is written with a title string, while the second passes an empty
                ' title.
                PatternCatalog.WriteTable(0, StringTable.GetString(965283), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)

                ReportPrinter.WriteBlankLine(HeData)

                'Fix Show Terms In New Line
                Categories(1) = StringTable.GetString(972358)
                InputString = Categories
                ' These appends reach Categories(1) through the shared array. Of the appended
                ' pieces, only this first one differs from the first table's.
                InputString(1) = InputString(1) & StringTable.GetString(973755)
                InputString = Categories
                InputString(1) = InputString(1) & StringTable.GetString(972641)
                InputString = Categories
                InputString(1) = InputString(1) & StringTable.GetString(972732)
                InputString = Categories
                InputString(1) = InputString(1) & StringTable.GetString(972898)
                ' IterationCount from the Phi row selects the verdict texts here, and the printed
                ' limits become -Phi and Phi.
                If IterationCount = 1 Then
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), StringTable.GetString(973044), StringTable.GetString(5586))
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), StringTable.GetString(973073), StringTable.GetString(5586))
                Else
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), StringTable.GetString(973096), StringTable.GetString(5586))
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), StringTable.GetString(973145), StringTable.GetString(5586))
                End If
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966940), CStr(_columns(1).ColumnMeasure.Count), StringTable.GetString(5586))
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966949), CStr(_columns(2).ColumnMeasure.Count), StringTable.GetString(5586))
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568207), Format(_currentValue, ""), "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973176), ValueFormatter.FormatValue(-Phi, FileName), "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973185), ValueFormatter.FormatValue(Phi, FileName), "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(885213), ValueFormatter.FormatValue(ZScore, FileName), "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973194), ValueFormatter.FormatValue(Sigma, FileName), "")
                PatternCatalog.WriteTable(0, "", 0, 7, Categories, 1, 1, _rulers(1), "", HeData)
            End If

            ' Section breaks are written whether or not the detail tables were printed.
            ReportPrinter.WriteSectionBreaks(HeData)

        End Sub

#End Region

    End Class

End Namespace
