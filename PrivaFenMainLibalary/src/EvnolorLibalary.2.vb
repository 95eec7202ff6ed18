' Gathers shared helpers for WinForms screens, Arabic text and amounts, archive extraction,
' activation and SQL Server connection setup. Amounts flow from NumericStrings through ToDec,
' which supplies the fractional digits, and AmountWord, which starts a fresh cache that
' GetCachedAmountWord and AmountWordInternal share as they recurse over three-digit groups.
' ClearControls walks a control tree depth first and hands each control to ClearSingleControl.
' Both LocalConnection overloads rewrite and open the one shared SQLconn. ExtractZipFile and
' LocalConnection report failures through ReportUiFailure instead of throwing, while ExtractFiles
' lets them reach the caller.
Imports System.IO
Imports System.Net.Mail
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports System.Management
Imports System.Diagnostics.Stopwatch
Imports System.Data.Common
Imports System.Data
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Threading
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraGrid
Imports DevExpress.Utils
Imports System.ComponentModel
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraGrid.Columns
Imports System.Security.Cryptography
Imports DevExpress.Data


Partial Public Class EvnolorLibalary

    Private Function ControlTagEquals(ctr As System.Windows.Forms.Control, TagValue As Object) As Boolean

        ' The comparison is late bound, so two values that cannot be compared throw, and the Catch
        ' turns that into False. ControlTagNotEquals does the same, so both functions return False
        ' for such a pair.
        Try
            Return ctr.Tag = TagValue
        Catch ex As Exception
            Return False
        End Try

    End Function
    Private Function ControlTagNotEquals(ctr As System.Windows.Forms.Control, TagValue As Object) As Boolean

        Try
            Return ctr.Tag <> TagValue
        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Sub ClearControls(ByVal Container As System.Windows.Forms.Control, ByVal TagValue As Object)

        If Container Is Nothing Then Return
        Dim ctr As System.Windows.Forms.Control
        For Each ctr In Container.Controls

            ' Children are cleared before the control that holds them, so nested containers are
            ' handled depth first. A Nothing Container ends the walk without error.
            If ctr.HasChildren Then
                ClearControls(ctr, TagValue)
            End If
            ClearSingleControl(ctr, TagValue)
        Next

    End Sub
    Public Function LoadImage(ByVal PictureBox As PictureBox) As String

        Try
            Dim OpenFD As New OpenFileDialog
            With OpenFD
                ' FileName is reset so that a cancelled dialog leaves it empty and the picture
                ' unchanged. A cancel still returns "", and only an exception produces a non-empty
                ' message.
                .FileName = ""
                .Title = "اختيار صورة"
                .Filter = "ملفات الصور (*.jpj, *.jpeg, *.jpe, *.jfif, *.png)|*.jpj; *.jpeg; *.jpe; *.jfif; *.png; *.JPG"
                .Multiselect = False
                .ShowDialog()
                If .FileName <> "" Then PictureBox.Image = Bitmap.FromFile(OpenFD.FileName)
            End With
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function
    Public Sub AllowDicemal(ByVal Editor As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, Optional ByVal DecimalNumber As Integer = 3)

        ' Editor is late bound and must expose Text and SelectionLength. Control keys pass
        ' untouched. Any exception, such as a missing member, leaves e.Handled as it was, so the
        ' key goes through.
        Try

            If Char.IsControl(e.KeyChar) = False Then
                ' And binds tighter than Or, so the key goes on if it is a digit, or a period when
                ' DecimalNumber isn't 0. Anything else is blocked at the Else below.
                If Char.IsDigit(e.KeyChar) = True Or e.KeyChar = "." And DecimalNumber <> 0 Then
                    If Editor.Text.Contains(".") Then
                        ' With a period already present, a fraction shorter than DecimalNumber
                        ' accepts only digits, which blocks a second period. Example with
                        ' DecimalNumber 2: "12.3" accepts "4", but "12.34" then rejects "5" unless
                        ' the whole text is selected, since the caret position is not checked.
                        If Editor.Text.Split(".")(1).Length < DecimalNumber Then
                            If Char.IsDigit(e.KeyChar) = False Then
                                e.Handled = True
                            End If
                        Else
                            ' A full fraction on a zero value such as "0.00" still takes digits.
                            If Microsoft.VisualBasic.Val(Editor.Text) = 0 Then
                                If Char.IsDigit(e.KeyChar) = False Then e.Handled = True
                            Else
                                If (Editor.SelectionLength = Editor.Text.Length) Then
                                    e.Handled = False
                                Else
                                    e.Handled = True
                                End If
                            End If
                        End If
                    End If
                Else
                    e.Handled = True
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub
    Public Sub ChangeLanguage(ByVal SelectedLanguage As String)

        For Each Lan As InputLanguage In InputLanguage.InstalledInputLanguages
            ' The language is picked by Contains, not equality, and each match overwrites the
            ' previous one, so the last matching installed language wins. An empty
            ' SelectedLanguage matches every language.
            If Lan.Culture.TwoLetterISOLanguageName.Contains(SelectedLanguage) Then InputLanguage.CurrentInputLanguage = Lan
        Next

    End Sub

    ''' <summary>
    ''' Rewrites an Arabic name to one spelling. A ya or ta marbuta at a word end becomes alef
    ''' maqsura or ha. Hamza forms of alef become a bare alef. The space after "عبد" or "ابو" is
    ''' dropped, and repeated spaces collapse to one. Example: "عبد الله" becomes "عبدالله".
    ''' </summary>
    Public Function Check_name(ByVal _name As String) As String
        Dim _result As String = ""
        Dim i As Integer
        Dim _long As Integer
        _name = _name.Trim()
        _long = Len(_name)
        ' Mid past the end returns "", so at i = _long the next-character test is simply false,
        ' and the end case is caught by _long = i. The prefix and double-space tests read the
        ' trimmed input, not _result, and the i guards keep Mid's start at 1 or more.
        For i = 1 To _long
            If Mid(_name, i, 1) = "ي" And Mid(_name, i + 1, 1) = " " Or
         Mid(_name, i, 1) = "ي" And _long = i Then
                _result = _result & "ى"
            ElseIf Mid(_name, i, 1) = "ة" And Mid(_name, i + 1, 1) = " " Or
            Mid(_name, i, 1) = "ة" And _long = i Then
                _result = _result & "ه"

            ElseIf Mid(_name, i, 1) = "أ" Or
                   Mid(_name, i, 1) = "إ" Or
                   Mid(_name, i, 1) = "آ" Then
                _result = _result & "ا"
            ElseIf i >= 4 AndAlso
              Mid(_name, i, 1) = " " AndAlso Mid(_name, i - 1, 1) = "د" AndAlso Mid(_name, i - 2, 1) = "ب" AndAlso Mid(_name, i - 3, 1) = "ع" Then
                _result = _result & ""
            ElseIf i >= 4 AndAlso
              Mid(_name, i, 1) = " " AndAlso Mid(_name, i - 1, 1) = "و" AndAlso Mid(_name, i - 2, 1) = "ب" AndAlso Mid(_name, i - 3, 1) = "ا" Then
                _result = _result & ""
            ElseIf i >= 3 AndAlso
              Mid(_name, i, 1) = " " AndAlso Mid(_name, i - 1, 1) = " " Then
                _result = _result & ""
            Else
                _result = _result & Mid(_name, i, 1)
            End If
        Next
        Return _result
    End Function
    Public Sub ExtractFiles(ByVal ExtractPath As String, ByVal RarFilePath As String)

        Dim RegKey As Microsoft.Win32.RegistryKey
        ' The registered open command's text, minus its first character and its last six, is taken
        ' as the WinRAR executable path. There is no Try, so if WinRAR is not registered RegKey is
        ' Nothing and the call throws to the caller.
        RegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("WinRAR\Shell\Open\Command")
        Dim objVal As Object
        objVal = RegKey.GetValue("")
        Dim str As String = objVal.ToString()
        str = str.Substring(1, str.Length - 7)
        RegKey.Close()
        Dim strParam As String = " X  " & RarFilePath & "  " & ExtractPath
        Dim startInfo As New ProcessStartInfo
        startInfo.UseShellExecute = False
        startInfo.FileName = str
        startInfo.Arguments = strParam
        startInfo.WindowStyle = ProcessWindowStyle.Hidden
        startInfo.WorkingDirectory = ExtractPath & "\"
        Dim processObj As New Process
        processObj.StartInfo = startInfo
        ' Start returns at once and the hidden process is not awaited, so extracted files may not
        ' exist yet when this method returns.
        processObj.Start()
    End Sub
    Public Sub ExtractZipFile(ByVal zipPath As String, ByVal extractPath As String)
        Try
            ' An empty extractPath means the current directory. The trailing separator makes the
            ' prefix test below match whole folder names, so a base of C:\out does not accept
            ' C:\out2\a.txt.
            Dim baseFullPath As String = Path.GetFullPath(If(String.IsNullOrEmpty(extractPath), ".", extractPath))
            If Not baseFullPath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                baseFullPath &= Path.DirectorySeparatorChar
            End If
            Using zipStream As New ICSharpCode.SharpZipLib.Zip.ZipInputStream(File.OpenRead(zipPath))
                Dim zipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
                Do
                    zipEntry = zipStream.GetNextEntry()
                    If zipEntry Is Nothing Then
                        Exit Do
                    End If
                    Dim entryPath As String = Path.GetFullPath(Path.Combine(extractPath, zipEntry.Name))
                    ' An entry whose resolved path falls outside the base, such as a name starting
                    ' with ..\, is skipped rather than extracted.
                    If Not entryPath.StartsWith(baseFullPath, StringComparison.OrdinalIgnoreCase) Then
                        Continue Do
                    End If

                    If zipEntry.IsDirectory Then
                        Directory.CreateDirectory(entryPath)
                        Continue Do
                    End If

                    Dim entryDirectory = Path.GetDirectoryName(entryPath)
                    If Not Directory.Exists(entryDirectory) Then
                        Directory.CreateDirectory(entryDirectory)
                    End If

                    ' File.Create overwrites an existing file. VB array bounds are inclusive, so
                    ' buffer holds 4097 bytes. Each entry is read until Read returns 0, which
                    ' marks the end of that entry.
                    Using fileStream As FileStream = File.Create(entryPath)
                        Dim buffer(4096) As Byte
                        Dim bytesRead As Integer
                        Do
                            bytesRead = zipStream.Read(buffer, 0, buffer.Length)
                            If bytesRead > 0 Then
                                fileStream.Write(buffer, 0, bytesRead)
                            End If
                        Loop While bytesRead > 0
                    End Using

                Loop
            End Using
        Catch ex As Exception
            ' Any failure stops the whole loop and is reported, not rethrown. Files already
            ' written are left in place.
            ReportUiFailure("تعذر فتح الملف المضغوط. تحقق من الملف ثم أعد المحاولة.", ex, "Archive.Extract", MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Returns 0 for Nothing, DBNull, NaN, infinity or anything Val reads as zero. Without a
    ''' format the result is a Decimal, or a Double if CDec fails. With a format it is the
    ''' formatted String, zero too, e.g. ToDec(1234.5, "n3") gives "1,234.500" where comma
    ''' grouping is used, and ToDec(0, "n3") gives "0.000".
    ''' </summary>
    Public Function ToDec(ByVal MyValue As Object, Optional ByVal MyFormat As String = Nothing) As Object

        ' Fix Values
        Dim myDbl As Double = 0
        If IsNothing(MyValue) = True OrElse IsDBNull(MyValue) = True Then
            ' MyFormat = "" is also True when MyFormat is Nothing, so the default counts as no
            ' format.
            If MyFormat = "" Then
                Return 0
            Else
                Return Format(0, MyFormat)
            End If
        Else
            ' Val only serves the zero test and reads just a leading number. For example, "12abc"
            ' gives 12; CDec then fails on it, so the Double 12 is returned.
            myDbl = Val(MyValue)
            If myDbl = 0 OrElse Double.IsNaN(myDbl) OrElse Double.IsInfinity(myDbl) Then
                If MyFormat = "" Then
                    Return 0
                Else
                    Return Format(0, MyFormat)
                End If
            Else
                Try
                    MyValue = CDec(MyValue)
                Catch ex As Exception
                    MyValue = myDbl
                End Try
                If MyFormat = "" Then
                    Return MyValue
                Else
                    ' CDec can throw here for a Double beyond the Decimal range, such as 1E30, and
                    ' nothing catches it.
                    Return Format(CDec(MyValue), MyFormat)
                End If
            End If
        End If
    End Function
    Public Function NumericStrings(ByVal NumberValue As Object, ByVal Currency As String, ByVal SubCurrency As String) As String
        ' Writes an amount as Arabic words between "فقط" and "لاغير": the integer part in words
        ' with Currency, and the fraction as its three digits in parentheses with SubCurrency. On
        ' Error Resume Next skips any failing statement, and the variable it would have set keeps
        ' its initial value.
        On Error Resume Next

        Dim MathNum As Decimal, Tamah As Decimal
        Dim MathStr As String, TamahStr As String, NewStr As String, NumStr As String
        Dim nAmount As String, Saed1 As String, Saed As String, Hold As String
        Dim Dracham As String, Dolar As String, tememp As String, Cents As String
        Dim DracArG As String, SubCurrArG As String
        Dim numbroad As String()

        MathNum = 0 : Tamah = 0 : NumericStrings = "" : DracArG = " " & Currency & " " : SubCurrArG = " " & SubCurrency & " "
        nAmount = "" : Saed1 = "" : Saed = "" : Hold = "" : Dracham = "" : Dolar = "" : MathStr = "" : TamahStr = ""
        NewStr = "" : NumStr = "" : Cents = ""

        Dim DefFormat As Object = ToDec(NumberValue, "n3")
        tememp = DefFormat.ToString
        ' Cents is the three fractional digits of the n3 text, for example "500" for 1234.5, and
        ' stays empty for "000". The split assumes the current culture uses a period as the
        ' decimal separator.
        numbroad = tememp.Split(".")

        If numbroad.Length > 1 Then
            If numbroad(1) > 0 Then
                Cents = numbroad(1)
            End If
        End If

        MathNum = Int(Math.Abs(NumberValue))
        ' Tamah is the fraction in thousandths. For example, 1234.5 formats as 000000001234.500,
        ' giving Tamah = 500 and MathNum = 1234.
        NumStr = Format(NumberValue, "000000000000.000")
        Tamah = Val(Microsoft.VisualBasic.Right(NumStr, 3))
        nAmount = AmountWord(MathNum)
        Dolar = AmountWord(Tamah)

        ' The three Tamah ranges build the same text. The result depends only on whether the
        ' integer part has words and whether Tamah is 0. The checks for Tamah = 0 come last, so
        ' they override the earlier ones.
        If nAmount <> "" And Tamah <= 2 Then
            NumericStrings = "فقط " & nAmount & DracArG & " و (" & Cents & ")" & SubCurrArG & "لاغير"
        End If
        If nAmount <> "" And (Tamah >= 3 And Tamah <= 9) Then
            NumericStrings = "فقط " & nAmount & DracArG & " و (" & Cents & ")" & SubCurrArG & "لاغير"

        End If
        If nAmount <> "" And Tamah > 9 Then
            NumericStrings = "فقط " & nAmount & DracArG & " و (" & Cents & ")" & SubCurrArG & "لاغير"

        End If
        ' With a zero integer part the fraction is spelled out instead: 0.25 gives the words for
        ' 250 followed by SubCurrency.
        If nAmount = "" And Tamah <= 2 Then
            NumericStrings = "فقط " & Dolar & SubCurrArG & "لاغير"

        End If
        If nAmount = "" And (Tamah >= 3 And Tamah <= 9) Then
            NumericStrings = "فقط " & Dolar & SubCurrArG & "لاغير"

        End If
        If nAmount = "" And Tamah > 9 Then
            NumericStrings = "فقط " & Dolar & SubCurrArG & "لاغير"

        End If
        If nAmount = "" And Tamah = 0 Then
            NumericStrings = ""

        End If
        If nAmount <> "" And Tamah = 0 Then
            NumericStrings = "فقط " & nAmount & DracArG & "لاغير"

        End If
    End Function
    Private Function AmountWord(AMOUNT As Decimal) As String
        ' A new cache is made for each top-level call and shared only by the recursive calls of
        ' that one conversion.
        Dim Cache As New Dictionary(Of Decimal, String)
        Return GetCachedAmountWord(AMOUNT, Cache)
    End Function
    Private Function GetCachedAmountWord(AMOUNT As Decimal, Cache As Dictionary(Of Decimal, String)) As String
        ' Only the integer part is used, both as the key and for conversion, so fractions are
        ' dropped.
        Dim key As Decimal = Int(AMOUNT)
        Dim value As String = Nothing
        If Cache.TryGetValue(key, value) Then Return value
        value = AmountWordInternal(key, Cache)
        Cache(key) = value
        Return value
    End Function
    Private Function AmountWordInternal(AMOUNT As Decimal, Cache As Dictionary(Of Decimal, String)) As String
        On Error Resume Next
        Dim Y1 As Decimal, Y2 As Decimal, Y3 As Decimal, Y4 As Decimal, Y53 As Decimal, Y6 As Decimal, Y43 As Decimal
        Dim X1 As String, X2 As String, X3 As String, X4 As String, X5 As String, X6 As String, X55 As String, X6M As String
        Dim X553 As String, X453 As String, X74 As String, X3100 As String, X3999 As String, X65 As String, X655 As String, X65b As String
        Y1 = 0 : Y2 = 0 : Y3 = 0 : Y4 = 0 : Y53 = 0 : Y6 = 0 : Y43 = 0
        X1 = "" : X2 = "" : X3 = "" : X4 = "" : X5 = "" : X6 = "" : AmountWordInternal = "" : X55 = "" : X6M = ""
        X553 = "" : X453 = "" : X74 = "" : X3100 = "" : X3999 = "" : X65 = "" : X655 = "" : X65b = ""

        Y1 = Int(AMOUNT)
        ' The amount is zero-padded to twelve digits and read at fixed positions: 12 units, 11
        ' tens, 10 hundreds, 7 to 9 thousands, 4 to 6 millions, 1 to 3 billions. Amounts up to
        ' 999,999,999,999 fit this layout.
        X5 = Format(Y1, "000000000000")
        X6 = Mid(X5, 12, 1)
        Y6 = Val(X6)
        Select Case Y6
            Case 1
                X1 = "واحد"
            Case 2
                X1 = "اثنان"
            Case 3
                X1 = "ثلاثة"
            Case 4
                X1 = "اربعة"
            Case 5
                X1 = "خمسة"
            Case 6
                X1 = "ستة"
            Case 7
                X1 = "سبعة"
            Case 8
                X1 = "ثمانية"
            Case 9
                X1 = "تسعة"
        End Select

        X553 = Mid(X5, 11, 1)
        Y53 = Val(X553)
        Select Case Y53
            Case 1
                X2 = "عشر"
            Case 2
                X2 = "عشرون"
            Case 3
                X2 = "ثلاثون"
            Case 4
                X2 = "اربعون"
            Case 5
                X2 = "خمسون"
            Case 6
                X2 = "ستون"
            Case 7
                X2 = "سبعون"
            Case 8
                X2 = "ثمانون"
            Case 9
                X2 = "تسعون"
        End Select

        ' Units come before tens, joined with و, so 25 gives "خمسة وعشرون".
        If X1 <> "" And Y53 > 1 Then
            X2 = X1 & " و" & X2
        End If

        If X2 = "" Then
            X2 = X1
        End If

        ' Teens are special cases: 10 becomes "عشرة", 11 and 12 take fixed words, and 13 to 19 are
        ' the unit word plus "عشر".
        If Y6 = 0 And Y53 = 1 Then
            X2 = X2 & "ة"
        End If

        If Y6 = 1 And Y53 = 1 Then
            X2 = "احدى عشر"
        End If

        If Y6 = 2 And Y53 = 1 Then
            X2 = "اثنى عشر"
        End If

        If Y6 > 2 And Y53 = 1 Then
            X2 = X1 & " " & X2
        End If

        X453 = Mid(X5, 10, 1)
        Y43 = Val(X453)
        Select Case Y43
            Case 1
                X3 = "مائة"
            Case 2
                X3 = "مئتان"
            ' Hundreds from 3 up recurse for the digit's word and drop its last letter before
            ' "مائة", so 3 gives "ثلاثمائة".
            Case Is > 2
                X65 = GetCachedAmountWord(Y43, Cache)
                X3 = Left(X65, Len(X65) - 1) & "مائة"
        End Select

        If X3 <> "" And X2 <> "" Then
            X3 = X3 & " و" & X2
        End If

        If X3 = "" Then
            X3 = X2
        End If

        X74 = Mid(X5, 7, 3)
        Y4 = Val(X74)
        ' Each three-digit group recurses for its own words. Values from 3 to 10 take the plural,
        ' larger values the singular. Example: 2305 gives "الفان وثلاثمائة وخمسة".
        Select Case Y4
            Case 1
                X4 = "الف"
            Case 2
                X4 = "الفان"
            Case 3 To 10
                X655 = GetCachedAmountWord(Y4, Cache)
                X4 = X655 & " آلاف"
            Case Is > 10
                X655 = GetCachedAmountWord(Y4, Cache)
                X4 = X655 & " الف"
        End Select

        If X4 <> "" And X3 <> "" Then
            X4 = X4 & " و" & X3
        End If

        If X4 = "" Then
            X4 = X3
        End If

        X3100 = Mid(X5, 4, 3)
        Y2 = Val(X3100)
        Select Case Y2
            Case 1
                X55 = "مليون"
            Case 2
                X55 = "مليونان"
            Case 3 To 10
                X6M = GetCachedAmountWord(Y2, Cache)
                X55 = X6M & " ملايين"
            Case Is > 10
                X6M = GetCachedAmountWord(Y2, Cache)
                X55 = X6M & " مليون"

        End Select

        If X55 <> "" And X4 <> "" Then
            X55 = X55 & " و" & X4
        End If

        If X55 = "" Then
            X55 = X4
        End If


        X3999 = Mid(X5, 1, 3)
        Y3 = Val(X3999)
        ' Billions have no plural range, so any value above 2 gets " مليار".
        Select Case Y3
            Case 1

                AmountWordInternal = "مليار"


            Case 2

                AmountWordInternal = "ملياران"

            Case Is > 2
                X65b = GetCachedAmountWord(Y3, Cache)
                AmountWordInternal = X65b & " مليار"

        End Select



        If AmountWordInternal <> "" And X55 <> "" Then

            AmountWordInternal = AmountWordInternal & " و" & X55
        End If

        If AmountWordInternal = "" Then
            AmountWordInternal = X55

        End If
    End Function
    Public Function CheckActivation() As String


        ' Returns "" when the stored key passes ActiveOBJ's check and "Don't Have Code" when no
        ' key is stored. When the check fails it shows an error box first and returns "Error In
        ' Code". Callers tell these cases apart by the text.
        Dim Codeact As String = ActiveOBJ.GetValueFromReg("Software", "ElglSysOri", "ActivationKey")

        If Codeact = "" Then

            Return "Don't Have Code"

        Else
            If ActiveOBJ.CheckActivationKey(ActiveOBJ.Value, Codeact) = False Then

                XtraMessageBox.Show("رمـز الـتـفـعـيل غـير صـحـيـح, سيتم ايقاف النظام الرجاء الاتصال بمشرف النظام", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return "Error In Code"

            Else
                Return ""
            End If
        End If
    End Function
    Public Function LocalConnection(ByVal ServerName As String,
                                    ByVal DatabaseName As String,
                                   Optional ByVal SkipActive As Boolean = False) As String

        Dim rslt As String
        Try

            ' SQLconn is shared. Changing ConnectionString while it is open throws, and that ends
            ' up in the Catch, so the connection has to be closed before this call. Failures are
            ' reported, not thrown.
            SQLconn.ConnectionString = "server= " & ServerName & ";database= " & DatabaseName &
                                       ";integrated security=true;  Connect Timeout=30;" &
                                       "Pooling=true;Persist Security Info=True;ApplicationIntent=ReadWrite;"
            SQLconn.Open()


        Catch ex As Exception
            ReportUiFailure("تعذر الاتصال بالشركة. تحقق من الاتصال ثم أعد فتحها.", ex, "Connection.Local", MessageBoxIcon.Warning)
        End Try


        Return rslt

    End Function
    Public Function LocalConnection(ByVal ServerName As String,
                                    ByVal DatabaseName As String,
                                   ByVal UserID As String,
                                   ByVal UserPassword As String,
                                   Optional ByVal SkipActive As Boolean = False) As String

        Dim rslt As String
        Try

            ' Same flow, with a SQL Server login in place of integrated security. Persist Security
            ' Info=True keeps the password readable from ConnectionString after the connection
            ' opens.
            SQLconn.ConnectionString = "server= " & ServerName & ";database= " & DatabaseName &
                                       ";user id=" & UserID & ";password=" & UserPassword & " ;  Connect Timeout=30;" &
                                       "Pooling=true;Persist Security Info=True;ApplicationIntent=ReadWrite;"
            SQLconn.Open()


        Catch ex As Exception
            ReportUiFailure("تعذر الاتصال بالشركة. تحقق من الاتصال ثم أعد فتحها.", ex, "Connection.LocalAuthenticated", MessageBoxIcon.Warning)
        End Try


        Return rslt

    End Function

End Class
