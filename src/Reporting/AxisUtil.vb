Imports System.Drawing.Imaging

Namespace Reporting
''' <summary>
''' Axis helpers of the plot renderers (box, pie and rose plots and the device plots): the data
''' scale of an axis (linear, or the log to base LogBaseId + 2 on Scale 2), its rounded data
''' range, the pairing of crossing axes, the metafile a plot is drawn into, extra reference lines
''' taken from the grid line settings, the stacking of titles in the layout, text output and the
''' random values of the example plots. -1.7E+308 marks a missing value.
''' </summary>
Module AxisUtil

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' A value on the axis scale: itself on linear and category axes (Scale 0 and 1), its log to
    ''' base logBaseId + 2 on log axes (Scale 2); missing for missing values and logs of values
    ''' of 0 or less.
    ''' </summary>
    Function AxisScale(ByVal value As Double, ByVal scale As Integer, ByVal logBaseId As Integer) As Double
        If value = Missing Then Return Missing
        If scale <> 2 Then Return value
        If value <= 0 Then Return Missing
        Return MathHelper.LogToBase(value, logBaseId + 2)
    End Function

    ''' <summary>The alpha (0 to 255) of a transparency in percent: 0 % is opaque.</summary>
    Function TransparencyToAlpha(ByVal transparency As Double) As Integer
        Dim percent As Double = Math.Min(Math.Max(transparency, 0), 100)
        Return CInt(255 * (100 - percent) / 100)
    End Function

    ''' <summary>
    ''' Sets the data range of a pair of axes sharing one range, and its rounded range: the
    ''' smallest and largest multiple of a 1, 2 or 5 step that encloses the data in about
    ''' MajorCountIn steps (5 when unset). Log axes keep the data range. A zero range is widened
    ''' by one on each side.
    ''' </summary>
    Sub SetAxisRange(ByRef first As ScatterPlots.AxisParmsType, ByRef second As ScatterPlots.AxisParmsType, ByVal minValue As Double, ByVal maxValue As Double)
        If minValue > maxValue Then MathHelper.SwapElements(minValue, maxValue)
        Dim niceMin As Double = minValue
        Dim niceMax As Double = maxValue
        If first.Scale <> 2 Then
            If niceMax = niceMin Then
                niceMin -= 1
                niceMax += 1
            End If
            Dim stepSize As Double = NiceStep((niceMax - niceMin) / If(first.Ref.MajorCountIn > 0, first.Ref.MajorCountIn, 5))
            niceMin = Math.Floor(niceMin / stepSize + 0.000000001) * stepSize
            niceMax = Math.Ceiling(niceMax / stepSize - 0.000000001) * stepSize
        End If
        SetDataRange(first.Ref, minValue, maxValue, niceMin, niceMax)
        SetDataRange(second.Ref, minValue, maxValue, niceMin, niceMax)
    End Sub

    Private Sub SetDataRange(ByRef reference As ScatterPlots.RefStructure, ByVal minValue As Double, ByVal maxValue As Double, ByVal niceMin As Double, ByVal niceMax As Double)
        reference.DataMin = minValue
        reference.DataMax = maxValue
        reference.DataMinNice = niceMin
        reference.DataMaxNice = niceMax
    End Sub

    ''' <summary>The 1, 2 or 5 times a power of ten nearest above a raw step.</summary>
    Function NiceStep(ByVal rawStep As Double) As Double
        If rawStep <= 0 OrElse Double.IsNaN(rawStep) OrElse Double.IsInfinity(rawStep) Then Return 1
        Dim power As Double = Math.Pow(10, Math.Floor(Math.Log10(rawStep)))
        Dim fraction As Double = rawStep / power
        If fraction <= 1 Then Return power
        If fraction <= 2 Then Return 2 * power
        If fraction <= 5 Then Return 5 * power
        Return 10 * power
    End Function

    Sub ScaleAxes(ByRef first As ScatterPlots.AxisParmsType, ByRef second As ScatterPlots.AxisParmsType, ByVal minValue As Double, ByVal maxValue As Double)
        SetAxisRange(first, second, minValue, maxValue)
    End Sub

    Sub SetAxisLimits(ByRef first As ScatterPlots.AxisParmsType, ByRef second As ScatterPlots.AxisParmsType, ByVal minValue As Double, ByVal maxValue As Double)
        SetAxisRange(first, second, minValue, maxValue)
    End Sub

    Sub SetAxisPairRange(ByRef first As ScatterPlots.AxisParmsType, ByRef second As ScatterPlots.AxisParmsType, ByVal minValue As Double, ByVal maxValue As Double)
        SetAxisRange(first, second, minValue, maxValue)
    End Sub

    ''' <summary>
    ''' Pairs two crossing axes: each keeps the scale of the other, in which the value where it
    ''' crosses the other (CrossesAxis) is given.
    ''' </summary>
    Sub SyncAxes(ByRef first As ScatterPlots.AxisParmsType, ByRef second As ScatterPlots.AxisParmsType)
        first.ScaleOpposite = second.Scale
        first.LogBaseIdOpposite = second.LogBaseId
        second.ScaleOpposite = first.Scale
        second.LogBaseIdOpposite = first.LogBaseId
    End Sub

    Sub PairAxes(ByRef first As ScatterPlots.AxisParmsType, ByRef second As ScatterPlots.AxisParmsType)
        SyncAxes(first, second)
    End Sub

    ''' <summary>True when value lies between the two bounds, in either order.</summary>
    Function CheckBounds(ByVal value As Integer, ByVal bound1 As Integer, ByVal bound2 As Integer) As Boolean
        Return value >= Math.Min(bound1, bound2) AndAlso value <= Math.Max(bound1, bound2)
    End Function

    ''' <summary>The identity draw order first, first + 1, ... over the 22 box plot objects.</summary>
    Sub InitializeIndex(ByVal first As Integer, ByRef lastIndex As Integer, ByRef order() As Integer)
        lastIndex = 21
        ReDim order(lastIndex)
        For i As Integer = 0 To lastIndex
            order(i) = first + i
        Next
    End Sub

    ''' <summary>
    ''' Stacks one title in the layout: when it is shown and has text, its location is position
    ''' plus its margin above, and position moves past the title and its margins.
    ''' </summary>
    Sub BoxTitleLoc(ByRef position As Integer, ByRef location As Integer, ByRef g As Graphics, ByVal title As ScatterPlots.TextLineStructure)
        If title.Active = 0 OrElse Len(title.Text) = 0 OrElse title.MarginAbove Is Nothing Then Exit Sub
        Dim layout As Integer = title.LayType
        Dim width, height As Single
        PlotMath.MeasureText(title, width, height, g)
        position += title.MarginAbove(layout)
        location = position
        position += CInt(height) + title.MarginBelow(layout)
    End Sub

#Region "Metafile"

    ''' <summary>
    ''' A new enhanced metafile of the given name to draw a plot into, sized by what is drawn;
    ''' Nothing when the file cannot be made. A new plot starts with no labels substituted.
    ''' </summary>
    Function CreateMetafile(ByVal fileName As String) As Metafile
        PlotWriter2.ClearLabels()
        Try
            Using reference As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(reference)
                Dim hdc As IntPtr = g.GetHdc()
                Try
                    If Not BlankMetafile.PlatformRecords() Then Return BlankMetafile.Create(fileName, hdc)
                    Return New Metafile(fileName, hdc, EmfType.EmfPlusDual)
                Finally
                    g.ReleaseHdc(hdc)
                End Try
            End Using
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is Runtime.InteropServices.ExternalException
            Return Nothing
        End Try
    End Function

    Function NewMetafile(ByVal fileName As String) As Metafile
        Return CreateMetafile(fileName)
    End Function

#End Region

    ''' <summary>
    ''' Adds the reference lines of the grid line settings to the extra lines: every number in the
    ''' text of an active vertical (index 0) or horizontal (index 1) grid line gives one line at
    ''' that value, in that grid line's style.
    ''' </summary>
    Sub SetupExtraLines(ByRef numLines As Double, ByRef lines() As ScatterPlots.ExtraLineStructure, ByRef addEnds() As ScatterPlots.LineAddEndsType, ByVal vertical1 As ScatterPlots.Line1Type, ByVal vertical2 As ScatterPlots.Line1Type, ByVal horizontal1 As ScatterPlots.Line1Type, ByVal horizontal2 As ScatterPlots.Line1Type)
        Dim count As Integer = CInt(numLines)
        Dim gridLines() As ScatterPlots.Line1Type = {vertical1, vertical2, horizontal1, horizontal2}
        For index As Integer = 0 To 3
            Dim gridLine As ScatterPlots.Line1Type = gridLines(index)
            If gridLine.Active = 0 OrElse Len(gridLine.Txt) = 0 Then Continue For
            Dim direction As Integer = If(index < 2, 0, 1)
            For Each item As String In gridLine.Txt.Split({" "c, ","c, ";"c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If Not IsNumeric(item) Then Continue For
                count += 1
                If lines Is Nothing OrElse lines.Length <= count Then ReDim Preserve lines(count)
                If addEnds Is Nothing OrElse addEnds.Length <= count Then ReDim Preserve addEnds(count)
                lines(count).Active = 1
                lines(count).LineDirection = direction
                lines(count).Value = CDbl(item)
                lines(count).Line = CType(gridLine.Line.Clone, ScatterPlots.LineGroupsStructure)
                addEnds(count) = gridLine.LineAddEnds
            Next
        Next
        numLines = count
    End Sub

    Sub AssignLinesToAxes(ByRef numLines As Double, ByRef lines() As ScatterPlots.ExtraLineStructure, ByRef addEnds() As ScatterPlots.LineAddEndsType, ByVal vertical1 As ScatterPlots.Line1Type, ByVal vertical2 As ScatterPlots.Line1Type, ByVal horizontal1 As ScatterPlots.Line1Type, ByVal horizontal2 As ScatterPlots.Line1Type)
        SetupExtraLines(numLines, lines, addEnds, vertical1, vertical2, horizontal1, horizontal2)
    End Sub

    Sub AddExtraLines(ByRef numLines As Double, ByRef lines() As ScatterPlots.ExtraLineStructure, ByRef addEnds() As ScatterPlots.LineAddEndsType, ByVal vertical1 As ScatterPlots.Line1Type, ByVal vertical2 As ScatterPlots.Line1Type, ByVal horizontal1 As ScatterPlots.Line1Type, ByVal horizontal2 As ScatterPlots.Line1Type)
        SetupExtraLines(numLines, lines, addEnds, vertical1, vertical2, horizontal1, horizontal2)
    End Sub

#Region "Text"

    ''' <summary>
    ''' Writes a text line with its top left corner at (x, y), in its font, color, transparency and
    ''' rotation. With alignment 1 it is centred in the width given, otherwise it starts at x.
    ''' </summary>
    Sub DrawText(ByVal text As ScatterPlots.TextLineStructure, ByVal width As Single, ByVal height As Single, ByVal x As Single, ByVal y As Single, ByVal alignment As Integer, ByRef g As Graphics)
        If text.Active = 0 OrElse Len(text.Text) = 0 Then Exit Sub
        Dim textWidth, textHeight As Single
        PlotMath.MeasureText(text, textWidth, textHeight, g)
        If alignment = 1 AndAlso width > textWidth Then x += (width - textWidth) / 2
        Dim angle As Integer = 0
        If text.Rotation IsNot Nothing Then angle = text.Rotation(text.LayType)
        Using font As Font = PlotMath.TextFont(text.Font), brush As New SolidBrush(Color.FromArgb(TransparencyToAlpha(text.Transparency), Color.FromArgb(text.Color)))
            Dim state As Drawing2D.GraphicsState = g.Save()
            g.TranslateTransform(x, y)
            If angle = 3 OrElse angle = 90 Then
                g.RotateTransform(-90)
                g.TranslateTransform(-textWidth, 0)
            ElseIf angle <> 0 Then
                g.RotateTransform(-angle)
            End If
            g.DrawString(text.Text, font, brush, 0, 0, StringFormat.GenericTypographic)
            g.Restore(state)
        End Using
    End Sub

    Sub PrintText(ByVal text As ScatterPlots.TextLineStructure, ByVal width As Single, ByVal height As Single, ByVal x As Single, ByVal y As Single, ByVal alignment As Integer, ByRef g As Graphics)
        DrawText(text, width, height, x, y, alignment, g)
    End Sub

    Sub DrawTextInLegend(ByVal text As ScatterPlots.TextLineStructure, ByVal width As Single, ByVal height As Single, ByVal x As Single, ByVal y As Single, ByVal alignment As Integer, ByRef g As Graphics)
        DrawText(text, width, height, x, y, alignment, g)
    End Sub

    Sub WriteTextLine(ByVal text As ScatterPlots.TextLineStructure, ByVal width As Single, ByVal height As Single, ByVal x As Single, ByVal y As Single, ByVal alignment As Integer, ByRef g As Graphics)
        DrawText(text, width, height, x, y, alignment, g)
    End Sub

    ''' <summary>Writes text on a drawing device in the font and color given (see AxisDrawer).</summary>
    Sub DrawText(ByVal device As Integer, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal color As Integer, ByVal fontHandle As Integer, ByVal horizontalAlign As Integer, ByVal verticalAlign As Integer)
        AxisDrawer.DrawText(device, text, x, y, color, 0, fontHandle, horizontalAlign, verticalAlign)
    End Sub

    Sub PrintText(ByVal device As Integer, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal color As Integer, ByVal fontHandle As Integer, ByVal horizontalAlign As Integer, ByVal verticalAlign As Integer)
        AxisDrawer.DrawText(device, text, x, y, color, 0, fontHandle, horizontalAlign, verticalAlign)
    End Sub

#End Region

#Region "Example data"

    ''' <summary>A uniform random value between low and high, a whole number when wholeOnly.</summary>
    Function RandomValue(ByVal low As Double, ByVal high As Double, ByVal wholeOnly As Boolean) As Double
        If wholeOnly Then Return Math.Floor(low + (Math.Floor(high) - Math.Ceiling(low) + 1) * RandomSource.NextRandom())
        Return low + (high - low) * RandomSource.NextRandom()
    End Function

    Function RandomUniform(ByVal low As Double, ByVal high As Double, ByVal wholeOnly As Boolean) As Double
        Return RandomValue(low, high, wholeOnly)
    End Function

    Function FNR(ByVal low As Double, ByVal high As Double, ByVal wholeOnly As Boolean) As Double
        Return RandomValue(low, high, wholeOnly)
    End Function

    Function RandomInteger(ByVal low As Double, ByVal high As Double, ByVal wholeOnly As Integer) As Double
        Return RandomValue(low, high, wholeOnly <> 0)
    End Function

    Function RandomBetween(ByVal low As Double, ByVal high As Double, ByVal wholeOnly As Boolean) As Double
        Return RandomValue(low, high, wholeOnly)
    End Function

#End Region

End Module
End Namespace
