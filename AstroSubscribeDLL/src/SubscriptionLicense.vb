Imports System.IO
Imports System.Net
Imports System.Reflection
Imports AstroUtil.RijndaelSimple

''' <summary>
''' Subscription license kept as an encrypted, pipe-separated record: Generate writes it, and
''' IsValid, Update and TrialKey read it back with the same fixed encryption settings.
''' </summary>
Public Class SubscriptionLicense
    Inherits AstroLicense
    Private ReadOnly webClient As New WebClient()

    Private ReadOnly ExePath As String = Assembly.GetExecutingAssembly().Location
    ''' <summary>
    ''' Per-user folder that Generate creates if it is absent.
    ''' </summary>
    Private ReadOnly AstroFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Astro-Subscribe")

    ''' <summary>
    ''' These values go unchanged to both Encrypt and Decrypt, so changing any of them means
    ''' existing license files no longer decrypt to their record.
    ''' </summary>
    Private ReadOnly passPhrase As String = "PASSPHRASE_PLACEHOLDER"
    Private ReadOnly saltValue As String = "SALT_PLACEHOLDER"
    Private ReadOnly hashAlgorithm As String = "SHA1"
    Private ReadOnly passwordIterations As Integer = 2
    Private ReadOnly initVector As String = "IV_PLACEHOLDER16"
    Private ReadOnly keySize As Integer = 256
    ''' <summary>
    ''' IsValid sets these three from the record and forces the remaining days to zero when it
    ''' fails; Activate also sets the product.
    ''' </summary>
    Private remainingdays_ As Integer = 0
    Private subscriptionperiod_ As Integer = 0
    Private productid_ As String = ""
    Dim lic As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "astro_full.lic")

    Private ReadOnly Property LicPath As String
        Get
            Return AstroUI.SubscriptionLicPath
        End Get
    End Property

    Public ReadOnly Property SubscriptionPeriod As Integer
        Get
            Return subscriptionperiod_
        End Get
    End Property

    Public ReadOnly Property RemainingDays As Integer
        Get
            Return remainingdays_
        End Get
    End Property

    Public ReadOnly Property ProductID As String
        Get
            Return productid_
        End Get
    End Property

    ''' <summary>
    ''' The sixth character of the key (index 5) is taken as the product code, and the key is
    ''' accepted only if it equals the activation key derived from the current TrialKey with that
    ''' code; a key shorter than six characters throws and returns False.
    ''' </summary>
    Public Function Activate(ActivationKey As String, subscription_period As Integer) As Boolean
        Try

            productid_ = CStr(ActivationKey(5))
            Dim s As String = GenerateActivationKey(TrialKey, productid_)

            If ActivationKey = s Then
                ' Rewrites the record with the same key plus the given period and product, which
                ' IsValid then reads.
                Generate(TrialKey, subscription_period, productid_, "")
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function


    ''' <summary>
    ''' First field of the decrypted record; a missing or undecryptable file gives empty text, so
    ''' this returns an empty string.
    ''' </summary>
    Public ReadOnly Property TrialKey As String
        Get
            Dim arr As String() = DecryptLicenseText().Split("|"c)

            If arr.Length = 0 Then
                Return String.Empty
            End If
            Return arr(0)

        End Get
    End Property


    ''' <summary>
    ''' Writes a fresh default record when no 19-character key exists, then returns the key read
    ''' back from the file.
    ''' </summary>
    Public Function SerialKeySubscriptionTrial() As Object

        If Not TrialKey.Length = 19 Then

            Generate()
        End If

        Return TrialKey


    End Function

    ''' <summary>
    ''' Fields as written by Generate: 0 key, 1 period, 2 product, 3 exe creation time, 4 write
    ''' time, 5 end date, 6 write time again (refreshed by Update); a missing or undecryptable file
    ''' makes the parsing below throw, giving False.
    ''' </summary>
    Public Overrides Function IsValid() As Boolean
        Dim software_installed_date_ As Date
        Dim lastcheck_date_ As Date
        Dim valid_ As Boolean = True
        Dim s As String = LicPath
        If IO.File.Exists(LicPath) = False Then
            valid_ = False
        End If
        Dim creation_date As Date = System.IO.File.GetCreationTime(LicPath)
        Dim app_exe_date As Date = System.IO.File.GetCreationTime(ExePath)
        Dim arr As String() = DecryptLicenseText().Split("|"c)


        Try
            subscriptionperiod_ = Convert.ToInt32(arr(1))
            productid_ = arr(2).ToString()

            ' Only products P and D can pass; T, F and any other code fail here whatever the
            ' dates.
            Select Case productid_

                Case "T"
                    valid_ = False
                Case "P"
                    valid_ = True
                Case "D"
                    valid_ = True
                Case "F"
                    valid_ = False
                Case Else
                    valid_ = False



            End Select


            Dim activation_date As Date = DateTime.Now
            software_installed_date_ = Convert.ToDateTime(arr(4))
            Dim subscription_start_date As Date = Convert.ToDateTime(arr(5))
            ' Field 6 must equal the file's creation time, which Generate sets to the same instant
            ' it writes into that field.
            Dim subscription_expiry_date As Date = Convert.ToDateTime(arr(6))
            'Protection for version upgrade
            If (creation_date <> subscription_expiry_date) Then
                valid_ = False
            End If
            ' The record passes only while now lies after the write time (fields 4 and 6) and
            ' before the end date in field 5.
            If ((activation_date < subscription_expiry_date) Or (activation_date > subscription_start_date) Or (activation_date < software_installed_date_)) Then
                'Tamper Protection
                valid_ = False

            End If

            Dim remainingdays As TimeSpan
            ' Whole days from today's midnight to field 5: written at 10:00 with period 30 and
            ' checked the next day gives 29 days 10 hours, so 29; period 0 gives at most a few
            ' hours, so 0, and fails.
            remainingdays = subscription_start_date.Subtract(Now.Date)
            remainingdays_ = remainingdays.Days
            If remainingdays_ <= 0 Then
                valid_ = False
            End If
        Catch ex As Exception
            valid_ = False
        End Try

        If Not valid_ Then
            remainingdays_ = 0

        End If

        Return valid_
    End Function

    ''' <summary>
    ''' If now is after fields 4 and 6 and before the end date in field 5, fields 0 to 5 are kept
    ''' and field 6 becomes now; otherwise, including a parse failure where every date equals now, a
    ''' default record with a new key, period 0 and no product replaces the license, which IsValid
    ''' then rejects.
    ''' </summary>
    Public Sub Update()
        Dim arr As String() = DecryptLicenseText().Split("|"c)
        Dim lastCheck As String = ""
        Dim current_time As Date = DateTime.Now
        Dim software_installed_date_ As Date = current_time
        Dim lastcheck_date_ As Date = current_time
        Dim subscription_start_date As Date = current_time

        Try
            Dim productid_ As String
            Dim subscriptionperiod_ As Integer = Convert.ToInt32(arr(1))
            productid_ = arr(2).ToString()
            software_installed_date_ = Convert.ToDateTime(arr(4))
            subscription_start_date = Convert.ToDateTime(arr(5))
            lastcheck_date_ = Convert.ToDateTime(arr(6))
            lastCheck = String.Join("|", arr, 0, 6)
        Catch ex As Exception

        End Try


        If current_time > lastcheck_date_ And current_time > software_installed_date_ And current_time < subscription_start_date Then
            Generate("", 0, "", lastCheck)
        Else
            Generate()
        End If
    End Sub


    ''' <summary>
    ''' Builds the seven-field record, or with a Prefix just the Prefix plus the current time as the
    ''' last field, then encrypts and writes it.
    ''' </summary>
    Public Sub Generate(Optional Key As String = "", Optional subscription_period As Integer = 0, Optional product_id As String = "", Optional Prefix As String = "")
        Dim exe_creation_date As Date = System.IO.File.GetCreationTime(ExePath)
        If Not System.IO.Directory.Exists(AstroFolder) Then
            System.IO.Directory.CreateDirectory(AstroFolder)
        End If
        Dim today_date As Date = DateTime.Now

        Dim subscription_end_date As Date = today_date
        Dim line1 As String
        If Prefix = String.Empty Then

            If Key = String.Empty Then
                ' From index 4 of an uppercased GUID, 19 characters give four groups of four hex
                ' digits joined by dashes, the length SerialKeySubscriptionTrial checks for.
                Key = Guid.NewGuid().ToString.ToUpper.Substring(4, 19)

            End If
            If subscription_period > 0 Then
                subscription_end_date = today_date.AddDays(subscription_period)
            End If
            line1 = $"{Key}|{subscription_period}|{product_id}|{exe_creation_date.ToString("o")}|{today_date.ToString("o")}|{subscription_end_date.ToString("o")}|{today_date.ToString("o")}"
        Else

            line1 = $"{Prefix}|{today_date.ToString("o")}"

        End If

        Dim enc As String = Encrypt(line1, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
        Try
            Dim lic As New IO.StreamWriter(LicPath)
            lic.Write(enc)
            lic.Close()
            ' The creation time is set to the instant written as the last field so IsValid's
            ' creation-time check matches; any write error is swallowed.
            IO.File.SetCreationTime(LicPath, today_date)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the decrypted record, or an empty string when the file is missing or decryption
    ''' throws.
    ''' </summary>
    Private Function DecryptLicenseText() As String
        If Not File.Exists(LicPath) Then
            Return String.Empty
        End If

        Dim sr As New IO.StreamReader(LicPath)

        Dim enc_ As String = sr.ReadToEnd()
        sr.Close()
        Dim dec_ As String
        Try
            dec_ = Decrypt(enc_, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
        Catch e As Exception
            Return String.Empty
        End Try
        Return dec_

    End Function

End Class
