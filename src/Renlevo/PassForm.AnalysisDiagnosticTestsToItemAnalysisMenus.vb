' Declares, within the PassForm partial class, the WithEvents fields that hold a block of
' ToolStripMenuItem and ToolStripSeparator references for the form's menus. Only declarations
' appear here, so each field is Nothing until something assigns it. Because every field is
' WithEvents, a method in the class with a Handles clause naming one of them is bound to whatever
' object that field currently holds. Access differs between fields, so some are reachable from
' other assemblies and others only from inside this one.
Namespace Renlevo
Partial Public NotInheritable Class PassForm
  Inherits Form


#Region " Menu List Code "
  ''' <summary>
  ''' A ToolStripSeparator draws a divider line instead of offering a command, so fields of this
  ''' type split the neighbouring menu items into visual groups.
  ''' </summary>
  Friend WithEvents toolStripMenuItem14 As System.Windows.Forms.ToolStripSeparator

  ''' <summary>
  ''' Public rather than Friend, so code in other assemblies can reach this item; narrowing it to
  ''' Friend would break any such outside reference.
  ''' </summary>
  Public WithEvents Doe2LoadItem As System.Windows.Forms.ToolStripMenuItem

  ''' <summary>
  ''' Every field whose name starts with P_ is declared Public, unlike the Friend fields around
  ''' them.
  ''' </summary>
  Public WithEvents P_028_RSReg_1 As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents menuAnalysisDiagnosticTests As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents binDiagSingle1aMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents binDiagClus1aMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents binDiag2Sam1aMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents binDiagPair1aMenuItem As System.Windows.Forms.ToolStripMenuItem

  ''' <summary>
  ''' Divides the entries declared above it from the ones below in the same run of declarations.
  ''' </summary>
  Friend WithEvents toolStripSeparator118 As System.Windows.Forms.ToolStripSeparator

  Friend WithEvents rocOne1bMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents toolStripSeparator113 As System.Windows.Forms.ToolStripSeparator

  Friend WithEvents twoRocPaired1bMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents twoRocIndGrp1bMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents toolStripSeparator114 As System.Windows.Forms.ToolStripSeparator

  Friend WithEvents roc1cMenuItem As System.Windows.Forms.ToolStripMenuItem

  ''' <summary>
  ''' Friend limits this field to code in the same assembly, which is enough for Handles clauses
  ''' inside the form.
  ''' </summary>
  Friend WithEvents menuAnalysisDistFit As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents betaFit1cMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents distFit1fMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents gammaFit1dMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents toolStripSeparator101 As System.Windows.Forms.ToolStripSeparator

  Friend WithEvents grubbsTest1aMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents normTestMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents toolStripSeparator115 As System.Windows.Forms.ToolStripSeparator

  ''' <summary>
  ''' Public like the P_ fields, even though its name follows the numbered pattern of the Friend
  ''' separators.
  ''' </summary>
  Public WithEvents ToolStripMenuItem92 As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents ppNormMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents ppWeiMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents toolStripSeparator46 As System.Windows.Forms.ToolStripSeparator

  Friend WithEvents ppCsMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents ppExMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents ppGamMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents ppHalfNormMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents ppLnMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents ppUniMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents toolStripSeparator116 As System.Windows.Forms.ToolStripSeparator

  Friend WithEvents ppCompMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents toolStripSeparator92 As System.Windows.Forms.ToolStripSeparator

  ''' <summary>
  ''' Assigning Nothing to a WithEvents field such as this detaches its Handles-bound handlers,
  ''' because the binding follows the field rather than the object.
  ''' </summary>
  Public WithEvents Menu_Analysis_Forecasting As System.Windows.Forms.ToolStripMenuItem

  Public WithEvents P_034_ARIMA_1 As System.Windows.Forms.ToolStripMenuItem

  Public WithEvents P_036_AutoARMA_1 As System.Windows.Forms.ToolStripMenuItem

  Public WithEvents P_043_TSARMA_1 As System.Windows.Forms.ToolStripMenuItem

  ''' <summary>
  ''' Separates the first three forecasting entries from the three that follow.
  ''' </summary>
  Friend WithEvents toolStripMenuItem17 As System.Windows.Forms.ToolStripSeparator

  Public WithEvents P_035_AutoCorr_1 As System.Windows.Forms.ToolStripMenuItem

  Public WithEvents P_037_CrossCorr_1 As System.Windows.Forms.ToolStripMenuItem

  Public WithEvents P_042_TSSA_1 As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents toolStripMenuItem18 As System.Windows.Forms.ToolStripSeparator

  Public WithEvents P_038_TSDecomp_1 As System.Windows.Forms.ToolStripMenuItem

  Public WithEvents P_039_TSESH_1 As System.Windows.Forms.ToolStripMenuItem

  Public WithEvents P_040_TSEST_1 As System.Windows.Forms.ToolStripMenuItem

  Public WithEvents P_041_TSESTS_1 As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents toolStripSeparator45 As System.Windows.Forms.ToolStripSeparator

  Friend WithEvents pRegMenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents toolStripMenuItem65 As System.Windows.Forms.ToolStripSeparator

  Friend WithEvents runsAnalysis1MenuItem As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents menuAnalysisItemAnalysis As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents itemAn1bMenuItem As System.Windows.Forms.ToolStripMenuItem

  ''' <summary>
  ''' Last declaration in the region; a field added here can be named in a Handles clause only if it
  ''' is also declared WithEvents.
  ''' </summary>
  Friend WithEvents ira1bMenuItem As System.Windows.Forms.ToolStripMenuItem


#End Region
End Class
End Namespace
