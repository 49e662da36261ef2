Imports System.IO
Imports System.Reflection
Imports AstroUtil.RijndaelSimple

''' <summary>
''' Trial license kept as an encrypted six-field record: 0 key, 1 day count, 2 exe creation time, 3
''' write time, 4 end date, 5 write time again (refreshed by Update).
''' </summary>
Public Class TrialLicense
    Inherits AstroLicense

    Private ReadOnly ExePath As String = Assembly.GetExecutingAssembly().Location
    ''' <summary>
    ''' Passed unchanged to both Encrypt and Decrypt; the salt and vector differ from the
    ''' subscription license's, so each record decrypts only with its own class's values.
    ''' </summary>
    Private ReadOnly passPhrase As String = "PASSPHRASE_PLACEHOLDER"
    Private ReadOnly saltValue As String = "TRIAL_SALT_PLACEHOLDER"
    Private ReadOnly hashAlgorithm As String = "SHA1"
    Private ReadOnly passwordIterations As Integer = 2
    Private ReadOnly initVector As String = "IV_PLACEHOLDER_T"
    Private ReadOnly keySize As Integer = 256
    Private trialCount_ As Integer = 0

    Public Function Activate(ActivationKey As String) As Boolean
        Try
            ' Accepts only the key derived from the current TrialKey with code T, then rewrites
            ' the record with that key and an end date 30 days ahead.
            Dim count As Integer = 30
            Dim trial = GenerateActivationKey(TrialKey, "T")

            If ActivationKey = trial Then
                Generate(TrialKey, count)
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public ReadOnly Property TrialKey As String
        Get
            Dim arr As String() = DecryptLicenseText().Split("|"c)

            If arr.Length = 0 Then
                Return String.Empty
            End If
            Return arr(0)
        End Get
    End Property

    Private ReadOnly Property LicPath As String
        Get
            Return AstroUI.TrialLicPath
        End Get
    End Property

    ''' <summary>
    ''' Days left as computed by the most recent IsValid call; zero after a failed check.
    ''' </summary>
    Public ReadOnly Property TrialCount As Integer
        Get
            Return trialCount_
        End Get
    End Property

    Public Overrides Function IsValid() As Boolean
        Dim install_date_ As Date
        Dim lastCheck_ As Date
        Dim valid_ As Boolean = True

        If IO.File.Exists(LicPath) = False Then

            valid_ = False
        End If

        ' Field 5 must equal the file's creation time, which Generate sets to that same instant.
        Dim creationDate As Date = System.IO.File.GetCreationTime(LicPath)
        Dim arr As String() = DecryptLicenseText().Split("|"c)
        Dim count_ As Integer = 0
        Try
            count_ = Convert.ToInt32(arr(1))

            Dim startDate As Date = DateTime.Now
            install_date_ = Convert.ToDateTime(arr(3))
            Dim currentDate As Date = Convert.ToDateTime(arr(4))
            lastCheck_ = Convert.ToDateTime(arr(5))

            If (creationDate <> lastCheck_) Then
                valid_ = False
            End If

            ' Fails when now is before the write time (fields 3 and 5) or past the end date in
            ' field 4; a record with a nonzero count is then replaced by a default one with count
            ' 0.
            If ((startDate < lastCheck_) Or (startDate > currentDate) Or (startDate < install_date_)) Then
                valid_ = False
                If Not count_ = 0 Then
                    Generate()
                End If
            End If

            Dim remainingdays As TimeSpan
            ' A day is added before subtracting, so the end day still counts: written at 10:00
            ' with count 30 and checked at 11:00 the same day gives 30 days 23 hours, so 30.
            remainingdays = currentDate.AddDays(1).Subtract(startDate)
            count_ = remainingdays.Days
            If count_ <= 0 Then
                valid_ = False
            End If
        Catch ex As Exception
            valid_ = False
        End Try
        If Not valid_ Then
            count_ = 0
        End If
        trialCount_ = count_
        Return valid_
    End Function

    ''' <summary>
    ''' If now is after fields 3 and 5 and before the end date in field 4, fields 0 to 4 are kept
    ''' and field 5 becomes now, renewing the creation-time match; otherwise, including a parse
    ''' failure where every date equals now and the strict comparisons fail, Generate() runs.
    ''' </summary>
    Public Sub Update()
        Dim arr As String() = DecryptLicenseText().Split("|"c)
        Dim lastCheck As String = ""
        Dim startDate As Date = DateTime.Now
        Dim install_date_ As Date = startDate
        Dim lastCheck_ As Date = startDate
        Dim current_date_ As Date = startDate
        Try
            Dim count_ As Integer = Convert.ToInt32(arr(1))
            install_date_ = Convert.ToDateTime(arr(3))
            lastCheck_ = Convert.ToDateTime(arr(4))
            current_date_ = Convert.ToDateTime(arr(5))
            lastCheck = String.Join("|", arr, 0, 5)
        Catch ex As Exception

        End Try
        If (startDate > current_date_) And (startDate > install_date_) And (startDate < lastCheck_) Then

            Generate("", 0, lastCheck)
        Else
            ' Invalidate the current license
            Generate()

        End If
    End Sub


    ''' <summary>
    ''' Without a Prefix writes the six-field record, where a Count of 0 makes the end date equal
    ''' the write time; with a Prefix writes the Prefix plus the current time.
    ''' </summary>
    Public Sub Generate(Optional Key As String = "", Optional Count As Integer = 0, Optional Prefix As String = "")
        Dim creationDate As Date = System.IO.File.GetCreationTime(ExePath)

        Dim startDate As Date = DateTime.Now
        Dim currentDate As Date = startDate
        Dim line1 As String
        If Prefix = String.Empty Then
            If Key = String.Empty Then
                Key = Guid.NewGuid().ToString.ToUpper.Substring(4, 19)
            End If
            If Count > 0 Then
                currentDate = startDate.AddDays(Count)
            End If
            line1 = String.Format("{0}|{1}|{2}|{3}|{4}|{5}", Key, Count, creationDate.ToString("o"), startDate.ToString("o"), currentDate.ToString("o"), startDate.ToString("o"))
        Else

            line1 = String.Format("{0}|{1}", Prefix, startDate.ToString("o"))
        End If


        Dim enc As String = Encrypt(line1, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
        Try
            Dim lic As New IO.StreamWriter(LicPath)
            lic.Write(enc)
            lic.Close()
            ' Creation time matches the last field so IsValid's check passes; write errors are
            ' swallowed.
            IO.File.SetCreationTime(LicPath, startDate)
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Empty string on a missing file or a decryption exception, after which IsValid's parsing
    ''' fails.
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
