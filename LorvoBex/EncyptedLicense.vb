Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.IO
Imports System.Globalization
Friend Class EncyptedLicense
    Friend Enum LorvoBexLicense
        Expired = 0
        LorvoBexPro = 1
        LorvoBex = 2
        EvaluationFull = 3
        Evaluation = 4
        Invalid = 5
    End Enum
    Friend Enum InvalidError
        ComputerNameChanged = 0
        None = 1
    End Enum

    Private m_sErrorRecord As String = ""

    Private mHasValidLicense As Boolean = False
    Private mLicenseString As String = ""
    ' Values defined when reading the currennt computer 
    Private mThisComputerName As String
    Private mThisCodedComputerName As Object

    Private mNow As String

    ' Values read from a license.dat file
    Private mComputerName As String
    Private mCodedComputerName As Object
    Private mCode As String
    Private mStartDate As String
    Private mEndDate As String
    Private mVersion As String
    Private mLorvoBexLicense As LorvoBexLicense = LorvoBexLicense.Expired
    Private mInvalidError As InvalidError = InvalidError.None

    Private mLicensePath As String
    Private mLicenseType As String
    Private usCulture As New System.Globalization.CultureInfo("en-US")

    Friend Sub New(ByVal LicensePath As String)
        mLicensePath = LicensePath
        m_sErrorRecord += LicensePath & vbCr
    End Sub
    Friend Sub New(ByVal LicensePath As String, ByVal register As Boolean)
        mLicensePath = LicensePath
        PopulateObject()
    End Sub
    Friend Sub New(ByVal Path As String, ByRef Err As String)
        mLicensePath = Path
        PopulateObject()

    End Sub
    Friend ReadOnly Property InvalidErrorType() As InvalidError
        Get
            Return mInvalidError
        End Get
    End Property

    Friend ReadOnly Property LicenseVersion() As LorvoBexLicense
        Get
            Return mLorvoBexLicense
        End Get
    End Property
    Friend ReadOnly Property LicenseType() As String
        Get
            Return mVersion
        End Get
    End Property
    Friend ReadOnly Property CustomerID() As String
        Get
            Return mCodedComputerName.ToString
        End Get
    End Property
    Friend Function HasValidLicense() As Boolean
        PopulateObject()
        Dim FRM As New frmOutputErrors
        Return mHasValidLicense
    End Function
    Private Sub PopulateObject()
        usCulture.DateTimeFormat.DateSeparator = "/"
        m_sErrorRecord += "Populating Information" & vbCr
        Try
            mThisComputerName = SetComputerName()
            mThisCodedComputerName = SetCodedComputerName()
            If mThisComputerName.Trim.Length = 0 Then
                mThisComputerName = "Fenvidor.1"
            End If
        Catch ex As Exception
            MessageBox.Show("Error reading computer name " & ex.Message)
        End Try

        Dim szCurrentCulture As String
        szCurrentCulture = System.Globalization.CultureInfo.CurrentCulture.ToString

        m_sErrorRecord += szCurrentCulture & vbCr
        m_sErrorRecord += mThisComputerName & vbCr
        m_sErrorRecord += mThisCodedComputerName & vbCr
        mNow = SetCurrentDateTime()

        mHasValidLicense = False

        Dim sPath As String = ""
        'Check to see if a registered license exists
        Dim bLicenseExists As Boolean = File.Exists(mLicensePath)

        m_sErrorRecord += "Does " & mLicensePath & " Exist -- Result = " & bLicenseExists & vbCr
        If bLicenseExists Then

            mLicenseString = BinaryReader(mLicensePath)
            'Parse license into the object variables
            ParseLicense(mLicenseString)
            RunLicenseValidation()
        Else
            'Check to see if an upgrade exists
            'This routine will first confirm the existance of an upgrade substitution
            'in the user directory and next, if it is found, will convert that 
            'license into a current system Licence.dat in the applications start directory.
            'Only one upgrade path will be maintained. The previous LorvoBex upgrade installation
            'Had more than one and will be convared to this one.
            If CheckForUpgrade() = False Then
                'Otherwise create an evaluatio license for the user
                CreateEvalLicense()
                PopulateObject()
            End If
        End If
    End Sub
    Public Sub CreateKey()
        Dim reg As RegistryKey
        reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
        reg.CreateSubKey("LorvoBex")
        reg.Close()
    End Sub
    Public Function WriteToRegistry(ByVal encodedLicense As String) As Boolean
        Dim reg As RegistryKey
        reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\LorvoBex", True)
        reg.SetValue("license", encodedLicense)
        reg.SetValue("Version", "1.47")
        reg.Close()
    End Function
    Private Function CheckForUpgrade() As Boolean
        'Looks in the users "all users" folder for a LorvoBex.dat registration file.
        'Should find it for those users that LorvoBex has been already been licensed
        'When upgrade was installed it will populate the installation license file.
        Dim bHasUpgraded As Boolean = False
        If System.IO.File.Exists(Application.UserAppDataPath & "\lorvobex.dat") Then
            mLicenseString = BinaryReader(Application.UserAppDataPath & "\lorvobex.dat")
            'Errors are okay in binary reader...only reports error to output file but file is not returned.
            BinaryWriter(mLicensePath, mLicenseString)


            ParseLicense(mLicenseString)
            RunLicenseValidation()
            bHasUpgraded = True
        End If

        Return bHasUpgraded
    End Function
    Private Sub RunLicenseValidation()
        Dim szCurrentCulture As String
        szCurrentCulture = System.Globalization.CultureInfo.CurrentCulture.ToString
        Try
            ' If the computer names are equal then the user
            ' has a registered and valid copy of the program
            If mThisComputerName = mComputerName Then
                If mVersion = "LorvoBex" Then
                    mLorvoBexLicense = LorvoBexLicense.LorvoBex
                    mHasValidLicense = True
                ElseIf mVersion = "LorvoBexPro" Then
                    mLorvoBexLicense = LorvoBexLicense.LorvoBexPro
                    mHasValidLicense = True
                End If
            ElseIf mComputerName = "Fenvidor" Then
                ' Otherwise check to see if the program has been installed
                ' and reset it version to eval if the version has not changed.
                ' This ability allows the same machine to update merely by deleting
                ' or renaming the old license.dat file.
                mComputerName = mThisComputerName
                mCodedComputerName = mThisCodedComputerName
                mStartDate = mNow
                mEndDate = SetEndDate()
                mVersion = "Evaluation"
                mLorvoBexLicense = LorvoBexLicense.Evaluation
                BinaryWriter(mLicensePath, WriteLicenseString)
            Else
                mLorvoBexLicense = LorvoBexLicense.Invalid
                mInvalidError = InvalidError.ComputerNameChanged
                mHasValidLicense = False
                Exit Sub
            End If

            m_sErrorRecord += "Running Validation"
            If mVersion = "Evaluation" Then
                If CheckDates() Then
                    mHasValidLicense = True
                    mLorvoBexLicense = LorvoBexLicense.Evaluation
                Else
                    mHasValidLicense = False
                    mVersion = "Expired"
                    mLorvoBexLicense = LorvoBexLicense.Expired
                    BinaryWriter(mLicensePath, WriteLicenseString)
                End If
            End If

            If mVersion = "Expired" Then
                mHasValidLicense = False
                mLorvoBexLicense = LorvoBexLicense.Expired
            End If
        Catch ex As Exception
            MessageBox.Show("RunVal:   " & ex.Message)
        End Try

    End Sub

    Friend Function ReadLicense() As String
        ReadLicense = BinaryReader(mLicensePath)
    End Function
    Friend Sub CreateLicense(ByVal LicenseString As String)
        PopulateObject()
        Dim sValue As String = LicenseString
        BinaryWriter(mLicensePath, sValue)
        PopulateObject()
    End Sub
    Friend Sub CreateEvalLicense()
        Dim sValue As String = "Fenvidor,CodedComputerName,000000,StartDate,LastDate,Evaluation"
        BinaryWriter(mLicensePath, sValue)
    End Sub
    Private Sub ParseLicense(ByVal License As String)
        m_sErrorRecord += "Parsing License Value = " & License & vbCr
        Dim sVal() As String
        Try
            sVal = License.Split(","c)
            m_sErrorRecord += "Split Length = " & sVal.Length.ToString & vbCr
            mComputerName = sVal(0)
            m_sErrorRecord += "sVal(0) = " & mComputerName & vbCr
            mCodedComputerName = sVal(1)
            m_sErrorRecord += "sVal(1) = " & mCodedComputerName & vbCr

            mCode = sVal(2)
            m_sErrorRecord += "sVal(2) = " & mCode & vbCr
            mStartDate = sVal(3)
            m_sErrorRecord += "sVal(3) = " & mStartDate & vbCr
            mEndDate = sVal(4)
            m_sErrorRecord += "sVal(4) = " & mEndDate & vbCr
            mVersion = sVal(5)
            m_sErrorRecord += "sVal(5) = " & mVersion & vbCr
        Catch ex As Exception
            m_sErrorRecord += "Error parsing license: " & ex.Message & vbCr
        End Try
    End Sub

    Private Function CheckDates() As Boolean
        CheckDates = False
        Try
            Dim datBeginDate As DateTime = DateFromString(mStartDate)
            Dim datEndDate As DateTime = DateFromString(mEndDate)
            Dim datNowDate As DateTime = DateFromString(mNow)
            If (datNowDate >= datBeginDate) And (datNowDate <= datEndDate) Then
                CheckDates = True
            End If
        Catch ex As Exception
            m_sErrorRecord += "Error Checking Dates: " & ex.Message & vbCr
        End Try
    End Function
    Private Function DateFromString(ByVal sDate As String) As DateTime
        Dim DateArray() As String
        Dim datReturn As DateTime
        Try
            DateArray = sDate.Split("/"c)
            datReturn = New Date(CInt(DateArray(2).ToString), CInt(DateArray(0).ToString), CInt(DateArray(1).ToString))
        Catch ex As Exception
            MessageBox.Show("Error Parsing Date: " & ex.Message)
        End Try
        Return datReturn
    End Function
    Friend Function License(ByVal LicenseCode As String) As Boolean
        If LicenseCode = "reset" Then
            CreateEvalLicense()
            Return False
        End If

        m_sErrorRecord = "License" & vbCr
        PopulateObject()
        mCode = LicenseCode
        If ResolveLicenseCode() Then
            PopulateObject()
            If Not mInvalidError = InvalidError.ComputerNameChanged Then
                mVersion = "LorvoBex"
                mLorvoBexLicense = LorvoBexLicense.LorvoBex
                BinaryWriter(mLicensePath, WriteLicenseString())
                BinaryWriter(Application.UserAppDataPath & "\lorvobex.dat", WriteLicenseString())
                PopulateObject()
                Return True
            End If
        Else
            Return False
        End If
    End Function
    Private Function ResolveLicenseCode() As Boolean
        m_sErrorRecord += "Resolving License" & vbCr
        'strCode should be entered by user as an encoded 7 digit number
        Dim iCode As Integer
        Dim iCustomer As Integer

        Try
            iCode = CInt(mCode)
            iCustomer = CInt(mCodedComputerName)
        Catch ex As Exception
            Return False
        End Try
        ' Decoding method convert customer number to an integer.
        ' Divide that number by 1.87 and round to the nearest integer. 
        ' Subtract the rounded value from the original code.
        ' Customer name format is: Fenvidor.1
        ' Version names are Evaluation and LorvoBex
        iCustomer = CInt(iCustomer / 1.87)
        Dim LicCode As Integer = iCode - iCustomer
        If LicCode = 10 Then
            Return True
        Else
            Return False
        End If

    End Function
    Private Function SetEndDate() As String
        Dim sEndDate As String = ""
        Dim datEnd As DateTime
        Dim datBegin As DateTime

        Try
            datBegin = DateTime.UtcNow
            datEnd = datBegin
            datEnd = datBegin.Date.Add(TimeSpan.FromDays(14))
            sEndDate = datEnd.ToString("MM/dd/yyyy", usCulture.DateTimeFormat)
        Catch ex As Exception
            MessageBox.Show("Error Setting End Data: " & ex.Message)
        End Try
        m_sErrorRecord += "Setting End Date = " & sEndDate & vbCr
        Return sEndDate
    End Function
    Private Function WriteLicenseString() As String
        Dim sLicense As String = ""
        sLicense += mComputerName & ","
        sLicense += mCodedComputerName & ","
        sLicense += mCode & ","
        sLicense += mStartDate & ","
        sLicense += mEndDate & ","
        sLicense += mVersion & ","

        m_sErrorRecord += "WriteLicense = " & sLicense
        Return sLicense
    End Function

    Private Function SetComputerName() As String
        Dim sCurrComp As String = ""
        Try
            sCurrComp = SystemInformation.ComputerName
        Catch ex As Exception
            MessageBox.Show("Error Getting Computer Name: " & ex.Message)
        End Try
        m_sErrorRecord += "Setting Computer Name = " & sCurrComp & vbCr
        Return sCurrComp
    End Function
    Private Function SetCurrentDateTime() As String
        Dim sCurrentDate As String = ""
        Dim datCurrentDate As DateTime
        Try
            datCurrentDate = DateTime.UtcNow.Date
            sCurrentDate = datCurrentDate.ToString("MM/dd/yyyy", usCulture.DateTimeFormat)
        Catch ex As Exception
            MessageBox.Show("Error Setting Current Data: " & ex.Message)
        End Try
        m_sErrorRecord += "Setting Current Date = " & sCurrentDate & vbCr
        Return sCurrentDate
    End Function
    Private Function SetCodedComputerName() As String
        Dim sVal As String = ""
        Dim iVal As Integer
        Dim rand As New Random
        iVal = rand.Next(1000000, 10000000)
        Return iVal.ToString
    End Function
    Private Sub BinaryWriter(ByVal path As String, ByVal value As String)
        Dim tripleDES As New TripleDES
        Dim encryptedValue() As Byte = Nothing
        Dim sDecrypted As String = ""
        encryptedValue = tripleDES.Encrypt(value)
        writeFile(encryptedValue, path)
    End Sub
    Private Sub writeFile(ByVal byteData() As Byte, ByVal path As String)
        'creates or opens a binary file
        Dim fs As New FileStream(path, FileMode.Create)
        'writes the data to file
        fs.Write(byteData, 0, byteData.Length)
        fs.Close()  'closes the file
    End Sub
    Private Function BinaryReader(ByVal path As String) As String
        Dim result() As Byte
        Dim sDecrypted As String = ""
        Dim tripleDES As New TripleDES
        Try

            'reads the binary file
            result = readFile(path)
            'decrypts the value
            sDecrypted = tripleDES.Decrypt(result)
        Catch ex As Exception
            m_sErrorRecord += "Binary Reader Result = " & sDecrypted & vbCr
        End Try
        Return sDecrypted
    End Function
    Private Function readFile(ByVal path As String) As Byte()
        Dim result() As Byte = Nothing
        Try
            Dim f As New FileInfo(path)
            'holds file length
            Dim fLen As Long = f.Length
            Dim fs As New FileStream(path, FileMode.Open, FileAccess.Read)
            'opens and reads the binary file from disk
            Dim reader As New System.IO.BinaryReader(fs)
            result = reader.ReadBytes(CInt(fLen)) 'reads the values into memory
            reader.Close()  'closes the file
            fs.Close()  'closes the stream
        Catch ex As Exception
            m_sErrorRecord += "Error reading binary file (readFile()) = " & vbCr
        End Try
        Return result
    End Function

End Class
