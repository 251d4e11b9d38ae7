Namespace Reporting
''' <summary>
''' The program's other windows, each its default instance (a disposed one is made anew). Where
''' callers name one window in several ways, each name returns it.
''' </summary>
Partial Friend NotInheritable Class DocumentWindows

    ''' <summary>
    ''' Each member here returns My.Forms' shared default instance instead of building a window, so
    ''' any state one caller leaves on a form is what the next caller sees. Reading a member is
    ''' enough to create the form without showing it.
    ''' </summary>
    Public ReadOnly Property PassWindow As FENBEFEN.PassForm
        Get
            Return My.Forms.PassForm
        End Get
    End Property

    Public ReadOnly Property GettingStartedWindow As FENBEFEN.GettingStartedFrm
        Get
            Return My.Forms.GettingStartedFrm
        End Get
    End Property

    ''' <summary>
    ''' OptionsForm and OptionsFrm read the same default instance, so a change made through one name
    ''' shows through the other. Giving either body its own New form would split them into two
    ''' windows.
    ''' </summary>
    Public ReadOnly Property OptionsForm As FENBEFEN.OptionsForm
        Get
            Return My.Forms.OptionsForm
        End Get
    End Property

    Public ReadOnly Property OptionsFrm As FENBEFEN.OptionsForm
        Get
            Return My.Forms.OptionsForm
        End Get
    End Property

    Public ReadOnly Property RegistrationForm As FENBEFEN.RegistrationForm
        Get
            Return My.Forms.RegistrationForm
        End Get
    End Property

    ''' <summary>
    ''' LicenseWindow is a second name for RegistrationForm's default instance. Once that window is
    ''' closed and disposed, the next read through either name gives a freshly constructed form, and
    ''' the field values it held before are gone.
    ''' </summary>
    Public ReadOnly Property LicenseWindow As FENBEFEN.RegistrationForm
        Get
            Return My.Forms.RegistrationForm
        End Get
    End Property

    Public ReadOnly Property AboutWindow As FENBEFEN.AboutWindow
        Get
            Return My.Forms.AboutWindow
        End Get
    End Property

    ''' <summary>
    ''' TipsWindow, SystemInfoWindow and CitationWindow each have just one name here. Each still
    ''' shares its instance with any code that reads My.Forms directly.
    ''' </summary>
    Public ReadOnly Property TipsWindow As FENBEFEN.TipsWindow
        Get
            Return My.Forms.TipsWindow
        End Get
    End Property

    Public ReadOnly Property SystemInfoWindow As FENBEFEN.SystemInfoWindow
        Get
            Return My.Forms.SystemInfoWindow
        End Get
    End Property

    Public ReadOnly Property CitationWindow As FENBEFEN.CitationWindow
        Get
            Return My.Forms.CitationWindow
        End Get
    End Property

    Public ReadOnly Property FavoritesWindow As FENBEFEN.FavoritesWindow
        Get
            Return My.Forms.FavoritesWindow
        End Get
    End Property

    ''' <summary>
    ''' Through these members there is one window of each plot kind at a time. A second plot of the
    ''' same kind reuses that window and its current contents rather than opening another.
    ''' </summary>
    Public ReadOnly Property ScatterPlotFrm1 As FENBEFEN.ScatterPlotFrm1
        Get
            Return My.Forms.ScatterPlotFrm1
        End Get
    End Property

    Public ReadOnly Property ScatterPlotErrorFrm As FENBEFEN.ScatterPlotErrorFrm
        Get
            Return My.Forms.ScatterPlotErrorFrm
        End Get
    End Property

    Public ReadOnly Property ScatterPlot3DFrm As FENBEFEN.ScatterPlot3DFrm
        Get
            Return My.Forms.ScatterPlot3DFrm
        End Get
    End Property

    Public ReadOnly Property SurfacePlot3DFrm As FENBEFEN.SurfacePlot3DFrm
        Get
            Return My.Forms.SurfacePlot3DFrm
        End Get
    End Property

    Public ReadOnly Property ProbabilityPlotFrm As FENBEFEN.ProbabilityPlotFrm
        Get
            Return My.Forms.ProbabilityPlotFrm
        End Get
    End Property

    Public ReadOnly Property CurvePlotFrm As FENBEFEN.CurvePlotFrm
        Get
            Return My.Forms.CurvePlotFrm
        End Get
    End Property

    Public ReadOnly Property ResponsePlotFrm As FENBEFEN.ResponsePlotFrm
        Get
            Return My.Forms.ResponsePlotFrm
        End Get
    End Property

    Public ReadOnly Property LinePlotFrm As FENBEFEN.LinePlotFrm
        Get
            Return My.Forms.LinePlotFrm
        End Get
    End Property

    Public ReadOnly Property ProfilePlotFrm As FENBEFEN.ProfilePlotFrm
        Get
            Return My.Forms.ProfilePlotFrm
        End Get
    End Property

    Public ReadOnly Property ParetoFrm As FENBEFEN.ParetoFrm
        Get
            Return My.Forms.ParetoFrm
        End Get
    End Property

    Public ReadOnly Property BarChartFrm As FENBEFEN.BarChartFrm
        Get
            Return My.Forms.BarChartFrm
        End Get
    End Property

    Public ReadOnly Property BarChart3DFrm As FENBEFEN.BarChart3DFrm
        Get
            Return My.Forms.BarChart3DFrm
        End Get
    End Property

    Public ReadOnly Property GSPlotFrm As FENBEFEN.GSPlotFrm
        Get
            Return My.Forms.GSPlotFrm
        End Get
    End Property

    Public ReadOnly Property MosaicPlotFrm As FENBEFEN.MosaicPlotFrm
        Get
            Return My.Forms.MosaicPlotFrm
        End Get
    End Property

    Public ReadOnly Property DendroFrm As FENBEFEN.DendroFrm
        Get
            Return My.Forms.DendroFrm
        End Get
    End Property

    ''' <summary>
    ''' DblDendroFrm and DendroFrm are separate form types, each with its own default instance, so
    ''' showing or closing one does not touch the other.
    ''' </summary>
    Public ReadOnly Property DblDendroFrm As FENBEFEN.DblDendroFrm
        Get
            Return My.Forms.DblDendroFrm
        End Get
    End Property

    Public ReadOnly Property ContourPlotFrm As FENBEFEN.ContourPlotFrm
        Get
            Return My.Forms.ContourPlotFrm
        End Get
    End Property

    Public ReadOnly Property CorrelogramFrm As FENBEFEN.CorrelogramFrm
        Get
            Return My.Forms.CorrelogramFrm
        End Get
    End Property

    Public ReadOnly Property CapabilityFrm As FENBEFEN.CapabilityFrm
        Get
            Return My.Forms.CapabilityFrm
        End Get
    End Property

    Public ReadOnly Property HistogramFrm As FENBEFEN.HistogramFrm
        Get
            Return My.Forms.HistogramFrm
        End Get
    End Property

    ''' <summary>
    ''' BoxPlotFrm and GetBoxPlotForm are methods rather than properties, but both return the same
    ''' default instance. Callers may use either and get the same object.
    ''' </summary>
    Public Function BoxPlotFrm() As FENBEFEN.BoxPlotFrm
        Return My.Forms.BoxPlotFrm
    End Function

    Public Function GetBoxPlotForm() As FENBEFEN.BoxPlotFrm
        Return My.Forms.BoxPlotFrm
    End Function

    Public ReadOnly Property ForestPlotFrm As FENBEFEN.ForestPlotFrm
        Get
            Return My.Forms.ForestPlotFrm
        End Get
    End Property

    ''' <summary>
    ''' ForestPlotFrm, GetForestPlotFrm and GetForestPlotForm all reach My.Forms.ForestPlotFrm, so
    ''' an identity check between any two of their results holds.
    ''' </summary>
    Public ReadOnly Property GetForestPlotFrm As FENBEFEN.ForestPlotFrm
        Get
            Return My.Forms.ForestPlotFrm
        End Get
    End Property

    Public Function GetForestPlotForm() As FENBEFEN.ForestPlotFrm
        Return My.Forms.ForestPlotFrm
    End Function

    ''' <summary>
    ''' GetRosePlotForm is the only member of this class that reaches the rose plot window; it has
    ''' no property form.
    ''' </summary>
    Public Function GetRosePlotForm() As FENBEFEN.RosePlotFrm
        Return My.Forms.RosePlotFrm
    End Function

    ' The windows of the fixed-form procedures (ProcIdNum 72, 137, 138, 139, 144, 200), which the
    ' procedure window switches on and off while it runs.

    Public Function ProbCalcFrm() As FENBEFEN.ProbCalcFrm
        ' Each fixed-form procedure window is handed out the same way. A procedure that closes its
        ' window and then asks again gets a new instance, because the disposed one is replaced on
        ' the next call.
        Return My.Forms.ProbCalcFrm
    End Function

    Public Function SigmaFrm() As FENBEFEN.SigmaFrm
        Return My.Forms.SigmaFrm
    End Function

    Public Function ChiSquareFrm() As FENBEFEN.ChiSquareFrm
        Return My.Forms.ChiSquareFrm
    End Function

    Public Function SurviveFrm() As FENBEFEN.SurviveFrm
        Return My.Forms.SurviveFrm
    End Function

    Public Function OddsRatioFrm() As FENBEFEN.OddsRatioFrm
        Return My.Forms.OddsRatioFrm
    End Function

    ''' <summary>
    ''' MacroFrm holds to the same rule as the windows above. Nothing here caches the form, so every
    ''' call goes back to My.Forms for the current instance.
    ''' </summary>
    Public Function MacroFrm() As FENBEFEN.MacroFrm
        Return My.Forms.MacroFrm
    End Function

End Class
End Namespace
