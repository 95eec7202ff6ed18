' Keeps a trial-period licence in the registry and checks for signs that the system clock was
' moved backwards. Simple3Des derives a TripleDES key and IV from SHA-1 hashes and turns strings
' into Base64 ciphertext and back. TrailRegister uses it to store an encrypted start date, expiry
' date and last-use stamp under a subkey of HKEY_LOCAL_MACHINE. TrialPeriod is its entry point: on
' the first run it writes these values, and on later runs it reads them back and returns a status
' message. TimeChange works separately, reporting files or System event log entries dated after
' today.
Imports PrivaFen.MainLibalary
Imports System.Transactions
Imports System.Data.OleDb
Imports System.Resources
Imports System.Text
Imports System.Management
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.IO
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

Namespace Global.PrivaFen.TrailLibalary
''' <summary>
''' class to encrypt and decrypt text with TripleDES
''' </summary>
''' <remarks></remarks>
Public Class Simple3Des
    ''' <summary>
    ''' Configured once in the constructor; each EncryptData or DecryptData call creates a fresh
    ''' transform from it, so one instance can handle many strings.
    ''' </summary>
    Private TripleDes As TripleDESCryptoServiceProvider

    ''' <summary>
    ''' Hashes the UTF-16 bytes of the key with SHA-1, which gives 20 bytes, then resizes to length.
    ''' ReDim Preserve keeps the leading bytes and fills any extra ones with zero, so a request for
    ''' 24 bytes gets the 20 hash bytes plus four zeros.
    ''' </summary>
    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
        Dim sha1 As New SHA1CryptoServiceProvider()
        Dim keyBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)
        ReDim Preserve hash(length - 1)
        Return hash
    End Function

    Sub New(ByVal key As String)
        TripleDes = New TripleDESCryptoServiceProvider()
        ' KeySize is in bits, so dividing by 8 gives the byte count; the provider's default
        ' 192-bit size asks TruncateHash for 24 bytes.
        TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
        ' The IV is hashed from the same input on every call, so it does not depend on the key;
        ' BlockSize 64 gives 8 bytes, and equal plaintexts under one key give equal ciphertexts.
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
    End Sub

    ''' <summary>
    ''' Encodes the text as UTF-16, matching the decoding in DecryptData, and returns Base64 so the
    ''' result can be stored as a registry string. FlushFinalBlock writes the padded last block;
    ''' without it the stream would lack the final block.
    ''' </summary>
    Public Function EncryptData(ByVal plaintext As String) As String
        Dim plainBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(plaintext)
        Dim ms As New MemoryStream()
        Dim encStream As New CryptoStream(ms, TripleDes.CreateEncryptor(), CryptoStreamMode.Write)
        encStream.Write(plainBytes, 0, plainBytes.Length)
        encStream.FlushFinalBlock()
        Return Convert.ToBase64String(ms.ToArray())
    End Function

    ''' <summary>
    ''' Reverses EncryptData. Text that is not Base64 throws in FromBase64String, and ciphertext
    ''' made with another key usually fails the padding check in FlushFinalBlock; both exceptions go
    ''' to the caller.
    ''' </summary>
    Public Function DecryptData(ByVal encryptedtext As String) As String
        Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedtext)
        Dim ms As New MemoryStream()
        Dim decStream As New CryptoStream(ms, TripleDes.CreateDecryptor(), CryptoStreamMode.Write)
        decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
        decStream.FlushFinalBlock()
        Return System.Text.Encoding.Unicode.GetString(ms.ToArray())
    End Function
End Class

''' <summary>
''' this class is for tome change operations like 
''' detecting if the time in computer was changed 
''' then disable the software usage 
''' </summary>
''' <remarks></remarks>
Public Class TimeChange
#Region "Time Change"

    ''' <summary>
    ''' Returns True at the first file whose last access or creation date, or last write date, is
    ''' later than today. Only date parts are compared, so a later time on the same day does not
    ''' count; for example, a file written two days ahead of today gives Compare &lt; 0. A missing
    ''' directory gives False, and files whose times cannot be read are skipped by the empty Catch.
    ''' </summary>
    Private Function DetectFileTimeChanged(ByVal DirPath As String, Optional ByVal TopDirOnly As Boolean = True) As Boolean
        If Not Directory.Exists(DirPath) Then
            Return False
        End If
        Dim todate As Date = Date.Now.Date
        Dim info As DirectoryInfo = New DirectoryInfo(DirPath)
        Dim searchoptions As SearchOption
        If TopDirOnly Then
            searchoptions = SearchOption.TopDirectoryOnly
        Else
            searchoptions = SearchOption.AllDirectories
        End If
        ' GetFiles runs outside the Try, so an error listing the folder, such as denied access to
        ' a subfolder under AllDirectories, reaches the caller.
        For Each f As FileInfo In info.GetFiles("*", searchoptions)
            Try
                Dim laccess As Date = f.LastAccessTime.Date
                Dim lcreation As Date = f.CreationTime.Date
                Dim lwrite As Date = f.LastWriteTime.Date
                If Not (Date.Compare(todate, laccess) >= 0 AndAlso Date.Compare(todate, lcreation) >= 0) OrElse Date.Compare(todate, lwrite) < 0 Then
                    Return True
                End If
            Catch ex As Exception
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' Walks every entry of the local System log and returns True at the first one written on a
    ''' date after today. When nothing is found, the whole log is read.
    ''' </summary>
    Private Function DetectLogTimeChange() As Boolean
        Dim Log As EventLog = New EventLog("System", ".", "EventLog")
        Dim todate As Date = Date.Now.Date
        For Each entry As EventLogEntry In Log.Entries
            Dim DT As Date = entry.TimeWritten.Date
            If Date.Compare(todate, DT) < 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks four user folders, stopping at the first that reports a change. Only the Start-menu
    ''' Programs folder is searched recursively; the others are checked at top level.
    ''' </summary>
    Public Function FileSytemMethod() As Boolean
        Dim temp As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Temp"
        Dim recent As String = Environment.GetFolderPath(Environment.SpecialFolder.Recent)
        Dim desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        Dim programs As String = Environment.GetFolderPath(Environment.SpecialFolder.Programs)
        If DetectFileTimeChanged(temp) OrElse DetectFileTimeChanged(recent) OrElse DetectFileTimeChanged(desktop) OrElse DetectFileTimeChanged(programs, False) Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function EventLogMethod() As Boolean
        If DetectLogTimeChange() Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region
End Class


''' <summary>
''' class to make the program in trial mode for a specific number of days 
''' </summary>
''' <remarks></remarks>
Public Class TrailRegister
#Region "Trial Period Programming"
    ''' <summary>
    ''' Set by GetValueFromReg: First holds the decrypted start date and Last the decrypted expiry
    ''' date, both as dd/MM/yyyy text.
    ''' </summary>
    Private Last As String
    Private First As String
    Private RemainsDays As String
    ''' <summary>
    ''' Set only by DisplayApplicationStatus, and only when days remain. Otherwise it keeps its
    ''' earlier value, which is Nothing on a new instance, and GetValueFromReg tests it after that
    ''' call.
    ''' </summary>
    Private RemainsDays1 As String
    Private strOldDay As String
    Private strOldMonth As String
    Private strOldYear As String
    ''' <summary>
    ''' Days elapsed since the stored start date, as computed by DiffDate.
    ''' </summary>
    Private mintSystem_UsedTrialDays As Integer

    ''' <summary>
    ''' If the subkey keyName\StringValue is absent, it is created and WriteValue records today and
    ''' today plus TrailDays. On that first run the result is an empty string when writing succeeds,
    ''' or "setting fail." when it does not. If the subkey exists, the message from GetValueFromReg
    ''' is returned. Any exception, such as keyName not existing or no write access to
    ''' HKEY_LOCAL_MACHINE, also yields an empty string.
    ''' </summary>
    Public Function TrialPeriod(ByVal TrailDays As Integer, ByVal keyName As String, ByVal StringValue As String) As String
        Dim strMsg As String = ""
        Dim strValue As String = ""
        Try
            Dim RegKey As RegistryKey

            strValue = ""

            RegKey = Registry.LocalMachine.OpenSubKey(keyName, True)

            ' OpenSubKey returns Nothing when the subkey is missing, and that selects the
            ' first-run branch below.
            RegKey = Registry.LocalMachine.OpenSubKey(keyName & "\" & StringValue, True)

            If (RegKey Is Nothing) Then

                RegKey = Registry.LocalMachine.OpenSubKey(keyName, True)
                ' The child is created through the parent key, then WriteValue reopens it by its
                ' full path.
                RegKey.CreateSubKey(StringValue)
                RegKey.Close()
                If (WriteValue(TrailDays, keyName, StringValue) = False) Then
                    strMsg = "setting fail."
                    Exit Try
                End If
            Else
                strValue = GetValueFromReg(TrailDays, keyName, StringValue)
                strMsg = strValue
                Exit Try
            End If
        Catch ex As Exception
            strMsg = ""
        End Try
        Return strMsg
    End Function

    ''' <summary>
    ''' Reads System_In, decrypts the start and expiry dates, and counts the days used. It returns
    ''' the first message when the value is missing or the start date is not ten characters long.
    ''' Otherwise it checks the dates, then asks GetLastAccessDateTime for the last-use check. A
    ''' "LogIn" answer from that call leads to the remaining-days text.
    ''' </summary>
    Private Function GetValueFromReg(ByVal mintTrialPeriod As Integer, ByVal keyname As String, ByVal stringvalue As String) As String
        Dim strMsg As String = ""
        Dim RegKey As RegistryKey

        ' open key in RegistryKey 

        RegKey = Registry.LocalMachine.OpenSubKey(keyname & "\" & stringvalue, True)
        Dim StrValueSystemDate As String = RegKey.GetValue("System_In")

        If StrValueSystemDate = "" Then
            Return "لقت قمت بتغير احدى اعدادات تشغيل البرنامج لذا لست مخول باستخدام البرنامج."
        End If

        ' Expects the two parts written by WriteValue. A value without ";" makes SplitString(1)
        ' throw, and TrialPeriod then returns an empty string.
        Dim SplitString() As String = Split(StrValueSystemDate, ";")

        Dim StrDateToDes = funcDecrpt_Date(SplitString(0))

        If StrDateToDes.Length <> "10" Then
            Return "لقت قمت بتغير احدى اعدادات تشغيل البرنامج لذا لست مخول باستخدام البرنامج."
        End If

        Dim strLast_Access_DateTime As String

        Last = funcDecrpt_Date(SplitString(1))
        ' The offsets follow dd/MM/yyyy: the day is at 0, the month at 3 and the year at 6.
        strOldDay = StrDateToDes.ToString.Substring(0, 2)
        strOldMonth = StrDateToDes.ToString.Substring(3, 2)
        strOldYear = StrDateToDes.ToString.Substring(6, 4)
        First = StrDateToDes.ToString.Substring(0, 10)

        ' Called before the RemainsDays1 check because it is what assigns RemainsDays1.
        RemainsDays = DisplayApplicationStatus(DiffDate(strOldDay, strOldMonth, strOldYear), mintTrialPeriod)
        mintSystem_UsedTrialDays = DiffDate(strOldDay, strOldMonth, strOldYear)
        ' Uses the same format as the stored dates, so Substring(3, 2) picks the month from both.
        Dim currentDate As String = Format(Today(), "dd/MM/yyyy")
        If RemainsDays1 = 0 Then
            Return "عفواً . لقد انتهت مدة النسخة المجانية ، يمكنك مراستنا لشراء النسخة الكاملة."
        End If


        Dim OldMonth As String
        OldMonth = Last.Substring(3, 2)

        Dim CurrentMonth As String
        CurrentMonth = currentDate.Substring(3, 2)

        ' Branches on the expiry month against the current month, both as two-digit text. Both
        ' branches end the trial when today equals the expiry date or the start date is after
        ' today. The second branch also ends it when the expiry text sorts before today's.
        If OldMonth > CurrentMonth Then
            If Last = currentDate Or First > currentDate Then
                Return "عفواً . لقد انتهت مدة النسخة المجانية ، يمكنك مراستنا لشراء النسخة الكاملة."
            Else
                strLast_Access_DateTime = GetLastAccessDateTime(keyname, stringvalue)
                If strLast_Access_DateTime <> "LogIn" Then
                    Return strLast_Access_DateTime
                Else
                    If RemainsDays1 = Nothing Then
                        Return "XXXاليوم هو الاخير من مدة فترة النسخة التجريبة."
                    Else
                        Return "XXXلديك " & RemainsDays1 & " يوم متبقي من فترة النسخة المجانية."
                    End If
                End If
            End If
        Else

            If Last = currentDate Or Last < currentDate Or First > currentDate Then
                Return "عفواً . لقد انتهت مدة النسخة المجانية ، يمكنك مراستنا لشراء النسخة الكاملة."

            Else
                strLast_Access_DateTime = GetLastAccessDateTime(keyname, stringvalue)
                If strLast_Access_DateTime <> "LogIn" Then
                    Return strLast_Access_DateTime
                Else
                    If RemainsDays1 = Nothing Then
                        Return "XXXاليوم هو الاخير من مدة فترة النسخة التجريبة."
                    Else
                        Return "XXXلديك " & RemainsDays1 & " يوم متبقي من فترة النسخة المجانية."
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Each call builds a Simple3Des with the same key, so anything encrypted here decrypts with
    ''' funcDecrpt_Date.
    ''' </summary>
    Private Function funcEncrpt_Date(ByVal mDate As String) As String
        Dim myDES As New Simple3Des("XXX")
        Dim strEncrypt As String

        strEncrypt = myDES.EncryptData(mDate)
        Return strEncrypt
    End Function

    ''' <summary>
    ''' Decrypts the Base64 text with the shared key; invalid input throws to the caller.
    ''' </summary>
    Private Function funcDecrpt_Date(ByVal mDate As String) As String
        Dim myDES As New Simple3Des("XXX")
        Dim strDecrpt As String
        Dim Bytes() As Byte = System.Text.Encoding.Default.GetBytes(mDate)
        Dim sBase64 As String = System.Convert.ToBase64String(Bytes)
        strDecrpt = myDES.DecryptData(mDate)
        Return strDecrpt
    End Function

    Private StartDate As String
    Private LastDate As String
    Private FinalDate As String ' To Save new Days and Date Renews
    Private FinalDateTime As String
    ''' <summary>
    ''' Encrypts each half of System_In separately and joins them with ";", so the separator stays
    ''' readable for Split. For a TrialPeriod of 30, LastDate is today plus 30 days. System_Used
    ''' gets the encrypted "dd/MM/yyyy;hh:mm:ss tt" stamp. Any failure, including a missing subkey,
    ''' returns False.
    ''' </summary>
    Private Function WriteValue(ByVal TrialPeriod As Integer, ByVal keyName As String, ByVal stringvalue As String) As Boolean
        Dim RegKey As RegistryKey, strValue As String
        Dim blnReturn As Boolean
        Dim strSystem_In As String, strSystem_Used As String, strDateTimeValue As String

        Try
            RegKey = Registry.LocalMachine.OpenSubKey(keyName & "\" & stringvalue, True)
            'System_In
            'Converts DateTime.Now to a string for TRY Naming REGISTRY KEY (LAUNCH DATE)
            StartDate = Format(Today(), "dd/MM/yyyy")
            'Add date to DateTime.Now (TRIAL LENGTH) 'To Know and If its Expire or Not
            LastDate = Format(Today().AddDays(TrialPeriod), "dd/MM/yyyy")

            FinalDate = funcEncrpt_Date(StartDate) & ";" & funcEncrpt_Date(LastDate)

            RegKey.SetValue("System_In", FinalDate)

            'System_Used
            strDateTimeValue = Format(Today(), "dd/MM/yyyy") & ";" & Format(TimeOfDay, "hh:mm:ss tt")
            RegKey.SetValue("System_Used", funcEncrpt_Date(strDateTimeValue))


            RegKey.Close()


            blnReturn = True
        Catch
            blnReturn = False
        End Try
        Return blnReturn
    End Function

    ''' <summary>
    ''' Decrypts System_Used and compares it with the current stamp, built in the same layout. It
    ''' returns "LogIn" when no earlier time is detected, a separate message when now sorts before
    ''' the stored stamp, the missing-value message when the value is empty, and an empty string on
    ''' any exception.
    ''' </summary>
    Public Function GetLastAccessDateTime(ByVal keyName As Object, ByVal stringvalue As Object) As String
        Dim RegKey As RegistryKey, strValue As String, strReturn As String, strDateTimeValue As String
        Dim strNow As String

        Try
            RegKey = Registry.LocalMachine.OpenSubKey(keyName, True)
            RegKey = Registry.LocalMachine.OpenSubKey(keyName & "\" & stringvalue, True)

            strValue = RegKey.GetValue("System_Used")


            If strValue = "" Then
                Return "لقت قمت بتغير احدى اعدادات تشغيل البرنامج لذا لست مخول باستخدام البرنامج."
            End If

            strNow = Format(Today(), "dd/MM/yyyy") & ";" & Format(TimeOfDay, "hh:mm:ss tt")

            If strNow < funcDecrpt_Date(strValue) Then
                Return "لفد فمت بتغير تاريخ الجهاز لديك لذا لست مخول بأستخدام البرنامج."
            End If

            Return "LogIn"
        Catch
            Return ""
        End Try
    End Function

    '//// Saves Last Acess To the Program After Logging
    Private Sub SaveLastAceessDateTime(ByVal keyName As Object, ByVal stringvalue As Object)
        Dim RegKey As RegistryKey
        Dim strSystem_In As String, strSystem_Used As String, strDateTimeValue As String
        Try
            RegKey = Registry.LocalMachine.OpenSubKey(keyName, True)
            ' The first OpenSubKey result is overwritten here; only the child key is used.
            RegKey = Registry.LocalMachine.OpenSubKey(keyName & "\" & stringvalue, True)
            '//// System_Used Date part
            strDateTimeValue = Format(Today(), "dd/MM/yyyy") & ";" & Format(TimeOfDay, "hh:mm:ss tt")
            ' Overwrites System_Used in the format WriteValue uses, so later checks in
            ' GetLastAccessDateTime compare against this moment. Errors are swallowed.
            FinalDateTime = funcEncrpt_Date(strDateTimeValue)
            RegKey.SetValue("System_Used", FinalDateTime)

            RegKey.Close()

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A negative total returns an error text. If used days reach the total, it returns the expiry
    ''' message and leaves RemainsDays1 unchanged. Otherwise it stores the remainder, for example a
    ''' total of 30 with 12 used gives 18.
    ''' </summary>
    Private Function DisplayApplicationStatus(ByVal pDaysSystem_Used As Integer, ByVal pTotalDays As Integer) As String
        If pTotalDays < 0 Then
            Return "An error has occurred! The author has alloted you a trial period less than zero days, which is impossible. Please contact the author and tell him/her of this error."
        End If

        If pDaysSystem_Used >= pTotalDays Then
            Return "لقد انتهت مدة النسخة المجانية. يمكنك الاتصال بنا للحصول على النخسة الكاملة"
        End If
        RemainsDays1 = pTotalDays - pDaysSystem_Used
        Return "لديك " & (pTotalDays - pDaysSystem_Used).ToString & " يوم متبقى من فترة النسخة المجانية."
    End Function

    'Return the difference in days between the date the application is launched for the first time
    'And the current date.
    Private Function DiffDate(ByVal OrigDay As String,
                              ByVal OrigMonth As String,
                              ByVal OrigYear As String) As Integer
        Dim OriginalDate As Date
        Try
            OriginalDate = New Date(CInt(Convert.ToInt32(OrigYear)), _
                               CInt(Convert.ToInt32(OrigMonth)), _
                               CInt(Convert.ToInt32(OrigDay)))

            ' DateDiff by Day counts calendar-day boundaries from midnight of the original date to
            ' now, so the start day gives 0. Invalid parts, such as a month of 13, are caught and
            ' also return 0.
            Return Convert.ToInt32(DateDiff(DateInterval.Day, OriginalDate, Date.Now))
        Catch

            Return 0
        End Try
    End Function

#End Region

End Class
End Namespace
