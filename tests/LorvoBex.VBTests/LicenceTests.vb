''' <summary>
''' The evaluation licence, the nag and unlock forms, expired and moved licences, and the About,
''' Help, Edit Attributes forms. No test makes a licence that reads as registered.
''' </summary>
Public Class LicenceTests

    ''' <summary>
    ''' The plug-in's licence file sits beside its assembly; tests here share this one file, so each
    ''' deletes or rewrites it as it needs.
    ''' </summary>
    Private Shared ReadOnly PluginLicence As String = GetType(frmMapWin2KML).Assembly.Location.Replace("LorvoBex.dll", "lorvobex.dat")

    ''' <summary>Writes a licence through the class's own writer.</summary>
    Private Shared Sub WriteLicence(ByVal path As String, ByVal computer As String, ByVal startDate As String, ByVal endDate As String, ByVal version As String)
        ' Fields in order: computer name, customer id, a zero field, start date, end date and
        ' version; the first-run test reads the end date as field 4 and the version as field 5.
        Call New EncyptedLicense(path).CreateLicense(computer & ",1234567,000000," & startDate & "," & endDate & "," & version)
    End Sub

    <Fact>
    Public Sub DatesOutsideTheWindowExpireAndTheFileRoundTripsThroughTripleDes()
        Dim path As String = IO.Path.Combine(NewFolder(), "lorvobex.dat")
        Dim today As Date = Date.UtcNow.Date
        ' One window lies wholly in the past and one starts two days ahead; both must read as
        ' Expired, so a licence not yet started counts as expired too. Dates are month/day/year in
        ' the invariant culture.
        For Each window As String() In {New String() {"01/01/2020", "01/15/2020"}, New String() {today.AddDays(2).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture), today.AddDays(9).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)}}
            WriteLicence(path, SystemInformation.ComputerName, window(0), window(1), "Evaluation")
            Dim licence As New EncyptedLicense(path, True)
            Assert.Equal(EncyptedLicense.LorvoBexLicense.Expired, licence.LicenseVersion)
            Assert.Equal("1234567", licence.CustomerID)
            Assert.Equal("Expired", licence.LicenseType)
            ' The stored bytes decrypt with TripleDES back to the comma-separated text that was
            ' written.
            Assert.StartsWith(SystemInformation.ComputerName & ",1234567,000000,", New TripleDES().Decrypt(File.ReadAllBytes(path)))
        Next
        ' A window from yesterday to tomorrow contains today, so the licence reads as Evaluation.
        WriteLicence(path, SystemInformation.ComputerName, today.AddDays(-1).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture), today.AddDays(1).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture), "Evaluation")
        Assert.Equal(EncyptedLicense.LorvoBexLicense.Evaluation, New EncyptedLicense(path, True).LicenseVersion)
    End Sub

    <Fact>
    Public Sub FirstRunWritesAFourteenDayEvaluationAndTheEditorSaysSo()
        ' Deleting the file makes starting the host write a fresh evaluation licence.
        File.Delete(PluginLicence)
        Dim host As MapWindow.MainForm = StartHost(WriteShapefile("roads", Geo, Feature(Line(15, 42, 15.1, 42.1), "NAME", "Main")))
        Dim fields As String() = New TripleDES().Decrypt(File.ReadAllBytes(PluginLicence)).Split(","c)
        Assert.Equal(SystemInformation.ComputerName, fields(0))
        ' The new licence ends 14 days after today's UTC date, in month/day/year form.
        Assert.Equal(Date.UtcNow.Date.AddDays(14).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture), fields(4))
        Assert.Equal("Evaluation", fields(5))
        Using answers As New Answers
            Assert.Equal("LorvoBex Evaluation", OpenEditor(host).Text)
            Assert.Single(answers.Seen, Function(s) s.StartsWith("frmRegisterInfo:LorvoBex is Shareware"))
            KmlEditor.Close()
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub NagDialogRegisterOpensTheUnlockForm()
        Dim nag As New frmRegisterInfo
        nag.IsDemo = True
        nag.SetInfo()
        Using answers As New Answers
            ' Cancels the unlock form as soon as it opens, so the Register click returns to the
            ' still-open nag.
            answers.Custom(GetType(frmUnlockLorvoBex)) = Sub(f) CType(f, frmUnlockLorvoBex).btnCancel.PerformClick()
            nag.Show()
            nag.btnRegister.PerformClick()
            Assert.Contains(answers.Seen, Function(s) s.StartsWith("frmUnlockLorvoBex:"))
        End Using
        Assert.True(nag.Visible)
        nag.btnContinue.PerformClick()
        Assert.False(nag.Visible)
    End Sub

    <Fact>
    Public Sub UnlockFormShowsTheSerialRefusesEmptyAndWrongCodesAndResets()
        Using answers As New Answers
            Dim unlock As New frmUnlockLorvoBex
            unlock.Show()
            Dim serial As String = unlock.txtSerialNumber.Text
            ' The serial shown is the licence's customer id followed by "-dat51".
            Assert.Equal(New EncyptedLicense(PluginLicence, True).CustomerID & "-dat51", serial)
            Dim before As Byte() = File.ReadAllBytes(PluginLicence)
            ' First an empty code, then a wrong one; each gets its own message, in order, and the
            ' licence file stays byte for byte unchanged.
            unlock.btnUnlock.PerformClick()
            unlock.txtRegistrationNumber.Text = "1234"
            unlock.btnUnlock.PerformClick()
            Assert.Equal({"message:Please enter a valid registration code", "message:Invalid License Code"}, answers.Seen.ToArray)
            Assert.Equal(before, File.ReadAllBytes(PluginLicence))
            Assert.Equal(EncyptedLicense.LorvoBexLicense.Evaluation, New EncyptedLicense(PluginLicence, True).LicenseVersion)

            ' The code "reset" rewrites the licence with a new customer id, and the form then
            ' shows the serial built from it.
            unlock.txtRegistrationNumber.Text = "reset"
            unlock.btnUnlock.PerformClick()
            Assert.NotEqual(serial, unlock.txtSerialNumber.Text)
            Assert.Equal(New EncyptedLicense(PluginLicence, True).CustomerID & "-dat51", unlock.txtSerialNumber.Text)
            Assert.Equal("message:Your license has been reset.  Email your new Serial Number to info@vendor.example", answers.Seen.Last)
            unlock.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AnExpiredLicenceGetsTheExpiredNagAndStopsGeoRss()
        Dim host As MapWindow.MainForm = StartHost(WriteShapefile("wells", Geo, Feature(Pt(15, 42), "NAME", "A")))
        Try
            ' Written after the host has started, so the expired state is picked up when the
            ' editor opens.
            WriteLicence(PluginLicence, SystemInformation.ComputerName, "01/01/2020", "01/15/2020", "Evaluation")
            Using answers As New Answers(Path.Combine(NewFolder(), "wells.xml"))
                Dim editor As frmMapWin2KML = OpenEditor(host)
                Assert.Equal("LorvoBex Expired", editor.Text)
                Assert.Contains(answers.Seen, Function(s) s.StartsWith("frmRegisterInfo:Your LorvoBex Evaluation has expired."))
                ' On an expired licence GeoRSS export shows no dialog, and the single path given
                ' to Answers remains the only one listed.
                editor.btnGeoRss.PerformClick()
                Assert.DoesNotContain(answers.Seen, Function(s) s.StartsWith("DialogForm"))
                Assert.Single(answers.Files)
                editor.Close()
            End Using
        Finally
            ' Removing the file leaves later tests to start from a first-run licence.
            File.Delete(PluginLicence)
        End Try
        host.Close()
    End Sub

    <Fact>
    Public Sub ALicenceMadeForAnotherComputerIsInvalidAndTheEditorSaysSo()
        Dim host As MapWindow.MainForm = StartHost(WriteShapefile("wells", Geo, Feature(Pt(15, 42), "NAME", "A")))
        Try
            ' The date window still covers today, so only the computer name makes this licence
            ' invalid.
            WriteLicence(PluginLicence, "SomeOtherComputer", "01/01/2020", "01/15/2099", "Evaluation")
            Dim licence As New EncyptedLicense(PluginLicence, True)
            Assert.Equal(EncyptedLicense.LorvoBexLicense.Invalid, licence.LicenseVersion)
            Assert.Equal(EncyptedLicense.InvalidError.ComputerNameChanged, licence.InvalidErrorType)
            Using answers As New Answers
                OpenEditor(host).Close()
                Assert.Contains(answers.Seen, Function(s) s.StartsWith("message:It appears that his computer is different than the one this license was created for."))
                ' An invalid licence shows the computer message but no nag form.
                Assert.DoesNotContain(answers.Seen, Function(s) s.StartsWith("frmRegisterInfo"))
            End Using
        Finally
            File.Delete(PluginLicence)
        End Try
        host.Close()
    End Sub

    <Fact>
    Public Sub AboutAndEditAttributesOpenWhatTheySay()
        Dim host As MapWindow.MainForm = StartHost(WriteShapefile("wells", Geo, Feature(Pt(15, 42), "NAME", "A")))
        ClickMenu(host, "About")
        Dim about As frmAbout = Application.OpenForms.OfType(Of frmAbout).Single
        Assert.Equal("http://www.projectblog.example/", about.lblHomePage.Links(0).LinkData)
        Assert.Equal("http://kmlexporter.example", about.lnkLorvoBex.Links(0).LinkData)
        about.btnClose.PerformClick()
        ' The editor's Advanced button that opens it is hidden in its designer.
        Dim attributes As New frmAttributes
        attributes.Show()
        attributes.btnCancel.PerformClick()
        ' Cancel closes the form, leaving none open.
        Assert.Empty(Application.OpenForms.OfType(Of frmAttributes))
        host.Close()
    End Sub
End Class
