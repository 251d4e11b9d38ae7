Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Shows the state of the licence when the licence check refuses a run: the edition, the
''' status of the check and the licence number. It registers nothing; no key is made or taken.
''' </summary>
Public Class RegistrationForm

    Private Sub RegistrationForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        RefreshLicenseInfo()
    End Sub

    ''' <summary>
    ''' Shows the licence details as ReportSettings holds them now.
    ''' </summary>
    Friend Sub RefreshLicenseInfo()
        Text = ReportSettings.MenuName
        Label_Edition.Text = ReportSettings.Licensing.EditionName
        Label_Status.Text = ReportSettings.Licensing.LicenseStatus.ToString()
        Label_LicenseNumber.Text = CStr(ReportSettings.LicenseNumber)
    End Sub

End Class
End Namespace
