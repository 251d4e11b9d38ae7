' Keeps a most-recently-used list of up to 20 existing file paths for each list number e in the
' settings store, and copies cell layout values into their defaults. AddRecent reads the current
' list through CollectPageNames, moves or inserts the path at slot 1, saves the count and entries,
' then passes the list to PopulateButtons.
Namespace Reporting
Partial Module ButtonMetrics

    Public Sub AddRecent(ByVal d As String, ByVal e As Integer)

        Dim g As Integer
        Dim i As Integer

        ' Only a non-empty path to an existing file is recorded.
        If d > "" Then
            If FileHelper.FileExists(d) Then

                Dim j(0) As String
                CollectPageNames(i, j, e)
                g = 0
                For k = 1 To i
                    ' Case-insensitive match; g ends as the last matching slot, or 0 when the path
                    ' is new.
                    If UCase(j(k)) = UCase(d) Then g = k
                Next k

                Select Case g

                    Case 0
                        ' A new path pushes every entry down one slot, dropping slot 20; with 20
                        ' entries the count reaches 21 and is capped to 20 below.
                        For k = 20 To 2 Step -1
                            j(k) = j(k - 1)
                        Next k
                        j(1) = d
                        i = i + 1
                    Case Else
                        ' A known path at slot g shifts slots 1 to g-1 down over it, so the count
                        ' is unchanged; g=3 gives d, old1, old2, old4.
                        For k = g To 2 Step -1
                            j(k) = j(k - 1)
                        Next k
                        j(1) = d
                End Select

                If i > 20 Then i = 20

                ' The count goes under a section named by a fixed prefix plus e, so each list
                ' number is stored apart.
                DpiScaler.SaveSetting( _
                DpiScaler.ConfigStore.Settings, _
                StringTable.GetString(1361932) & e, StringTable.GetString(191240), CStr(i), True)

                For k = 1 To i
                    DpiScaler.SaveSetting( _
                    DpiScaler.ConfigStore.Settings, _
                    StringTable.GetString(1361932) & e, StringTable.GetString(253749) & k, j(k), True)
                Next k

                PopulateButtons(i, j, e)

                Array.Clear(j, 0, j.Length)

            End If
        End If

    End Sub

    ''' <summary>Keeps each field's layout values as its defaults, before a template replaces them.</summary>
    Public Sub CopyEntries( _
    ByRef d() As ReportTypes.CellRecord, _
    ByRef e As Integer)

        On Error Resume Next

        ' Records run from 1 to e; On Error Resume Next lets a failing copy skip on without
        ' stopping the loop.
        For x = 1 To e
            With d(x)
                For y = 0 To .ValueCount
                    .Defaults(y) = .Values(y)
                Next y
            End With
        Next x

    End Sub

End Module
End Namespace
