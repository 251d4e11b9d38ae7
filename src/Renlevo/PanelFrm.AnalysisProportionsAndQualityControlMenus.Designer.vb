Namespace Renlevo
Partial NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

#Region "Menus"
    Public WithEvents P_057_Prop1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem88 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuProp1NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuProp1Sup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuProp1Eq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem24b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuProportionsTwo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_332_Prop2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem89 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuProp2NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuProp2Sup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuProp2Eq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuProp2TwoSided As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem160 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuClustProps3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClustRates3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuProportionsTwoCorr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_339_McNemar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem91 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCPropNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCpropSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCPropEQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem55 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuProportionsMult As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_164_CrossTab_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_166_FreqTables_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem34b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_305_CochransQ_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_003_LogLin_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_070_MHTest_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_QC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuXbarRChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuXbarSChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuXbarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem58 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuRChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem59 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCUSUMChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEWMAChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMoveAveChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem60 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuIndMoveRangeChart2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_187_LevJenChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem61 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuPChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNPChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem62 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuRunsAnalysis2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCapability2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuLagPlot4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_063_ParetoCharts2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_085_RRStudy As System.Windows.Forms.ToolStripMenuItem

#End Region

End Class
End Namespace
