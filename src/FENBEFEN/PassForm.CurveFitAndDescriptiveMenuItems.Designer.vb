Namespace FENBEFEN
Partial Public NotInheritable Class PassForm
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	Friend WithEvents ptBiserialCorr9MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator109 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents boxCoxLinReg1MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator35 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents P_044_CanCorr_2 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents itemAn1dMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator34 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents blandAltman81MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents linsCccMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator103 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents circCorr1aMenuItem As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents Menu_Analysis_CurveFitting As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_177_CurveFitGen_1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents fracPolyRegMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents micMent1MenuItem As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_017_CurveFitRPF As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_018_CurveFitRPS As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_020_CurveFitSF As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator110 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents P_356_RefInt As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents P_015_NonLinReg_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_013_CurveFitRPFM As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_014_CurveFitRPSM As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents P_011_FunctionPlot_2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_019_ScatPlotMatCF_1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents separator4 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents Menu_Analysis_DescriptiveStats As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_024_DescStat_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_393_DescTables_1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents dssl2MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents clustMeans3MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator158 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents P_164_CrossTab_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_166_FreqTables_1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripMenuItem68 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents boxCox1MenuItem As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_023_DataScreening_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_287_DataSim_2 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripMenuItem29 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents outlierTestMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents normalityTestsMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator64 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents AucMenuItem As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_261_Circular_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents ToleranceIntervalMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator69 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents P_165_DescTables_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents Menu_Analysis_DOE As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_304_RandLists As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator32 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents DoeBibliographyMenuItem As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_029_DOEFF As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_099_DOELS As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_030_DOERS As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_031_DOESD As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_032_DOET As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents DoeTwoLevelMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripMenuItem12 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents P_086_DOEDG As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripMenuItem13 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents P_105_DOEDO As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripMenuItem14 As System.Windows.Forms.ToolStripSeparator
#End Region 
End Class
End Namespace
