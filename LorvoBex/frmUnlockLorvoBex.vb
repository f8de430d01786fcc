''' <summary>
''' A dialog that shows a serial number built from a license file next to the running assembly and
''' takes a registration code to unlock the program. On load, SetFormInformation opens that file
''' through EncyptedLicense and fills the serial number box, and the load handler then sets each
''' link's target. The unlock button passes the typed code to that same license object and, on
''' success, sets Register on the form held in mForm. The license object exists only after
''' SetFormInformation has run, so the load handler must come before any unlock.
''' </summary>
Public Class frmUnlockLorvoBex

    ''' <summary>
    ''' Suffix appended to the customer ID both in the serial number box and in the registration
    ''' link, so the two show the same serial.
    ''' </summary>
    Dim m_sLicenseVersionIdentifier = "-dat51"

    ''' <summary>
    ''' Starts as a fresh frmRegisterInfo; SetParentForm replaces it, so that SetLicenseValue marks
    ''' the caller's form as registered.
    ''' </summary>
    Dim mForm As New frmRegisterInfo

    Friend Sub SetParentForm(ByRef pform As System.Windows.Forms.Form)
        mForm = pform
    End Sub


    ''' <summary>
    ''' Created in SetFormInformation and replaced each time that method runs.
    ''' </summary>
    Dim pLicenseManager As EncyptedLicense
    Dim mComputerCode As String
    Dim mUnlockCode As String

    Private Sub btnContinue_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub btnUnlock_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUnlock.Click
        ' Blank or whitespace-only input is rejected before the license object sees it.
        If Trim(Me.txtRegistrationNumber.Text).Length = 0 Then
            MessageBox.Show("Please enter a valid registration code")

            Exit Sub
        End If

        ' The untrimmed text goes to the license object, and its Boolean result decides the
        ' outcome below.
        m_bValidLicense = pLicenseManager.License(Me.txtRegistrationNumber.Text)

        ' Typing reset reloads the license file through SetFormInformation, which refreshes the
        ' serial number box, then clears the input.
        If Me.txtRegistrationNumber.Text = "reset" Then
            SetFormInformation()
            Me.txtRegistrationNumber.Text = ""
            MessageBox.Show("Your license has been reset.  Email your new Serial Number to info@vendor.example")
            Exit Sub

        End If

        ' SetLicenseValue flags mForm before this dialog closes.
        If m_bValidLicense Then
            SetLicenseValue()
            MessageBox.Show("LorvoBex Successfully Licensed")
            Me.Close()

        Else
            MessageBox.Show("Invalid License Code")
        End If

    End Sub

    Private Sub SetLicenseValue()

        mForm.Register = True
    End Sub
    Private sPath As String
    ''' <summary>
    ''' Opens the license file at sPath and copies its validity and LicenseType into the fields; any
    ''' exception counts as a missing file, giving "missing" and False. sPath is set only by
    ''' SetFormInformation.
    ''' </summary>
    Private Function RegisterApp() As Boolean
        'Verify the validity of the license
        Try

            Dim oLicense As New EncyptedLicense(sPath)

            If oLicense.HasValidLicense Then
                m_bValidLicense = True
                m_sLicenseInfo = oLicense.LicenseType
                Return True
            Else
                m_bValidLicense = False
                m_sLicenseInfo = oLicense.LicenseType
                Return False
            End If
        Catch
            MessageBox.Show("Missing License File")
            m_bValidLicense = False
            m_sLicenseInfo = "missing"

            Return False
        End Try


    End Function
    Private m_bValidLicense As Boolean
    Private m_sLicenseInfo As String

    Private Sub SetFormInformation()
        Try
            sPath = System.Reflection.Assembly.GetExecutingAssembly().Location.ToString
            ' The .dat file is expected beside the add-in DLL. Replace is case-sensitive, so the
            ' path only changes when the name is exactly LorvoBex.dll.
            sPath = sPath.Replace("LorvoBex.dll", "lorvobex.dat")
            pLicenseManager = New EncyptedLicense(sPath, True)
            ' Serial shown to the user is CustomerID followed by the suffix.
            Me.txtSerialNumber.Text = pLicenseManager.CustomerID & Me.m_sLicenseVersionIdentifier
        Catch ex As Exception
            ' Any failure to open the file shows the path with the error and closes the dialog.
            MessageBox.Show("Attempt to open " & sPath & "  " & ex.Message)
            Me.Close()
        End Try
    End Sub
    Private Sub frmUnlockLorvoBex_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFormInformation()

        ' The whole link text is clickable, and the address stored as LinkData is what the
        ' LinkClicked handlers open.
        Me.lnkContact.Links.Add(0, Me.lnkContact.Text.Length, "http://vendor.example/contactus.aspx")
        Me.lnkCost.Links.Add(0, Me.lnkCost.Text.Length, "http://vendor.example/purchase.aspx")
        Dim encryptedURL As String
        ' Carries the same serial shown in txtSerialNumber.
        encryptedURL = "http://registration.vendor.example/register?product=LorvoBex&sn=" & pLicenseManager.CustomerID & Me.m_sLicenseVersionIdentifier
        Me.LinkLabelUnlock.Links.Add(0, Me.lnkContact.Text.Length, encryptedURL)

    End Sub

    Private Sub txtRegistrationNumber_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Chr(47) and Chr(58) bracket the digits 0 to 9, and Chr(8) is backspace; every other key
        ' is swallowed.
        If (e.KeyChar > Chr(47) And e.KeyChar < Chr(58)) Or (e.KeyChar = Chr(8)) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub lnkContact_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkContact.LinkClicked
        Dim sURL As String
        sURL = CType(e.Link.LinkData, String)
        ' Process.Start opens the address with the system's default handler.
        System.Diagnostics.Process.Start(sURL)
    End Sub

    Private Sub lnkCost_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkCost.LinkClicked
        Dim sURL As String
        sURL = CType(e.Link.LinkData, String)
        System.Diagnostics.Process.Start(sURL)
    End Sub

    Private Sub LinkLabelUnlock_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelUnlock.LinkClicked
        Dim sURL As String
        sURL = CType(e.Link.LinkData, String)
        System.Diagnostics.Process.Start(sURL)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
