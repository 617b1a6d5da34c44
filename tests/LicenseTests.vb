Imports System.IO
Imports Xunit

Public Class LicenseTests
    ''' <summary>
    ''' Writes a license file with the given install date and an empty serial number and activation
    ''' key, so the next License constructed reads that date instead of today.
    ''' </summary>
    Private Sub WriteInstallDate(ByVal installDate As Date)
        Directory.CreateDirectory(Path.GetDirectoryName(Global.License.License.LicenseFile))
        File.WriteAllText(Global.License.License.LicenseFile, String.Format("<License InstallDate=""{0:yyyy-MM-dd}"" SerialNumber="""" ActivationKey="""" User=""test"" />", installDate))
    End Sub

    <Fact>
    Public Sub TheFirstCheckRecordsTheInstallDateOnce()
        ' With no license file, the constructor records today as the install date, which leaves
        ' all EvaluationDays of the trial.
        File.Delete(Global.License.License.LicenseFile)
        Dim first As New Global.License.License()
        Assert.Equal(Date.Today, first.InstallDate)
        Assert.Equal(Global.License.License.EvaluationDays, first.LicenseLeft)
        ' Rewriting the file twelve days back shows that the date is read from the file and not
        ' recorded anew, so LicenseLeft becomes EvaluationDays − 12.
        WriteInstallDate(Date.Today.AddDays(-12))
        Dim later As New Global.License.License()
        Assert.Equal(Date.Today.AddDays(-12), later.InstallDate)
        Assert.Equal(Global.License.License.EvaluationDays - 12, later.LicenseLeft)
        Assert.True(later.IsLicenseValid)
    End Sub

    <Fact>
    Public Sub NoDaysLeftFails()
        ' Installed EvaluationDays + 5 days ago, the days left stop at 0 rather than going to −5.
        WriteInstallDate(Date.Today.AddDays(-Global.License.License.EvaluationDays - 5))
        Dim lic As New Global.License.License()
        Assert.Equal(0, lic.LicenseLeft)
        Assert.False(lic.IsLicenseValid)
    End Sub

    <Fact>
    Public Sub ASerialNumberAndKeyDoNotActivate()
        WriteInstallDate(Date.Today.AddDays(-Global.License.License.EvaluationDays))
        Assert.False(Global.License.SerialNumberClass.IsSerialNumberValid("ABCDE-12345-FGHIJ-67890"))
        Dim lic As New Global.License.License()
        lic.SerialNumber = "ABCDE-12345-FGHIJ-67890"
        lic.ActivationKey = "0123456789ABCDEF"
        ' A fresh License reads the file again, so the serial number set above must have been
        ' written out; it is not valid, so the type stays TimeLimited.
        Dim reread As New Global.License.License()
        Assert.Equal("ABCDE-12345-FGHIJ-67890", reread.SerialNumber)
        Assert.False(reread.IsActivated())
        Assert.Equal(Remote.LicenseTypeEnum.TimeLimited, reread.LicenseType)
        Assert.False(reread.IsLicenseValid)
    End Sub
End Class
