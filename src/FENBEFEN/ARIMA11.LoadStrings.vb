' Builds the class's table of display labels by looking up each entry by number in the shared
' reporting string table. A single pass replaces _labels with a fresh array and fills slots 1 to
' 68 in order, one GetString call per slot. The slot index is what the rest of the class uses to
' find a label, and the id beside it chooses the text.
Option Strict Off
Option Explicit On
Imports System

Namespace FENBEFEN
Partial Public NotInheritable Class ARIMA11

    ''' <summary>
    ''' The whole array is reassigned, so calling this again throws away any labels that were set in
    ''' _labels since the last call and reloads every slot from the string table.
    ''' </summary>
    Private Sub LoadStrings()
        ' In Visual Basic, New String(69) sets the upper bound to 69, which gives 70 elements
        ' indexed 0 to 69. Only slots 1 to 68 are assigned below, so _labels(0) and _labels(69)
        ' stay Nothing.
        _labels = New String(69) {}
        ' The ids do not follow the slot numbers. To add a label, take a free slot and give it its
        ' own id, and leave the existing index-to-id pairs unchanged.
        _labels(1) = Reporting.StringTable.GetString(822223)
        _labels(2) = Reporting.StringTable.GetString(811902)
        _labels(3) = Reporting.StringTable.GetString(221403)
        _labels(4) = Reporting.StringTable.GetString(340341)
        _labels(5) = Reporting.StringTable.GetString(822248)
        _labels(6) = Reporting.StringTable.GetString(204463)
        _labels(7) = Reporting.StringTable.GetString(822299)
        _labels(8) = Reporting.StringTable.GetString(811815)
        _labels(9) = Reporting.StringTable.GetString(796405)
        _labels(10) = Reporting.StringTable.GetString(128886)
        _labels(11) = Reporting.StringTable.GetString(822332)
        _labels(12) = Reporting.StringTable.GetString(822367)
        _labels(13) = Reporting.StringTable.GetString(799954)
        _labels(14) = Reporting.StringTable.GetString(800643)
        _labels(15) = Reporting.StringTable.GetString(799963)
        _labels(16) = Reporting.StringTable.GetString(822392)
        _labels(17) = Reporting.StringTable.GetString(553675)
        _labels(18) = Reporting.StringTable.GetString(423281)
        _labels(19) = Reporting.StringTable.GetString(822425)
        _labels(20) = Reporting.StringTable.GetString(808514)
        _labels(21) = Reporting.StringTable.GetString(812395)
        _labels(22) = Reporting.StringTable.GetString(812414)
        _labels(23) = Reporting.StringTable.GetString(812435)
        _labels(24) = Reporting.StringTable.GetString(804620)
        _labels(25) = Reporting.StringTable.GetString(57007)
        _labels(26) = Reporting.StringTable.GetString(340974)
        _labels(27) = Reporting.StringTable.GetString(811864)
        ' This uses the same id as slot 7, so both slots hold the same text. Changing the id on
        ' one line leaves the other slot as it was.
        _labels(28) = Reporting.StringTable.GetString(437238)
        _labels(29) = Reporting.StringTable.GetString(822438)
        _labels(30) = Reporting.StringTable.GetString(822459)
        _labels(31) = Reporting.StringTable.GetString(822504)
        _labels(32) = Reporting.StringTable.GetString(423290)
        _labels(33) = Reporting.StringTable.GetString(544624)
        _labels(34) = Reporting.StringTable.GetString(822662)
        _labels(35) = Reporting.StringTable.GetString(822747)
        _labels(36) = Reporting.StringTable.GetString(822818)
        _labels(37) = Reporting.StringTable.GetString(809744)
        _labels(38) = Reporting.StringTable.GetString(822299)
        _labels(39) = Reporting.StringTable.GetString(822843)
        ' Slots 50 and 51 repeat the ids of slots 24 and 25 in the same order, so each pair reads
        ' the same text.
        _labels(40) = Reporting.StringTable.GetString(822890)
        _labels(41) = Reporting.StringTable.GetString(822925)
        _labels(42) = Reporting.StringTable.GetString(822958)
        _labels(43) = Reporting.StringTable.GetString(822987)
        _labels(44) = Reporting.StringTable.GetString(584088)
        _labels(45) = Reporting.StringTable.GetString(823008)
        _labels(46) = Reporting.StringTable.GetString(823023)
        _labels(47) = Reporting.StringTable.GetString(823040)
        _labels(48) = Reporting.StringTable.GetString(65392)
        _labels(49) = Reporting.StringTable.GetString(811955)
        _labels(50) = Reporting.StringTable.GetString(804620)
        _labels(51) = Reporting.StringTable.GetString(57007)
        _labels(52) = Reporting.StringTable.GetString(84070)
        _labels(53) = Reporting.StringTable.GetString(84133)
        _labels(54) = Reporting.StringTable.GetString(823061)
        _labels(55) = Reporting.StringTable.GetString(823072)
        _labels(56) = Reporting.StringTable.GetString(201047)
        _labels(57) = Reporting.StringTable.GetString(823079)
        _labels(58) = Reporting.StringTable.GetString(823144)
        _labels(59) = Reporting.StringTable.GetString(823203)
        _labels(60) = Reporting.StringTable.GetString(823252)
        _labels(61) = Reporting.StringTable.GetString(797856)
        _labels(62) = Reporting.StringTable.GetString(823273)
        _labels(63) = Reporting.StringTable.GetString(823296)
        _labels(64) = Reporting.StringTable.GetString(823327)
        _labels(65) = Reporting.StringTable.GetString(823360)
        _labels(66) = Reporting.StringTable.GetString(823389)
        _labels(67) = Reporting.StringTable.GetString(823422)
        ' This is the last slot filled. Slot 69 still fits within the current array bound, so one
        ' more label can go there without changing New String(69).
        _labels(68) = Reporting.StringTable.GetString(823481)
    End Sub
End Class
End Namespace
