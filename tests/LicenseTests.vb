Imports System.IO
Imports AstroSubscribeDLL
Imports Xunit

''' <summary>
''' Starts and ends with no licence files. No test here makes or is handed an activation key:
''' every key offered is a wrong one.
''' </summary>
Public Class LicenseTests
    Implements IDisposable

    ''' <summary>
    ''' Runs before each test, because xUnit builds a new instance per test.
    ''' </summary>
    Public Sub New()
        RemoveLicenseFiles()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveLicenseFiles()
    End Sub

    ''' <summary>
    ''' Friend Shared so the dialog tests can share it; File.Exists skips paths that have no file.
    ''' </summary>
    Friend Shared Sub RemoveLicenseFiles()
        For Each p In {AstroUI.TrialLicPath, AstroUI.SubscriptionLicPath, AstroUI.FullLicPath}
            If File.Exists(p) Then File.Delete(p)
        Next
    End Sub

    <Fact>
    Public Sub EverythingStaysLockedWithoutAnActivationKey()
        ' The chart is built before LicenseValidity is read, and the flag must still be false
        ' afterwards.
        Dim chart As New astrocal(astrocal.TypeOfMethod.Kp, astrocal.TypeOfAyan.KpNew, astrocal.TypeofChart.birth, False)
        Assert.False(astrocal.LicenseValidity)
        Assert.False(AstroUI.ValidateLicense())
        ' With no licence, the remaining-days count is 0.
        Assert.Equal(0, AstroUI.ShowRemainingDays())
        Assert.False(New FullLicense().IsValid())
        Assert.False(New SubscriptionLicense().IsValid())
        Assert.False(New TrialLicense().IsValid())
        ' The check wrote no licence of its own.
        Assert.False(File.Exists(AstroUI.TrialLicPath) OrElse File.Exists(AstroUI.SubscriptionLicPath) OrElse File.Exists(AstroUI.FullLicPath))
    End Sub

    <Fact>
    Public Sub LicencePathsLieInTheReleaseFolder()
        Assert.Equal("Release", Path.GetFileName(AstroUI.LicenseFolder))
        Assert.Equal("Debug", Path.GetFileName(AstroUI.LicenseDebugFolder))
        Assert.Equal(AstroUI.LicenseFolder, Path.GetDirectoryName(AstroUI.TrialLicPath))
        Assert.EndsWith("_trial.lic", AstroUI.TrialLicPath)
        Assert.EndsWith("_sub.lic", AstroUI.SubscriptionLicPath)
        Assert.EndsWith("_full.lic", AstroUI.FullLicPath)
        ' The licence files can only be written if this folder already exists.
        Assert.True(Directory.Exists(AstroUI.LicenseFolder))
    End Sub

    <Fact>
    Public Sub SerialKeyCarriesTheProductLetter()
        ' A device ID is two groups of four characters, each a digit 1-9 or a letter A-H.
        Assert.Matches("^[1-9A-H]{4}-[1-9A-H]{4}$", AstroLicense.DeviceID)
        Dim license As New AstroLicense()
        Dim pearl = license.GenerateSerialKey(AstroLicense.DeviceID, "P")
        Assert.Matches("^[1-9A-H]{4}-P[1-9A-H]{3}-[1-9A-H]{4}-[1-9A-H]{4}$", pearl)
        ' The same device and product letter always give the same key.
        Assert.Equal(pearl, license.GenerateSerialKey(AstroLicense.DeviceID, "P"))
        ' Remove(5, 1) drops the product letter at index 5 ("1234-P567…" loses the P), which shows
        ' the other characters also differ between P and D.
        Assert.NotEqual(pearl.Remove(5, 1), license.GenerateSerialKey(AstroLicense.DeviceID, "D").Remove(5, 1))
        ' A different device ID gives a different key.
        Assert.NotEqual(pearl, license.GenerateSerialKey("1111-2222", "P"))
    End Sub

    <Fact>
    Public Sub TrialKeyIsKeptButGrantsNoDays()
        Dim trial As New TrialLicense()
        Assert.Equal("", trial.TrialKey)
        trial.Generate()
        Dim key = trial.TrialKey
        Assert.Equal(19, key.Length)
        Assert.False(trial.IsValid())
        Assert.Equal(0, trial.TrialCount)
        ' A refused key leaves the stored trial key unchanged.
        Assert.False(trial.Activate("1234-T567-89AB-CDEF"))
        Assert.Equal(key, trial.TrialKey)
        ' Update on a licence that grants nothing writes a fresh, still empty one.
        trial.Update()
        Assert.Equal(19, trial.TrialKey.Length)
        ' The key written by Update differs from the one Generate made.
        Assert.NotEqual(key, trial.TrialKey)
        Assert.False(AstroUI.ValidateLicense())
    End Sub

    <Fact>
    Public Sub SubscriptionRefusesAWrongKey()
        Dim subscription As New SubscriptionLicense()
        Dim key = CStr(subscription.SerialKeySubscriptionTrial())
        Assert.Equal(19, key.Length)
        ' A second call returns the key already made rather than a new one.
        Assert.Equal(key, subscription.SerialKeySubscriptionTrial())
        Assert.False(subscription.Activate("1234-P567-89AB-CDEF", 30))
        Assert.False(subscription.IsValid())
        ' A refused activation with period 30 leaves both the remaining days and the period at 0.
        Assert.Equal(0, subscription.RemainingDays)
        Assert.Equal(0, subscription.SubscriptionPeriod)
        subscription.Update()
        Assert.False(subscription.IsValid())

        Dim full As New FullLicense()
        Assert.False(full.Activate("1234-F567-89AB-CDEF"))
        ' A refused full key writes no full licence file.
        Assert.False(File.Exists(AstroUI.FullLicPath))
        Assert.False(AstroUI.ValidateLicense())
    End Sub

    <Fact>
    Public Sub ClearFileContentEmptiesAFile()
        File.WriteAllText(AstroUI.TrialLicPath, "some text")
        ' The file is kept but emptied to length 0.
        AstroUI.ClearFileContent(AstroUI.TrialLicPath)
        Assert.Equal(0, New FileInfo(AstroUI.TrialLicPath).Length)
        ' Clearing a path with no file does not create one.
        AstroUI.ClearFileContent(AstroUI.FullLicPath)
        Assert.False(File.Exists(AstroUI.FullLicPath))
    End Sub

    <Fact>
    Public Sub DllVersionIsTheAssemblyVersion()
        Assert.Equal(GetType(astrocal).Assembly.GetName().Version, DllInfo.Version)
    End Sub
End Class
