Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Shows the state of the licence: opened when the licence check refuses a run, and from
''' Help, License Key (ShowLicense). It shows the edition, the status of the check and the
''' licence number; it registers nothing, and no key is made or taken.
''' </summary>
Public Class RegistrationForm

    Private Sub RegistrationForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        RefreshLicenseInfo()
    End Sub

    Friend Sub ShowLicense()
        ShowDialog()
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
