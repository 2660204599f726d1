Imports System.IO
Imports System.Management
Imports Microsoft.Win32
Imports Deployment

Partial Public Class Form1
    Inherits Form

    'Dim license info 

    Private Const EncryptionKey As String = "CHANGE-ME-KEY-16"
    'End of user licence details 

    Private Function FormatLicenseKey(ByVal strPrefix As String) As String
        Dim r As String

        r = EncryptToHex(strPrefix.ToUpper())

        If Not String.IsNullOrWhiteSpace(r) Then
            ' Keeps the first 32 hex characters, and Remove throws if r is shorter. Each Insert
            ' shifts the text after it, so the groups come out 4-3-3-3-3-4-12, 38 characters in
            ' all.
            r = r.Remove(32, r.Length - 32)
            r = r.Insert(4, "-")
            r = r.Insert(8, "-")
            r = r.Insert(12, "-")
            r = r.Insert(16, "-")
            r = r.Insert(20, "-")
            ' DefaultPageSize is 25, so the last dash lands at index 25. Changing that constant
            ' moves this dash.
            r = r.Insert(DefaultPageSize, "-")
        End If

        Return r
    End Function

    Private Function DecryptHex(ByVal hex As String) As String
        Try
            Dim crypto As Symmetric
            Dim d As Data
            Dim decrypted As Data

            'Create Symmetric class with Rijndael algorithm
            crypto = New Symmetric(Symmetric.Provider.Rijndael, True)

            'Set Hex value to text to decrypt
            d = New Data
            d.Hex = hex

            'Decrypt text
            decrypted = crypto.Decrypt(d, New Data(EncryptionKey))

            Return decrypted.Text

        Catch
            ' Any exception returns Nothing, so callers must handle Nothing.
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' 1. Convert the passphrase into a Key class.
    ''' 2. Create Symetric class with Rijndael algorithm
    ''' 3. Encrypt the string
    ''' </summary>
    Private Function EncryptToHex(ByVal sIn As String) As String
        Dim k As Data
        Dim pw As String
        Dim c As Symmetric
        Dim encrypted As Data

        ' Blank input returns String.Empty without encrypting.
        If String.IsNullOrWhiteSpace(sIn) Then Return String.Empty
        pw = EncryptionKey

        ' The key is cut to 16 characters here, but DecryptHex passes EncryptionKey whole. The two
        ' agree only while the key is at most 16 characters.
        If pw.Length > 16 Then pw = pw.Substring(0, 16)

        k = New Data(pw)
        c = New Symmetric(Symmetric.Provider.Rijndael, True)

        encrypted = c.Encrypt(New Data(sIn), k)

        Return encrypted.ToHex
    End Function

    ''' <summary>
    ''' aVal is the day, bVal the month and cVal the year. Any parse or range failure returns 0, so
    ''' a missing stored date counts as no days used. A date ten days before dateNow returns 10.
    ''' </summary>
    Private Function CalculateDaysSince(ByVal aVal As String, ByVal bVal As String, ByVal cVal As String, ByVal dateNow As System.DateTime) As Int32
        Dim dtAct As DateTime
        Try
            dtAct = New DateTime(Convert.ToInt32(cVal), Convert.ToInt32(bVal), Convert.ToInt32(aVal))
            'Create act date class from inputs 
            Return Convert.ToInt32(DateDiff(DateInterval.Day, dtAct, dateNow))
        Catch
            Return 0
        End Try
    End Function

    Private Sub SaveTrialRegistry()
        Dim myKey As RegistryKey
        Dim userBio As TrialDate

        Try
            userBio.Day = System.DateTime.Now.Day.ToString()
            userBio.Month = System.DateTime.Now.Month.ToString()
            userBio.Year = System.DateTime.Now.Year.ToString()

            userBio.Day = EncryptToHex(userBio.Day)
            userBio.Month = EncryptToHex(userBio.Month)
            userBio.Year = EncryptToHex(userBio.Year)

            ' Any error leaves the trial date unset, without notice to the caller.
            myKey = Registry.CurrentUser.OpenSubKey("Software", True)
            myKey = myKey.CreateSubKey(RegistryKeyPath)

            ' These names must match the reads in CheckLicense, which expect the day, month and
            ' year in this order.
            myKey.SetValue("UserSettings", userBio.Day)
            myKey.SetValue("operatingsystem", userBio.Month)
            myKey.SetValue("GUID", userBio.Year)

            myKey.Close()
        Catch
            'Ignore errors, perhaps access denied!
        End Try
    End Sub

    Private Function SaveLicenseRegistry(ByVal userId As String, ByVal localPath As String) As Boolean
        Try
            Dim compId As String = EncryptToHex(ReadBaseBoardSerial().Trim())
            Dim myKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
            myKey = myKey.CreateSubKey(RegistryKeyPath)
            myKey.SetValue("USERID", EncryptToHex(userId))
            myKey.SetValue("LOCALPATH", EncryptToHex(localPath))
            myKey.SetValue("Enabled", "")
            ' CompID ties the licence to this motherboard. Values written before an exception stay
            ' in the registry, and the method returns False.
            myKey.SetValue("CompID", compId)
            myKey.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function ReadBaseBoardSerial() As String
        Dim serial As String = String.Empty
        Dim query As New SelectQuery("Win32_BaseBoard")
        Dim searcher As New ManagementObjectSearcher(query)

        ' With several boards the last serial wins. With none the result is empty.
        For Each info As ManagementObject In searcher.Get()
            serial = info("SerialNumber").ToString()
        Next

        Return serial
    End Function

    Private Function BuildComputerId() As String
        Dim computer As String = "."
        Dim wmi As Object = GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & computer & "\root\cimv2")
        Dim processors As Object = wmi.ExecQuery("Select ProcessorId from Win32_Processor")
        Dim computerId As String = ""
        Dim serial As String = String.Empty
        Dim query As New SelectQuery("Win32_BaseBoard")
        Dim searcher As New ManagementObjectSearcher(query)

        For Each info As ManagementObject In searcher.Get()
            If IsNothing(info("Version")) Then
                computerId = info("SerialNumber").ToString() & "X312"
            ElseIf Len(info("Version")) > 5 Then
                ' Appends five characters of Version, starting at its second character.
                computerId = info("SerialNumber").ToString() & info("Version").ToString().Substring(1, 5)
            ElseIf Len(info("Version")) <= 5 Then
                computerId = info("SerialNumber").ToString() & "X312"
            End If
        Next

        If Len(computerId) < 7 Then
            ' Runs only when the id is shorter than 7 characters. The user name must then be at
            ' least 9 characters long, or Substring throws.
            computerId = computerId & My.User.Name.Substring(1, 1) & My.User.Name.Substring(4, 1) & My.User.Name.Substring(6, 1) & My.User.Name.Substring(8, 1)
        End If

        Return computerId
    End Function


    ''' <summary>
    ''' Runs on form load 
    ''' </summary>
    Private Sub CheckLicense()
        'Establishing registary values for license 
        Dim dLastSettings As Short = 0 'Flag whether to set last settings 
        Dim lastRun As String 'Last run 

        Try
            ' envRepoID holds the encrypted first-run date as yyyyMMdd. It is rewritten with today
            ' when shorter than 5 characters or when reading it throws.
            If SettingsAccess.Settings.envRepoID.Length < 5 Then
                'Add todays date if does not exist 
                SettingsAccess.Settings.envRepoID = _encryptor.encrypt(System.DateTime.Now.ToString("yyyyMMdd"))
                SettingsAccess.Settings.Save()
                dLastSettings = 1
            End If
        Catch ex As Exception
            SettingsAccess.Settings.envRepoID = _encryptor.encrypt(System.DateTime.Now.ToString("yyyyMMdd"))
            SettingsAccess.Settings.Save()
            dLastSettings = 1

        End Try

        lastRun = _encryptor.decrypt(SettingsAccess.Settings.envRepoID) 'Load and decrypt last runday saved in settings 

        Dim lastRunDate As DateTime
        Try
            lastRunDate = New DateTime(Convert.ToInt32(lastRun.Substring(0, 4)), Convert.ToInt32(lastRun.Substring(4, 2)), Convert.ToInt32(lastRun.Substring(6, 2)))
        Catch
            'Invalid date stored in last run day 
        End Try

        Dim activationDay As DateTime
        Try
            activationDay = New DateTime(Convert.ToInt32(_licenseData(1).Substring(0, 4)), Convert.ToInt32(_licenseData(1).Substring(4, 2)), Convert.ToInt32(_licenseData(1).Substring(6, 2)))
        Catch
            'Invalid date stored in activation day
        End Try


        'Compare last run date and activation date 
        If activationDay < lastRunDate Then
            ' The earlier date becomes the trial start. An unparsed date stays DateTime.MinValue,
            ' which is earlier than any parsed date, so it always wins here.
            lastRunDate = activationDay
        End If


        Dim myKey As RegistryKey

        myKey = Registry.CurrentUser.OpenSubKey("Software", True)
        myKey = myKey.CreateSubKey(RegistryKeyPath)

        ' The value names do not match their contents. UserSettings holds the day, operatingsystem
        ' the month and GUID the year, each encrypted separately.
        Dim storedIdUserSettings As String = myKey.GetValue("UserSettings", "").ToString()
        Dim storedIdRunLevel As String = myKey.GetValue("operatingsystem", "").ToString()
        Dim storedIdLiveUntil As String = myKey.GetValue("GUID", "").ToString()
        Dim storedIdUserID As String = myKey.GetValue("USERID", "").ToString()
        Dim storedIdLocalPath As String = myKey.GetValue("LOCALPATH", "").ToString()
        Dim storeIdCompID As String = myKey.GetValue("CompID", "").ToString()
        Dim storeIdEnable As String = myKey.GetValue("Enable", "").ToString()

        If String.IsNullOrWhiteSpace(storedIdUserSettings) Then
            'Create the 'UserSettings' registry key if it was removed or damaged
            SaveTrialRegistry()
            SettingsAccess.Settings.envRepoConnString = "-"
            SettingsAccess.Settings.Save()
            'Set to a default value so that name etc works 
        End If

        storedIdUserSettings = DecryptHex(storedIdUserSettings)
        storedIdRunLevel = DecryptHex(storedIdRunLevel)
        storedIdLiveUntil = DecryptHex(storedIdLiveUntil)

        ' The parts are not zero-padded, so the length of this value varies.
        _contactReference = storedIdLiveUntil & storedIdRunLevel & storedIdUserSettings

        Dim dtLastRunDay As DateTime
        If String.IsNullOrWhiteSpace(storedIdRunLevel) Then
        Else
            ' Built only when the month decrypted. Otherwise it stays DateTime.MinValue and the
            ' clock check against it never fires.
            dtLastRunDay = New DateTime(Convert.ToInt32(storedIdLiveUntil), Convert.ToInt32(storedIdRunLevel), Convert.ToInt32(storedIdUserSettings))
        End If

        ' Arguments go in the order day, month, year.
        _testPassed = CalculateDaysSince(storedIdUserSettings, storedIdRunLevel, storedIdLiveUntil, System.DateTime.Today)

        ' The larger of the two day counts is kept, so resetting only the registry date or only
        ' the settings date does not shorten the trial. A negative count, or a clock earlier than
        ' the registry date, sets -1, which ApplyLicenseState treats as a changed registry.
        If DateDiff(DateInterval.Day, lastRunDate, System.DateTime.Now) > _testPassed Then
            _testPassed = CInt(DateDiff(DateInterval.Day, lastRunDate, System.DateTime.Now))
        Else
            'Detect whether user is trying to access a previous backup
            'by changing their system clock.
            If DateDiff(DateInterval.Day, lastRunDate, System.DateTime.Now) < 0 Or System.DateTime.Now < dtLastRunDay Then
                'If you remove the registry keys and change your PC date, then
                'it shows that you have exceeded your trial period.
                _testPassed = -1
            End If
        End If
        ' DefaultPageSize is passed as the trial length, so the page size and the trial days are
        ' the same 25.
        TextBlockStatus.Text = ApplyLicenseState(_testPassed, DefaultPageSize, myKey, storedIdUserID, storedIdLocalPath, storeIdCompID)

        myKey.Close()
    End Sub

    Private Function ApplyLicenseState(ByVal Remainingdays As Integer, ByVal allowedEvaluationDays As Integer, ByVal registeryKey As RegistryKey, ByVal storedIdUserID As String,
                                      ByVal storedIdLocalProjectPath As String, ByVal storeIdCompID As String) As String

        'Check whether they have exceeded the alloted days for evaluation
        If (allowedEvaluationDays < 0) Then
            ApplyLicenseState = "An error has occurred! The author has allocated you a trial period less than zero days, which is impossible. Please contact the author about this error."
        End If

        If Not IsNothing(_licenseData) Then
            ' _licenseData(0) must equal the current user name. On a mismatch the function exits
            ' before setting a return value, so the status label is left empty.
            If _licenseData(0).ToString() <> My.User.Name Then
                MsgBox("User information mismatch!", MsgBoxStyle.Information)
                TabDeploy.Enabled = False
                TabAppUsers.Enabled = False ' should not be enabled if neither user 
                TabEnvironments.Enabled = False
                TabControl1.SelectTab(3)
                panelLicense.Visible = True
                panelLicense.Enabled = True
                Panel1.Enabled = True
                Exit Function
            End If
        End If


        'Check if user info is present or a trial validation then 

        If String.IsNullOrWhiteSpace(storedIdUserID) Then
            'no user information provided use trial licence instead 
            If Remainingdays >= allowedEvaluationDays Then
                DeployManagerService.Log("-err " & Remainingdays & "99" & allowedEvaluationDays & "87", _logWriter)

                ' "1" records the locked state. The licensed branch clears it to an empty string.
                registeryKey.SetValue("Enable", "1")

                ApplyLicenseState = "Your trial has expired."

                'Deactivation of program steps from here when false 
                TabDeploy.Enabled = False
                TabAppUsers.Enabled = False ' should not be enabled if neither user 
                TabEnvironments.Enabled = False

                TabControl1.SelectTab(3)
                panelLicense.Visible = True
                panelLicense.Enabled = True
                Panel1.Enabled = True
                ButtonValidate.Enabled = True

                MsgBox("Your trial has expired", MsgBoxStyle.Information)
            ElseIf Remainingdays < 0 Then
                ' This option is not available to the user and shows that registery has been changed
                registeryKey.SetValue("Enable", "1")

                'Deactivation of program steps from here when false 
                TabDeploy.Enabled = False
                TabAppUsers.Enabled = False ' should not be enabled if neither user 
                TabEnvironments.Enabled = False

                TabControl1.SelectTab(3)
                panelLicense.Visible = True
                panelLicense.Enabled = True

                ApplyLicenseState = ""

                TextBlockStatus.Text = ""

                MsgBox("General application error", MsgBoxStyle.Critical)
            ElseIf Remainingdays < allowedEvaluationDays Then
                ' Example: 10 days used out of 25 shows 15 remaining. A count equal to
                ' allowedEvaluationDays leaves no day and is expired above.
                ApplyLicenseState = "You have " & (allowedEvaluationDays - Remainingdays).ToString() & " days remaining in your free trial period."

                txTrialWarningSourceObj.Text = "Limited to 30 objects in trial mode"
                txTrialWarningSourceObj.Invalidate()

                txTrialWarningEnvironComparison.Text = "Limited to 30 objects in trial mode"
                txTrialWarningSourceObj.Invalidate()
            End If
        Else
            ' The user has keys use this option
            Dim IdUserSettings As String = DecryptHex(storedIdUserID)
            Dim encryptedKey As String = DecryptHex(storedIdLocalProjectPath)
            Dim strSerialNumber As String

            strSerialNumber = storedIdUserID

            ' storedIdUserID is still the encrypted hex here, cut to its first 32 characters, and
            ' Remove throws if it is shorter. LOCALPATH must decrypt to exactly these 32
            ' characters.
            strSerialNumber = strSerialNumber.Remove(32, strSerialNumber.Length - 32)

            ' Both checks must pass. The motherboard id is encrypted again now and compared as hex
            ' with the CompID that SaveLicenseRegistry stored, so this relies on EncryptToHex
            ' giving the same hex for the same input.
            If strSerialNumber = DecryptHex(storedIdLocalProjectPath) AndAlso EncryptToHex(ReadBaseBoardSerial().Trim().ToString()) = storeIdCompID Then
                ' Insert dash into the serial 
                encryptedKey = encryptedKey.Insert(4, "-")
                encryptedKey = encryptedKey.Insert(8, "-")
                encryptedKey = encryptedKey.Insert(12, "-")
                encryptedKey = encryptedKey.Insert(16, "-")
                encryptedKey = encryptedKey.Insert(20, "-")
                encryptedKey = encryptedKey.Insert(DefaultPageSize, "-")

                txLicenceInfo.Text = "This application is licensed. Thank you!"
                TextBlockStatus.Text = ""

                txTrialWarningSourceObj.Text = ""
                txTrialWarningSourceObj.Invalidate()

                txTrialWarningEnvironComparison.Text = ""
                txTrialWarningSourceObj.Invalidate()

                ' This opens a new handle. The key passed in stays open and is closed by
                ' CheckLicense.
                registeryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                registeryKey = registeryKey.CreateSubKey(RegistryKeyPath)
                registeryKey.SetValue("Enable", "")
                registeryKey.Close()
                panelLicense.Visible = False
            Else
                'This option is not available to the user and shows that registery has been changed
                registeryKey.SetValue("Enable", "1")

                ApplyLicenseState = ""
                'Deactivation of program steps from here when false 
                TabDeploy.Enabled = False
                TabAppUsers.Enabled = False ' should not be enabled if neither user 
                TabEnvironments.Enabled = False

                TabControl1.SelectTab(3)
                panelLicense.Visible = True
                panelLicense.Enabled = True
                Panel1.Enabled = True

                MsgBox("General mismatch error", MsgBoxStyle.Critical)
            End If

        End If
    End Function

    Public Function FadeInImage(ByVal bmp As Bitmap, ByVal opacity As Single) As Bitmap
        Dim result As New Bitmap(bmp.Width, bmp.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        'this opacity value should be between 0 and 1, inclusive
        opacity = Math.Max(0, Math.Min(opacity, 1))
        Using imgAttribute As New System.Drawing.Imaging.ImageAttributes()
            Dim matrix As New System.Drawing.Imaging.ColorMatrix()
            matrix.Matrix33 = opacity
            imgAttribute.SetColorMatrix(matrix)
            'define the destination points
            Dim destPts As PointF() = {New Point(0, 0), New Point(bmp.Width, 0), New Point(0, bmp.Height)}
            Using gph As Graphics = Graphics.FromImage(result)
                gph.DrawImage(bmp, destPts, New RectangleF(Point.Empty, bmp.Size), GraphicsUnit.Pixel, imgAttribute)
            End Using
        End Using
        ' A new bitmap. bmp is not changed, and the caller disposes the result.
        Return result
    End Function

    Private Sub RepaintOnTabChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Repaints the form whenever the selected tab changes.
        Me.Invalidate()
    End Sub

End Class
