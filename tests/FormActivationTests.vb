Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports AstroSubscribeDLL
Imports Xunit

''' <summary>
''' The dialog as the main program shows it. Its message boxes are modal: a timer on the same
''' thread answers each one and keeps its text. The clipboard is the stand-in in stubs/, which
''' writes what it receives to the file named by ASTRO_CLIPBOARD.
''' </summary>
Public Class FormActivationTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own freshly
    ''' created dialog.
    ''' </summary>
    Private ReadOnly form As New FormActivation()
    ''' <summary>
    ''' Holds the text of each message box the timer closes; Activate and Copy clear it first, then
    ''' join it with "|", so no box gives "" and two boxes give "first|second".
    ''' </summary>
    Private ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread's message loop, including the loop a modal
    ''' MessageBox runs while it waits, which is how a box shown during a click still gets answered
    ''' every 50 ms.
    ''' </summary>
    Private WithEvents answerer As New Timer() With {.Interval = 50}

    ''' <summary>
    ''' Licence files are removed before Show, so the dialog opens with none on disk; the timer
    ''' starts only once the form exists.
    ''' </summary>
    Public Sub New()
        LicenseTests.RemoveLicenseFiles()
        form.Show()
        answerer.Start()
    End Sub

    ''' <summary>
    ''' The timer stops before the form is disposed, so no tick runs against a disposed dialog; the
    ''' licence files a test wrote are then deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        answerer.Stop()
        form.Dispose()
        LicenseTests.RemoveLicenseFiles()
    End Sub

    ''' <summary>
    ''' Matches boxes by runtime type name and reads the private msgbox_text field through
    ''' reflection. If that field were absent, GetField would return Nothing and GetValue would
    ''' throw. ToList copies the matches first, because closing a box changes Application.OpenForms
    ''' while it is being enumerated.
    ''' </summary>
    Private Sub answerer_Tick(sender As Object, e As EventArgs) Handles answerer.Tick
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            box.Close()
        Next
    End Sub

    ''' <summary>
    ''' Find with True also searches nested containers. A missing name makes (0) throw
    ''' IndexOutOfRangeException, and a control of another type makes CType throw
    ''' InvalidCastException.
    ''' </summary>
    Private Function Find(Of T As Control)(name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' PerformClick runs the click handler synchronously. Any box it shows blocks until the timer
    ''' closes it, so by the time the join runs every message has been collected.
    ''' </summary>
    Private Function Activate(key As String, Optional period As String = "") As String
        Find(Of TextBox)("txtActivationKey").Text = key
        Find(Of TextBox)("txtSubscription").Text = period
        messages.Clear()
        Find(Of Button)("btnActivateKey").PerformClick()
        Return String.Join("|", messages)
    End Function

    ''' <summary>
    ''' OnLinkClicked is protected, so reflection calls it with the label's first link, raising
    ''' LinkClicked as a user click would; a label with no links fails at Links(0).
    ''' </summary>
    Private Function Copy(linkName As String) As String
        Dim link = Find(Of LinkLabel)(linkName)
        messages.Clear()
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Return String.Join("|", messages)
    End Function

    <Fact>
    Public Sub OpensWithItsTextAndIcon()
        Assert.Equal("Astro Activation", form.Text)
        Assert.Contains("Activation Key", Find(Of Label)("Label3").Text)
        Assert.NotNull(form.Icon)
        Assert.Equal({"Trial", "Pearl", "Diamond", "Full"}, Find(Of ComboBox)("cmbProductID").Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub ProductChoiceFillsTheKeysAndThePeriodBox()
        Dim product = Find(Of ComboBox)("cmbProductID")
        Dim serial = Find(Of TextBox)("txtSerialKey"), period = Find(Of TextBox)("txtSubscription")
        ' Index 0 is Trial in the item order checked by the test above.
        product.SelectedIndex = 0
        Assert.Equal(AstroLicense.DeviceID, Find(Of TextBox)("txtDeviceID").Text)
        Assert.Equal(New TrialLicense().TrialKey, serial.Text)
        ' 19 characters is four groups of four plus three hyphens, as in "1234-T567-89AB-CDEF".
        Assert.Equal(19, serial.Text.Length)
        Assert.False(period.Visible)
        ' Indices 1 and 2 are Pearl and Diamond; both show the subscription trial key and reveal
        ' the period box.
        For Each index In {1, 2}
            product.SelectedIndex = index
            Assert.Equal(New SubscriptionLicense().TrialKey, serial.Text)
            Assert.True(period.Visible)
        Next
        product.SelectedIndex = 3
        Assert.Equal(AstroLicense.DeviceID, Find(Of TextBox)("txtDeviceID").Text)
        Assert.False(period.Visible)
        ' Choosing Trial again shows the stored key, not a new one.
        product.SelectedIndex = 0
        Dim trialKey = serial.Text
        product.SelectedIndex = 1
        product.SelectedIndex = 0
        Assert.Equal(trialKey, serial.Text)
        Assert.False(New TrialLicense().IsValid())
    End Sub

    <Fact>
    Public Sub ActivateAnswersEachBadKey()
        ' A key of spaces only counts as empty.
        Assert.Equal("Please enter an Activation Key.", Activate("  "))
        Assert.Contains("too short", Activate("1234-T56"))
        ' The product letter starts the second group; P and D with no period stop before the key
        ' itself is checked.
        Assert.Equal("Please enter subscription period", Activate("1234-P567-89AB-CDEF"))
        Assert.Equal("Please enter subscription period", Activate("1234-D567-89AB-CDEF"))
        Assert.Equal("Activation Key is Invalid. Enter Valid Key", Activate("1234-X567-89AB-CDEF"))
        Assert.True(Find(Of Button)("btnActivateKey").Enabled)
        ' A wrong key of a known product is turned down without a word, and the application
        ' ends, as it does for the main program that runs the dialog.
        Find(Of TextBox)("txtActivationKey").Text = "1234-T567-89AB-CDEF"
        messages.Clear()
        ' Application.Run blocks, so the click is scheduled on a timer inside that loop; it stops
        ' itself first so it clicks only once.
        Dim click As New Timer() With {.Interval = 100}
        AddHandler click.Tick, Sub()
                                   click.Stop()
                                   Find(Of Button)("btnActivateKey").PerformClick()
                               End Sub
        click.Start()
        Application.Run(form)
        ' Run returned only because the form closed, and closing a form run this way disposes it.
        Assert.True(form.IsDisposed)
        Assert.Empty(messages)
        Assert.False(AstroUI.ValidateLicense())
    End Sub

    <Fact>
    Public Sub CopyLinksPutTheBoxesOnTheClipboard()
        Dim clipboard = Environment.GetEnvironmentVariable("ASTRO_CLIPBOARD")
        ' With no product chosen, both boxes are still empty.
        Assert.Equal("Device ID is empty. Nothing to copy.", Copy("lnkCopyCustomerID"))
        Assert.Equal("Serial Key is empty. Nothing to copy.", Copy("lnkCopySerialKey"))
        ' Choosing Pearl fills the device and serial boxes, so both links now have something to
        ' copy.
        Find(Of ComboBox)("cmbProductID").SelectedIndex = 1
        Assert.Equal("Device ID copied to clipboard.", Copy("lnkCopyCustomerID"))
        Assert.Equal(AstroLicense.DeviceID, File.ReadAllText(clipboard))
        Assert.Equal("Serial Key copied to clipboard.", Copy("lnkCopySerialKey"))
        Assert.Equal(Find(Of TextBox)("txtSerialKey").Text, File.ReadAllText(clipboard))
    End Sub

    <Fact>
    Public Sub InternetCheckPingsTheConfiguredHost()
        ' The ping check needs this variable set to the loopback address in the test environment.
        Assert.Equal("127.0.0.1", Environment.GetEnvironmentVariable("ASTRO_PING_HOST"))
        Assert.True(form.HasInternetConnection())
    End Sub

    <Fact>
    Public Sub KeyRequestWindowOpens()
        ' The key request window is created and shown on its own, separately from the activation
        ' dialog.
        Dim web As New Frmweb()
        web.Show()
        Assert.True(web.Visible)
        Assert.Equal("Astro Pearl Key Request", web.Text)
        web.Close()
    End Sub

    <Fact>
    Public Sub PersonalityTextsForEachSign()
        ' Signs are numbered 1 for Aries through 12 for Pisces; 13 gives "" instead of throwing.
        Dim texts As New AstroUI.Personality()
        Assert.Equal("Ascendant in Aries", texts(1))
        Assert.Equal("Ascendant in Pisces", texts.Ascendent(12))
        Assert.Equal("Sun in Pisces, Moon in Pisces", texts.Sunmoon(12, 12))
        Assert.Equal("Sun in Aries, Moon in Taurus", texts.Sunmoon(1, 2))
        Assert.Equal("Venus in Pisces", texts.Venus(12))
        Assert.Equal("Jupiter in Aries", texts.Jupiter(1))
        Assert.Equal("Saturn in Virgo", texts.Saturn(6))
        Assert.Equal("", texts.Saturn(13))
    End Sub
End Class
