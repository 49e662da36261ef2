Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

Public Module AstroUI
    ''' <summary>
    ''' exePath holds the full path of the running process's main module. Its file name without
    ''' extension, exeName, names the per-application folder under roaming application data and
    ''' prefixes every license file. These fields have no declared type, so they are Object and are
    ''' passed through CStr.
    ''' </summary>
    Private exePath = System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName
    Private exeName = Path.GetFileNameWithoutExtension(CStr(exePath))
    Private appData = System.Environment.GetFolderPath(
      System.Environment.SpecialFolder.ApplicationData)
    Private _trialLicPath As String
    Private _subscriptionLicPath As String
    Private _fullLicPath As String

    ''' <summary>
    ''' This gives AppData\exeName\Release. It is recomputed on every read and not created here; the
    ''' Resolve functions create it.
    ''' </summary>
    Public ReadOnly Property LicenseFolder As String
        Get
            Return Path.Combine(CStr(appData), exeName, "Release")
        End Get
    End Property

    Public ReadOnly Property LicenseDebugFolder As String
        Get
            Return Path.Combine(CStr(appData), exeName, "Debug")
        End Get
    End Property

    ''' <summary>
    ''' The path is resolved once and cached. The first read also creates the license folder. For
    ''' example, for Astro.exe it becomes AppData\Astro\Release\Astro_trial.lic.
    ''' </summary>
    Public ReadOnly Property TrialLicPath() As String
        Get
            If String.IsNullOrEmpty(_trialLicPath) Then
                _trialLicPath = ResolveTrialLicensePath()
            End If
            Return _trialLicPath
        End Get
    End Property

    Private Function ResolveTrialLicensePath() As String
        ' CreateDirectory does nothing when the folder already exists, so resolving again is
        ' harmless.
        Directory.CreateDirectory(LicenseFolder)
        Return Path.Combine(LicenseFolder, exeName + "_trial.lic")
    End Function

    Public ReadOnly Property SubscriptionLicPath() As String
        Get
            If String.IsNullOrEmpty(_subscriptionLicPath) Then
                _subscriptionLicPath = ResolveSubscriptionLicensePath()
            End If
            Return _subscriptionLicPath
        End Get
    End Property

    Private Function ResolveSubscriptionLicensePath() As String
        Directory.CreateDirectory(LicenseFolder)
        Return Path.Combine(LicenseFolder, exeName + "_sub.lic")
    End Function

    Public ReadOnly Property FullLicPath() As String
        Get
            If String.IsNullOrEmpty(_fullLicPath) Then
                _fullLicPath = ResolveFullLicensePath()
            End If
            Return _fullLicPath
        End Get
    End Property

    Private Function ResolveFullLicensePath() As String
        Directory.CreateDirectory(LicenseFolder)
        Return Path.Combine(LicenseFolder, exeName + "_full.lic")
    End Function

    ''' <summary>
    ''' A StreamWriter opened with append False truncates an existing file to zero length. A file
    ''' that does not exist is not created. The catch rethrows, so callers still receive the
    ''' original exception.
    ''' </summary>
    Public Sub ClearFileContent(filePath As String)
        Try
            If File.Exists(filePath) Then
                Using sw As New StreamWriter(filePath, False)
                    ' File content cleared
                End Using
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Licenses are checked in order: full, then subscription, then trial. Only the first valid one
    ''' gets Update(), so a valid subscription leaves the trial unchanged. False is returned only
    ''' when none is valid.
    ''' </summary>
    Public Function ValidateLicense() As Boolean

        Dim trial = New TrialLicense()
        Dim subscription = New SubscriptionLicense()
        Dim full = New FullLicense()
        If full.IsValid() Then
            Return True
        ElseIf subscription.IsValid() Then
            subscription.Update()
            Return True
        ElseIf trial.IsValid() Then
            trial.Update()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' This uses the same order as ValidateLicense but never calls Update. It returns -1 for a full
    ''' license, the remaining count for a subscription or trial, and 0 when nothing is valid. A
    ''' message box appears only for counts of 1 or more: 3 shows "Remaining Days 3." and 1 shows
    ''' the last-day message.
    ''' </summary>
    Public Function ShowRemainingDays() As Integer
        Dim trial = New TrialLicense()
        Dim subscription = New SubscriptionLicense()
        Dim full = New FullLicense()
        If full.IsValid() Then
            Return -1
        ElseIf subscription.IsValid() Then
            If subscription.RemainingDays > 1 Then
                MsgBox($"Remaining Days {subscription.RemainingDays}.", , exeName)
            ElseIf subscription.RemainingDays = 1 Then
                MsgBox($"Last Day of Subscription.", , exeName)
            End If
            Return subscription.RemainingDays
        ElseIf trial.IsValid() Then
            If trial.TrialCount > 1 Then
                MsgBox($"Remaining Days {trial.TrialCount}.", , exeName)
            ElseIf trial.TrialCount = 1 Then
                MsgBox($"Last Day of Trial.", , exeName)
            End If
            Return trial.TrialCount
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' The constructor loads Personality.xml from the startup folder. Load is outside any Try, so a
    ''' missing or malformed file throws from New. Each property picks a text node by its 1-based
    ''' XPath position and decrypts it with the settings below.
    ''' </summary>
    Public Class Personality
        Private PersonalityXml As String = Path.Combine(Application.StartupPath, "Personality.xml")
        Dim doc As New XmlDocument()
        Private passPhrase As String = "PASSPHRASE_PLACEHOLDER"        ' can be any string
        Private saltValue As String = "SALT_PLACEHOLDER"               ' can be any string
        Private hashAlgorithm As String = "SHA1"                       ' can be "MD5"
        Private passwordIterations As Integer = 2                      ' can be any number
        Private initVector As String = "IV_PLACEHOLDER16"              ' must be 16 bytes
        Private keySize As Integer = 256                               ' can be 192 or 128

        Public Sub New()
            doc.Load(PersonalityXml)
        End Sub

        Public ReadOnly Property Sunmoon(sunIndex As Integer, moonIndex As Integer) As String
            Get
                ' This flattens a 12 by 12 sun/moon grid into one position. Sun 2 and moon 3 give
                ' 1*12 + 2 + 1 = 15. Sun 1 and moon 1 give 1, and sun 12 and moon 12 give 144.
                Dim idx As Integer = (sunIndex - 1) * 12 + (moonIndex - 1) + 1
                Return DecryptPersonalityText($"/Personality/Sunmoon/text[{idx}]")
            End Get
        End Property

        ''' <summary>
        ''' As the default property, instance(n) returns this text.
        ''' </summary>
        Default Public ReadOnly Property Ascendent(signIndex As Integer) As String
            Get
                Return DecryptPersonalityText($"/Personality/Ascendent/text[{signIndex}]")
            End Get
        End Property

        Public ReadOnly Property Venus(signIndex As Integer) As String
            Get
                Return DecryptPersonalityText($"/Personality/Venus/text[{signIndex}]")
            End Get
        End Property

        Public ReadOnly Property Jupiter(signIndex As Integer) As String
            Get
                Return DecryptPersonalityText($"/Personality/Jupiter/text[{signIndex}]")
            End Get
        End Property

        Public ReadOnly Property Saturn(signIndex As Integer) As String
            Get
                Return DecryptPersonalityText($"/Personality/Saturn/text[{signIndex}]")
            End Get
        End Property

        ''' <summary>
        ''' Any failure returns an empty string instead of throwing. This includes a missing node,
        ''' where SelectSingleNode returns Nothing and reading InnerText fails, and a decryption
        ''' error.
        ''' </summary>
        Private Function DecryptPersonalityText(xpath As String) As String
            Try
                Return RijndaelSimple.Decrypt(doc.SelectSingleNode(xpath).InnerText, passPhrase, saltValue, hashAlgorithm,
                                              passwordIterations, initVector, keySize)
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function
    End Class
End Module
