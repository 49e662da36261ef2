' A license activation dialog: the user picks a product in a combo box, which fills in this
' machine's device ID and, for the trial and subscription choices, a generated serial key. Either
' value can be copied to the clipboard through raw Win32 calls. Entering an activation key
' dispatches on one character of the key to the trial, subscription or full license object, and an
' attempt for a recognized type then exits the application. Closing the form also shuts the whole
' application down, guarded by a flag so the exit runs once. A helper builds a query string from
' the device ID and serial key fields.
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Public Class FormActivation
    ' ===== Clipboard P/Invoke declarations =====
    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function OpenClipboard(hWndNewOwner As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function CloseClipboard() As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function EmptyClipboard() As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function SetClipboardData(uFormat As UInteger, hMem As IntPtr) As IntPtr
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function GlobalAlloc(flags As UInteger, size As UIntPtr) As IntPtr
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function GlobalLock(hMem As IntPtr) As IntPtr
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function GlobalUnlock(hMem As IntPtr) As Boolean
    End Function

    ' Clipboard memory and format constants
    Private Const GMEM_MOVEABLE As UInteger = &H2
    ''' <summary>
    ''' CF_TEXT tells the clipboard the block holds single-byte, null-terminated text, which is why
    ''' the copy routine encodes as ASCII with a trailing null.
    ''' </summary>
    Private Const CF_TEXT As UInteger = 1

    Private Sub lnkCopyCustomerID_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkCopyCustomerID.LinkClicked
        ' Copy the text in the device ID textbox into the clipboard
        CopyToClipboardViaAPI(txtDeviceID.Text, "Device ID")
    End Sub

    Private Sub lnkCopySerialKey_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkCopySerialKey.LinkClicked
        ' Copy the text in the serial key textbox into the clipboard
        CopyToClipboardViaAPI(txtSerialKey.Text, "Serial Key")
    End Sub

    ''' <summary>
    ''' Builds the clipboard block by hand: allocate movable global memory, lock it, copy the bytes,
    ''' unlock it, then hand the handle to the clipboard. Blank or whitespace-only input shows a
    ''' warning and touches nothing. Each outcome is reported in a message box rather than returned.
    ''' </summary>
    Private Sub CopyToClipboardViaAPI(textToCopy As String, itemName As String)
        If String.IsNullOrWhiteSpace(textToCopy) Then
            MsgBox(itemName & " is empty. Nothing to copy.", MsgBoxStyle.Exclamation, "ASTRO")
            Return
        End If

        Try
            ' Convert to ASCII bytes with null terminator (CF_TEXT format)
            Dim textBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(textToCopy & vbNullChar)
            ' The size counts the terminator, so "AB12" gives 5 bytes. ASCII encoding replaces any
            ' non-ASCII character with "?".
            Dim size As UIntPtr = CType(textBytes.Length, UIntPtr)

            ' Allocate global movable memory
            Dim hGlobal As IntPtr = GlobalAlloc(GMEM_MOVEABLE, size)
            If hGlobal = IntPtr.Zero Then
                MsgBox("Failed to allocate memory for clipboard.", MsgBoxStyle.Critical, "ASTRO - Clipboard Error")
                Return
            End If

            ' The inner handler reports failures from locking, copying or the clipboard calls; the
            ' outer one covers encoding and allocation.
            Try
                ' Lock the memory and copy the text
                Dim lockedPtr As IntPtr = GlobalLock(hGlobal)
                If lockedPtr = IntPtr.Zero Then
                    MsgBox("Failed to lock clipboard memory.", MsgBoxStyle.Critical, "ASTRO - Clipboard Error")
                    Return
                End If

                ' Copy bytes into the locked memory
                Marshal.Copy(textBytes, 0, lockedPtr, textBytes.Length)

                ' Unlock the memory
                GlobalUnlock(hGlobal)

                ' Open clipboard
                If OpenClipboard(IntPtr.Zero) Then
                    ' Empty existing clipboard content
                    EmptyClipboard()

                    ' Set the clipboard data
                    SetClipboardData(CF_TEXT, hGlobal)

                    ' Close the clipboard
                    CloseClipboard()

                    ' This message appears whenever the clipboard was opened, whatever
                    ' SetClipboardData returned.
                    MsgBox(itemName & " copied to clipboard.", MsgBoxStyle.Information, "ASTRO")
                Else
                    MsgBox("Failed to open clipboard.", MsgBoxStyle.Critical, "ASTRO - Clipboard Error")
                End If

            Catch ex As Exception
                MsgBox("Failed to copy " & itemName & " to clipboard." & vbCrLf & _
                       "Error: " & ex.Message, MsgBoxStyle.Critical, "ASTRO - Clipboard Error")
            End Try

        Catch ex As Exception
            MsgBox("Failed to copy " & itemName & " to clipboard." & vbCrLf & _
                   "Error: " & ex.Message, MsgBoxStyle.Critical, "ASTRO - Clipboard Error")
        End Try
    End Sub

    Private Sub formactivation_load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub
    ''' <summary>
    ''' Set on the first Closing event and never cleared, so any later Closing event returns at
    ''' once.
    ''' </summary>
    Private exiting As Boolean
    Private Sub formactivation_closing(sender As Object, e As EventArgs) Handles MyBase.Closing
        ' Closing this dialog ends the whole application, not just the form. Application.Exit
        ' closes this form again, and Mono's Exit does not stop that loop, so it runs once.
        If exiting Then Return
        exiting = True
        Application.Exit()
    End Sub

    Private productID As String
    ''' <summary>
    ''' One license object of each kind lives as long as the form; the P and D key types both use
    ''' the subscription object.
    ''' </summary>
    Private tlicense As New TrialLicense
    Private slicense As New SubscriptionLicense
    Private flicense As New FullLicense
    ''' <summary>
    ''' Validates the key text, reads the license type from it, and for subscription types requires
    ''' a period in days. Each recognized type calls Activate and then exits the application whether
    ''' or not activation succeeded, which also runs the Closing handler. An unrecognized type or a
    ''' missing period re-enables the button for another try.
    ''' </summary>
    Private Sub btnActivateKey_Click(sender As Object, e As EventArgs) Handles btnActivateKey.Click
        ' Validate Activation Key before proceeding
        Dim inputKey As String = txtActivationKey.Text.Trim().ToUpper()
        If String.IsNullOrWhiteSpace(inputKey) Then
            MsgBox("Please enter an Activation Key.", MsgBoxStyle.Exclamation, "ASTRO - Input Required")
            txtActivationKey.Focus()
            Return
        End If

        ' Basic format check
        If inputKey.Length < 10 Then
            MsgBox("Activation Key appears to be too short. Please check and try again.", MsgBoxStyle.Exclamation, "ASTRO - Invalid Format")
            txtActivationKey.Focus()
            Return
        End If

        ' Indicate processing to the user
        Dim originalCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        btnActivateKey.Enabled = False
        Application.DoEvents()
        If txtActivationKey.Text = "" Then
            MsgBox("Enter Activation Key")
            txtActivationKey.Focus()
        End If

        ' The character at zero-based index 5 of the raw textbox text selects the type; for a key
        ' "ABCDEP1234" it is "P". The text used here is neither trimmed nor upper-cased.
        productID = txtActivationKey.Text(5)
        Dim period As Integer
        If productID = "P" Or productID = "D" Then
            If txtSubscription.Text = "" Then
                MsgBox("Please enter subscription period")
                txtSubscription.Focus()
                btnActivateKey.Enabled = True
                Exit Sub
            End If

            ' The text is converted implicitly to Integer and capped at 365, so 400 becomes 365.
            ' For T and F keys period stays 0.
            period = txtSubscription.Text.Trim
            If period > 365 Then
                period = 365
            End If
        End If
        Dim subscriptionEndDate As Date
        subscriptionEndDate = Date.Now
        ' The end date is today plus period days and appears only in the P and D messages below;
        ' Activate receives the subscription text itself.
        subscriptionEndDate = (subscriptionEndDate.AddDays(period)).ToString

        If txtActivationKey.Text <> "" Then
            If productID = "T" Then
                If tlicense.Activate(txtActivationKey.Text) = True Then
                    MsgBox(" Activaiton key for Trial License is accepted. Please restart the application.")
                End If
                Application.Exit()
            ElseIf productID = "P" Then
                If slicense.Activate(txtActivationKey.Text, txtSubscription.Text) = True Then
                    MsgBox(" Astro Pearl License is activated till " & subscriptionEndDate &
                           "Please restart the application.")
                End If
                Application.Exit()
            ElseIf productID = "D" Then
                If slicense.Activate(txtActivationKey.Text, txtSubscription.Text) = True Then
                    MsgBox(" Astro Diamond License activated till " & subscriptionEndDate &
                           "Please restart the application.")
                End If
                Application.Exit()
            ElseIf productID = "F" Then
                If flicense.Activate(txtActivationKey.Text) = True Then
                    MsgBox("Activaiton key for Full License is accepted. Please restart the application.")
                End If
                Application.Exit()
            Else
                MsgBox("Activation Key is Invalid. Enter Valid Key")

                txtActivationKey.Focus()
                btnActivateKey.Enabled = True
            End If
            Exit Sub
        End If
        MsgBox("Please enter Activation Key.")
        txtActivationKey.Focus()
    End Sub

    ''' <summary>
    ''' Fills the device ID for each product choice. Indexes 0 to 2 also show a serial key from a
    ''' fresh license object, regenerating it when the stored key is not 19 characters long. Indexes
    ''' 0 and 3 hide the subscription box, which every other selection shows again. Any other index,
    ''' including -1, leaves the fields unchanged apart from showing the subscription box.
    ''' </summary>
    Private Sub cmbProductID_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbProductID.SelectedIndexChanged
        Dim index As Integer
        txtSubscription.Visible = True
        index = cmbProductID.SelectedIndex
        Select Case index
            Case 0
                Dim tl As New TrialLicense
                txtDeviceID.Text = AstroLicense.DeviceID
                ' A 19-character key fits four dash-separated groups of four, the shape getlink
                ' expects when it splits the serial key into four parts.
                If tl.TrialKey.Length <> 19 Then
                    tl.Generate("", 0, "")
                End If
                txtSerialKey.Text = tl.TrialKey
                txtSubscription.Visible = False

            Case 1
                Dim tl As New SubscriptionLicense
                txtDeviceID.Text = AstroLicense.DeviceID
                If tl.TrialKey.Length <> 19 Then
                    tl.Generate("", 0, "", "")
                End If
                txtSerialKey.Text = tl.TrialKey

            Case 2
                Dim tl As New SubscriptionLicense
                txtDeviceID.Text = AstroLicense.DeviceID
                If tl.TrialKey.Length <> 19 Then
                    tl.Generate("", 0, "", "")
                End If
                txtSerialKey.Text = tl.TrialKey
            Case 3
                txtDeviceID.Text = AstroLicense.DeviceID
                txtSubscription.Visible = False
        End Select

    End Sub
    ''' <summary>
    ''' Reports whether a network interface is up and a ping succeeds; with no interface up it
    ''' returns false without sending a ping.
    ''' </summary>
    Public Function HasInternetConnection() As Boolean
        Try
            If Not NetworkInterface.GetIsNetworkAvailable() Then
                Return False
            End If

            Using ping As New Ping()
                ' The host named by ASTRO_PING_HOST (8.8.8.8 when unset) is pinged with a 2000 ms
                ' timeout. Any exception counts as no connection.
                Dim reply = ping.Send(If(Environment.GetEnvironmentVariable("ASTRO_PING_HOST"), "8.8.8.8"), 2000)
                Return (reply.Status = IPStatus.Success)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends the encoded parts straight to baseUrl, so baseUrl supplies the "?" or "&amp;" before
    ''' cid1. A Device ID such as "AB12-CD34" yields cid1=AB12&amp;cid2=CD34; the Serial Key must
    ''' split into exactly four parts, sent as sk1 to sk4. If either field is empty or has the wrong
    ''' number of dash-separated parts, a message is shown and Nothing is returned.
    ''' </summary>
    Private Function getlink(baseUrl As String) As String
        ' Validate and split a single field
        Dim ValidateAndSplit = Function(text As String, partCount As Integer, fieldName As String) As String()
                                   Dim input = text?.Trim()
                                   If String.IsNullOrEmpty(input) Then
                                       MsgBox($"{fieldName} is empty.", MsgBoxStyle.Exclamation, "ASTRO")
                                       Return Nothing
                                   End If

                                   ' Empty parts count, so "AB12--CD34" splits into three parts
                                   ' and fails a two-part check.
                                   Dim parts = input.Split("-"c)
                                   If parts.Length <> partCount Then
                                       MsgBox($"Invalid {fieldName} format.", MsgBoxStyle.Exclamation, "ASTRO")
                                       Return Nothing
                                   End If
                                   Return parts
                               End Function

        ' Retrieve and validate form parts
        Dim deviceParts = ValidateAndSplit(txtDeviceID.Text, 2, "Device ID")
        If deviceParts Is Nothing Then Return Nothing

        Dim keyParts = ValidateAndSplit(txtSerialKey.Text, 4, "Serial Key")
        If keyParts Is Nothing Then Return Nothing

        ' URL encode using escaped characters (e.g., %5B, %20)
        Dim Encode = Function(s As String) Uri.EscapeDataString(s.Trim())

        ' Build query string
        Dim query = $"{baseUrl}cid1={Encode(deviceParts(0))}&cid2={Encode(deviceParts(1))}" &
                $"&sk1={Encode(keyParts(0))}&sk2={Encode(keyParts(1))}" &
                $"&sk3={Encode(keyParts(2))}&sk4={Encode(keyParts(3))}"

        Return query
    End Function

End Class
