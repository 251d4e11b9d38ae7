Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The common part of the chart windows that the procedure panels' graph buttons and the
''' procedures with interactive plot editing open. A window edits the settings string (InString)
''' of one chart. When its caller hands it the plot data as well, it shows the chart that the
''' program's renderer draws from them, again after each Draw. OK hands the edited string back;
''' Cancel or closing the window leaves Aborted True.
''' </summary>
Partial Public MustInherit Class ChartDialog

    ''' <summary>
    ''' A chart's input: its settings string, the plot settings the caller fills and, from the
    ''' procedures, the plotted rows (from index 1).
    ''' </summary>
    Friend Structure PlotSetupType
        Dim InString As String
        Dim SPL As ScatterPlots.SpInParmsType
        Dim XYData() As ScatterPlots.PlotArrayType
    End Structure

    Private _aborted As Boolean = True

    ''' <summary>
    ''' True unless the window was closed with OK.
    ''' </summary>
    Friend ReadOnly Property Aborted As Boolean
        Get
            Return _aborted
        End Get
    End Property

    ''' <summary>
    ''' The settings string of the input the caller filled.
    ''' </summary>
    Protected MustOverride Function LoadSetup() As String

    ''' <summary>
    ''' Hands the edited settings string back to the caller's input.
    ''' </summary>
    Protected MustOverride Sub SaveSetup(ByVal inString As String)

    ''' <summary>
    ''' Draws the chart with the settings string into the metafile fileName. Windows given no
    ''' data draw nothing.
    ''' </summary>
    Protected Overridable Sub RenderPlot(ByVal inString As String, ByVal fileName As String)
    End Sub

    Private Sub ChartDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        TextBox_Settings.Text = LoadSetup()
        ShowPlot()
    End Sub

    Private Sub Button_Draw_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Draw.Click
        ShowPlot()
    End Sub

    Private Sub Button_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_OK.Click
        SaveSetup(TextBox_Settings.Text)
        _aborted = False
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Draws into a file of the window's own, so the caller's metafile is left for the caller,
    ''' and shows a copy of the picture.
    ''' </summary>
    Private Sub ShowPlot()
        Dim fileName As String = System.IO.Path.GetTempFileName()
        Try
            RenderPlot(TextBox_Settings.Text, fileName)
            If System.IO.File.Exists(fileName) AndAlso New System.IO.FileInfo(fileName).Length > 0 Then
                Using stream As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(fileName)), picture As Image = Image.FromStream(stream)
                    If PictureBox_Plot.Image IsNot Nothing Then PictureBox_Plot.Image.Dispose()
                    PictureBox_Plot.Image = New Bitmap(picture)
                End Using
            End If
        Finally
            System.IO.File.Delete(fileName)
        End Try
    End Sub

End Class
End Namespace
