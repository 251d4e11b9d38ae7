' Lays out a titled block of pictures on the report, placing them in rows whose width is chosen by
' he.PictureSizeFlag. Both routines measure the first picture to set OutputWidth, write the title
' block and a heading, register the section with AddSectionEntry, then insert each picture. For
' each picture, he.BeforeTab decides whether a tab comes before it and he.AfterLF whether a line
' break follows it. After each line break except the last, CurrentPage + OutputWidth is compared
' with PageLimit, and the title block is written again when the next row would pass the limit. The
' he record is carried by reference through every call, so values left in it affect all later
' output.
Imports Reporting.ReportTypes
Imports Reporting.ReportSettings
Imports Reporting.ReportSettings.PageLayout
Imports Reporting.StringTable

Namespace Reporting
Partial Module ReportPrinter


    '////////////////////////////////////
    Sub WritePictureSection(ByRef pictureCount As Integer, ByRef sectionName As String, ByRef plusMinusText As String, ByRef totalText As String, _
            ByRef listRow As Integer, ByRef listStart As Integer, ByRef rulerIndex As Integer, _
            ByRef pictureNames() As String, ByRef listLevel As Integer, ByRef captionNames() As String, _
            ByRef rulers() As RulerType, ByRef sections() As SectionListType, ByRef he As HeType)

        ' Position of the current picture within its row, reset to 0 when a row is closed.
        Dim columnCounter As Integer
        Dim pictureIndex As Integer
        Dim shortText As String
        Dim fullText As String

        ' A zero or negative count writes nothing, not even the title, and also avoids reading
        ' pictureNames(1), since the picture arrays are read from index 1.
        If pictureCount <= 0 Then Return

        ' Draw Regular Man Total String---     
        he.WmfName = pictureNames(1)            ' Retrieve BLANK Pic Size
        ' The first picture is measured, and its scaled height is used as the row height for the
        ' page-fit checks of every row that follows.
        ScalePicture(he)
        ' The row height gets a margin of 3. For example, a height of 40 at a scale of 0.5 gives
        ' CInt(23.0) = 23.
        OutputWidth = CInt(he.PictureHeight * PictureScale + 3)
        ' The title ruler is taken from rulers(1) only when none has been set yet, and it is
        ' stored in he so later calls reuse it.
        If he.TitleRuler.Style Is Nothing Then
            ApplyTabStops(rulers(1), he)       ' Retrieve Title Caption Ruler
            he.TitleRuler = rulers(1)
        End If
        ' The title block is written with the title ruler, before the picture ruler from
        ' rulerIndex replaces it.
        WriteTitleBlock(he)
        ApplyTabStops(rulers(rulerIndex), he)
        ApplyFormatting(he, 1, 1)

        ' Add Total Count to String (Default to Blank)
        shortText = sectionName
        ' The total is appended only when totalText is not empty, wrapped between two table
        ' strings. With sectionName "A" and totalText "5", the result is "A" + string 49370 + "5"
        ' + string 36888.
        fullText = sectionName + If(totalText <> "", GetString(49370) + totalText + GetString(36888), "")
        ' When CountMode is 0, both forms carry the total; otherwise the short form is the bare
        ' section name.
        If CountMode = 0 Then shortText = fullText
        WriteSection(shortText, fullText, 0, he)

        ' Color the ADDITIONS Red and Bold
        If plusMinusText <> "" Then               ' Add Plus Minus Count to String (Default to Blank)
            ' The plus/minus text is written only when shortText does not already end with it,
            ' which avoids printing it twice.
            If Right(shortText, plusMinusText.Length) <> plusMinusText Then
                he.Color = Color.FromArgb(AdditionColor)
                WriteCells(plusMinusText, 0, he)
                ' The colour is reset to Nothing so that later cells are not drawn in the addition
                ' colour.
                he.Color = Nothing
            End If
        End If
        '===============
        AddSectionEntry(listStart, listRow, listLevel, sections)          ' Go over ADDITIONS Ruler - Prepare For Next Line
        ' The heading was written with formatting (1, 1); (0, 0) is restored before the blank line
        ' and the pictures.
        ApplyFormatting(he, 0, 0)
        WriteCells("", 0, he)

        ' The flag selects the number of pictures per row: 3 for codes 3 and 13, 4 for 4 and 14,
        ' one per row for the twelve listed codes, and two for any other value.
        Select Case he.PictureSizeFlag
            Case 3, 13 'Draw The Word "MEN"  In The Middle Of Words
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Three per row: column 1 has no tab and no break, column 2 has a tab, and
                    ' column 3 has a tab, a break and a counter reset. Seven pictures give rows of
                    ' 3, 3 and 1.
                    Select Case columnCounter
                        Case 1
                            he.BeforeTab = 0 : he.AfterLF = 0
                        Case 2
                            he.BeforeTab = 1 : he.AfterLF = 0
                        Case Else
                            he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    ' The final picture always ends its line, even in a partly filled row, so the
                    ' output after the loop starts on a new line.
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ' The picture ruler is applied again after every insertion, before any title
                    ' block is written for the next row.
                    ApplyTabStops(rulers(rulerIndex), he)
                    ' The fit check runs only when a row has just ended and more pictures remain.
                    ' With CurrentPage 700, OutputWidth 23 and PageLimit 720, 723 > 720, so the
                    ' title block is written again before the next row.
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case 4, 14 'Draw The Word "Person Made Record"  In The Middle Of Words
                ' These starting values are overwritten on the first pass, when the counter
                ' reaches 1.
                he.BeforeTab = 0 : he.AfterLF = 1
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Four per row: column 1 has no tab, columns 2 and 3 have a tab but no break,
                    ' and column 4 has a tab, a break and a counter reset.
                    Select Case columnCounter
                        Case 1 : he.BeforeTab = 0 : he.AfterLF = 0
                        Case 2, 3 : he.BeforeTab = 1 : he.AfterLF = 0
                        Case Else : he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case 1, 5, 8, 11, 17, 20, 2, 6, 9, 12, 18, 21
                ' AfterLF stays 1, so every picture ends its own line and the fit check runs after
                ' every picture but the last.
                he.BeforeTab = 0 : he.AfterLF = 1
                For pictureIndex = 1 To pictureCount                                        ' Draw Strings on Two Lines
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case Else
                ' Both flags start at 1 so that the first toggle gives (0, 0). Three pictures then
                ' give (0, 0), (1, 1) and (0, 1), the last break being forced.
                he.BeforeTab = 1 : he.AfterLF = 1
                For pictureIndex = 1 To pictureCount
                    ' Flipping both flags each pass alternates between a left picture with no
                    ' break and a tabbed right picture that ends the row, which gives two per row.
                    If he.BeforeTab = 0 Then he.BeforeTab = 1 Else he.BeforeTab = 0
                    If he.AfterLF = 0 Then he.AfterLF = 1 Else he.AfterLF = 0
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
        End Select
        '================
        If CurrentPage + 2 < PageLimit Then
            If sectionName <> "" Then             'Draw last Total String then move one down
                WriteBlankLine(he)
            End If
        End If

    End Sub


    '////////////////////////////////////
    Sub WritePictureList(ByRef pictureCount As Integer, ByRef sectionName As String, ByRef listRow As Integer, ByRef listStart As Integer, _
            ByRef rulerIndex As Integer, ByRef pictureNames() As String, ByRef listLevel As Integer, _
            ByRef captionNames() As String, ByRef rulers() As RulerType, ByRef sections() As SectionListType, _
           ByRef he As HeType, ByRef continued As Integer)

        Dim columnCounter As Integer
        Dim pictureIndex As Integer

        ' Same guard as in WritePictureSection; an empty list writes nothing and pictureNames(1)
        ' is never read.
        If pictureCount <= 0 Then Return

        ' Draw Regular Man Total String---     
        he.WmfName = pictureNames(1)    ' Retrieve BLANK Pic Size
        ScalePicture(he)
        ' Unlike WritePictureSection, no margin is added here; 0.5 is added before CInt. A height
        ' of 40 at a scale of 0.5 gives CInt(20.5) = 20, because CInt rounds halves to the even
        ' number.
        OutputWidth = CInt(he.PictureHeight * PictureScale + 0.5)
        If he.TitleRuler.Style Is Nothing Then
            ApplyTabStops(rulers(1), he)                      ' Retrieve Title Caption Ruler
            he.TitleRuler = rulers(1)
        End If

        WriteTitleBlock(he)
        ApplyTabStops(rulers(rulerIndex), he)
        ApplyFormatting(he, 1, 1)     ' Center Justify Man Count Heading
        ' A continued of 0 writes the full heading: a blank line, the section name in both forms,
        ' and table string 557618. Any other value skips the heading, so a continued list goes
        ' straight to its pictures.
        If continued = 0 Then
            WriteCells("", 0, he)                              ' ST# - Blank Section Text Line
            WriteSection(sectionName, sectionName, 0, he)     ' ST# - Section Name
            ApplyFormatting(he, 0, 0)      ' Left Justify 
            WriteCells(GetString(557618), 0, he)     ' ST# - man number discription
        End If

        ' The section entry is added whether or not the list is a continuation.
        AddSectionEntry(listStart, listRow, listLevel, sections)          ' Go over ADDITIONS Ruler - Prepare For Next Line
        ApplyFormatting(he, 0, 0)      ' Left Justify 
        ' The blank separator line is also skipped on a continuation, so continued pictures follow
        ' directly after the title block.
        If continued = 0 Then WriteCells("", 0, he)                                     ' ST# - Blank Section Text Line

        ' In each of the three groups 100-109, 110-119 and 120-129, a last digit d gives d + 2
        ' pictures per row: 100 gives 2, 104 gives 6 and 109 gives 11. All three groups behave the
        ' same here.
        Select Case he.PictureSizeFlag 'Draw The Word "Person Made Record"  In The Middle Of Words
            Case 100, 110, 120
                he.BeforeTab = 0 : he.AfterLF = 1
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Two per row: five pictures give (0, 0), (1, 1), (0, 0), (1, 1) and then (0,
                    ' 1) with the break forced on the last.
                    Select Case columnCounter
                        Case 1 : he.BeforeTab = 0 : he.AfterLF = 0
                        Case Else : he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case 101, 111, 121
                he.BeforeTab = 0 : he.AfterLF = 1
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Three per row; the Case Else branch closes the row and resets the counter.
                    Select Case columnCounter
                        Case 1 : he.BeforeTab = 0 : he.AfterLF = 0
                        Case 2 : he.BeforeTab = 1 : he.AfterLF = 0
                        Case Else : he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case 102, 112, 122
                he.BeforeTab = 0 : he.AfterLF = 1
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Four per row: column 1 is untabbed, columns 2 and 3 are tabbed, and column 4
                    ' closes the row.
                    Select Case columnCounter
                        Case 1 : he.BeforeTab = 0 : he.AfterLF = 0
                        Case 2, 3 : he.BeforeTab = 1 : he.AfterLF = 0
                        Case Else : he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case 103, 113, 123
                he.BeforeTab = 0 : he.AfterLF = 1
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Five per row; only the last column of each row sets AfterLF, so the fit
                    ' check runs once per row.
                    Select Case columnCounter
                        Case 1 : he.BeforeTab = 0 : he.AfterLF = 0
                        Case 2, 3, 4 : he.BeforeTab = 1 : he.AfterLF = 0
                        Case Else : he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case 104, 114, 124
                he.BeforeTab = 0 : he.AfterLF = 1
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Six per row; the first column of each row is untabbed, and each later column
                    ' is preceded by a tab.
                    Select Case columnCounter
                        Case 1 : he.BeforeTab = 0 : he.AfterLF = 0
                        Case 2, 3, 4, 5 : he.BeforeTab = 1 : he.AfterLF = 0
                        Case Else : he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case 105, 115, 125
                he.BeforeTab = 0 : he.AfterLF = 1
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Seven per row; a partly filled last row still ends with a break because of
                    ' the forced AfterLF below.
                    Select Case columnCounter
                        Case 1 : he.BeforeTab = 0 : he.AfterLF = 0
                        Case 2, 3, 4, 5, 6 : he.BeforeTab = 1 : he.AfterLF = 0
                        Case Else : he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case 106, 116, 126
                he.BeforeTab = 0 : he.AfterLF = 1
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Eight per row; the counter returns to 0 on the eighth picture so that the
                    ' next one starts a fresh row.
                    Select Case columnCounter
                        Case 1 : he.BeforeTab = 0 : he.AfterLF = 0
                        Case 2, 3, 4, 5, 6, 7 : he.BeforeTab = 1 : he.AfterLF = 0
                        Case Else : he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case 107, 117, 127
                he.BeforeTab = 0 : he.AfterLF = 1
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Nine per row, following the same pattern as the codes above.
                    Select Case columnCounter
                        Case 1 : he.BeforeTab = 0 : he.AfterLF = 0
                        Case 2, 3, 4, 5, 6, 7, 8 : he.BeforeTab = 1 : he.AfterLF = 0
                        Case Else : he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case 108, 118, 128
                he.BeforeTab = 0 : he.AfterLF = 1
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Ten per row.
                    Select Case columnCounter
                        Case 1 : he.BeforeTab = 0 : he.AfterLF = 0
                        Case 2, 3, 4, 5, 6, 7, 8, 9 : he.BeforeTab = 1 : he.AfterLF = 0
                        Case Else : he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case 109, 119, 129
                he.BeforeTab = 0 : he.AfterLF = 1
                columnCounter = 0
                For pictureIndex = 1 To pictureCount
                    columnCounter += 1
                    ' Eleven per row, the widest layout.
                    Select Case columnCounter
                        Case 1 : he.BeforeTab = 0 : he.AfterLF = 0
                        Case 2, 3, 4, 5, 6, 7, 8, 9, 10 : he.BeforeTab = 1 : he.AfterLF = 0
                        Case Else : he.BeforeTab = 1 : he.AfterLF = 1 : columnCounter = 0
                    End Select
                    If pictureIndex = pictureCount Then he.AfterLF = 1
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
            Case Else
                ' Any flag outside the listed codes, such as 0, prints one picture per line with
                ' no tab.
                he.BeforeTab = 0 : he.AfterLF = 1
                For pictureIndex = 1 To pictureCount
                    he.WmfName = pictureNames(pictureIndex)
                    InsertPicture(he)
                    ApplyTabStops(rulers(rulerIndex), he)
                    ' Because AfterLF is always 1 here, the page-fit check runs after every
                    ' picture except the last.
                    If he.AfterLF = 1 And pictureIndex < pictureCount Then
                        If CurrentPage + OutputWidth > PageLimit Then WriteTitleBlock(he)
                    End If
                Next pictureIndex
        End Select
    End Sub

End Module
End Namespace
