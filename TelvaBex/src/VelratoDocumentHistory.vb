' Shows, for one document, the history of user actions on it plus its creation and last-edit
' stamps. Attach adds a single button to a form's button strip and keeps it enabled only while the
' sheet and document numbers are both positive. Clicking it calls Open, which checks permission
' again, builds a VelratoDocumentHistoryRequest from the shared connection and date format, and
' shows FrmDocumentHistory modally. Read runs one SQL batch on its own connection: event rows from
' TblUserHitory, then, for sheet kinds that StampSource maps, one stamp row. It returns a
' text-only DataTable and a one-line summary, formatted through DateText, TimeText and Stamp.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors

''' <summary>طلب قراءة سجل حركة مستند.</summary>
Public NotInheritable Class VelratoDocumentHistoryRequest

    ''' <summary>
    ''' Defaults keep the string properties non-null, and DateFormat uses the same year-first
    ''' pattern that Open falls back to when the system format is blank.
    ''' </summary>
    Public Sub New()
        ConnectionString = ""
        Title = ""
        DateFormat = "yyyy/MM/dd"
    End Sub

    Public Property ConnectionString As String
    Public Property SheetID As Long
    Public Property DocumentID As Long
    Public Property Title As String
    ''' <summary>
    ''' Selects which stamp table Read queries; any value StampSource does not map makes Read skip
    ''' the stamp query entirely.
    ''' </summary>
    Public Property Stamps As SilaDocumentHistoryStamps
    ''' <summary>
    ''' A .NET date format string that DateText applies with the current culture.
    ''' </summary>
    Public Property DateFormat As String

End Class

''' <summary>نتيجة قراءة سجل حركة مستند.</summary>
Public NotInheritable Class VelratoDocumentHistoryResult

    Public Sub New()
        Summary = ""
    End Sub

    ''' <summary>
    ''' Every column is a string because dates and times are already formatted, so a bound view
    ''' needs no conversion.
    ''' </summary>
    Public Property Rows As DataTable
    ''' <summary>
    ''' Holds up to three parts joined by a spaced dash: the creator stamp, the last-edit stamp,
    ''' then a count line.
    ''' </summary>
    Public Property Summary As String
    Public Property RowCount As Integer

End Class

''' <summary>
''' سجل حركة المستند — زر موحّد على نافذة المستند يعرض من أنشأ المستند وعدّله
''' واعتمده وطبعه ومتى. الحركات تُقرأ من TblUserHitory مفلترة على (نوع الشيت + رقم
''' المستند)؛ وأختام الإنشاء/التعديل تُقرأ من جدول أختام المستند عند وجوده.
''' الزر يظهر لمن يملك صلاحية settings.history.access.
''' </summary>
Public NotInheritable Class VelratoDocumentHistory

    ''' <summary>اسم زر سجل الحركة.</summary>
    Public Const ButtonName As String = "BtnDocumentHistory"

    ''' <summary>نص الزر.</summary>
    Public Const ButtonCaption As String = "سجل حركة المستند"

    ''' <summary>مفتاح الصلاحية.</summary>
    Public Const PermissionKey As String = "settings.history.access"

    ''' <summary>حدّ للصفوف احتياطاً للمستندات كثيرة الحركات.</summary>
    Private Const MaxRows As Integer = 5000

    ''' <summary>
    ''' Loaded on first use by HistoryIcon and then reused for every button created afterwards.
    ''' </summary>
    Private Shared _icon As SvgImage

    Private Sub New()
    End Sub

    ''' <summary>هل يقدر المستخدم الحالي يعرض سجل الحركة؟</summary>
    Public Shared Function CanView() As Boolean
        ' An exception from the evaluator counts as no permission, so a failing lookup hides the
        ' button instead of breaking the form.
        Try
            Return SilaPermissionEvaluator.CanExecute(PermissionKey, False)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' يثبّت زر سجل الحركة في ترويسة أزرار النموذج — مرّة واحدة. شكل الزر وأبعاده
    ''' مأخوذة من أول زر في الترويسة إن وُجد. الزر مقفول حتى يُحمل المستند،
    ''' ويُعاد حساب تفعيله عند تغيّر نص أي من <paramref name="refreshOn"/> أو عند
    ''' استعادة تركيز النافذة. الضغط يفتح النافذة المنبثقة برقم المستند الحالي.
    ''' يُرجع Nothing لفقدان مدخل أو غياب الصلاحية.
    ''' </summary>
    Public Shared Function Attach(owner As Form, panel As Control, sheet As Func(Of Long), id As Func(Of Long), title As Func(Of String), stamps As SilaDocumentHistoryStamps, ParamArray refreshOn() As Control) As SimpleButton
        ' title may be Nothing; the click handler substitutes an empty string.
        If owner Is Nothing OrElse panel Is Nothing OrElse sheet Is Nothing OrElse id Is Nothing Then Return Nothing
        ' The lookup by name makes repeated calls return the first button without adding another
        ' button or more handlers; it runs before the permission check.
        Dim existing As SimpleButton = TryCast(panel.Controls(ButtonName), SimpleButton)
        If existing IsNot Nothing Then Return existing
        If Not CanView() Then Return Nothing

        ' The first SimpleButton already in the panel acts as a style template for size, SVG size
        ' and margin; without one, fixed defaults are used.
        Dim anchor = panel.Controls.OfType(Of SimpleButton)().FirstOrDefault()
        Dim btn As New SimpleButton
        btn.Name = ButtonName
        ' The button shows only an icon, so its caption goes in AccessibleName and the tooltip.
        btn.Text = ""
        btn.AccessibleName = ButtonCaption
        btn.ToolTip = "سجل حركة المستند: من أنشأ هذا المستند وعدّله واعتمده وطبعه، ومتى"
        btn.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        btn.TabStop = False
        btn.Size = If(anchor IsNot Nothing, anchor.Size, New Size(51, 41))
        btn.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        btn.ImageOptions.SvgImage = HistoryIcon()
        If anchor IsNot Nothing AndAlso anchor.ImageOptions.SvgImageSize <> Nothing Then
            btn.ImageOptions.SvgImageSize = anchor.ImageOptions.SvgImageSize
        End If
        Dim tlp = TryCast(panel, TableLayoutPanel)
        If tlp IsNot Nothing Then
            btn.Margin = If(anchor IsNot Nothing, anchor.Margin, New Padding(2, 0, 2, 0))
            ' In a right-to-left table the button hugs the right side of its cell, otherwise the
            ' left.
            btn.Anchor = If(tlp.RightToLeft = RightToLeft.Yes, AnchorStyles.Right, AnchorStyles.Left)
            ' The button is placed in the last column of the first row.
            tlp.Controls.Add(btn, tlp.ColumnCount - 1, 0)
        Else
            btn.Dock = DockStyle.Left
            panel.Controls.Add(btn)
            ' WinForms docks from the highest child index downward, so moving the button to the
            ' last index docks it first, at the outer left edge ahead of the existing buttons.
            panel.Controls.SetChildIndex(btn, panel.Controls.Count - 1)
        End If

        ' تفعيل مشروط: لا سجل بلا مستند. يُعاد حسابه عند كل تغيّر في رقم المستند.
        Dim refresh As Action = Sub()
                                    ' Both accessors are called on every refresh; a zero or
                                    ' negative number, such as an unsaved document, disables the
                                    ' button. The disposed check avoids touching a button that is
                                    ' gone when a later event fires.
                                    If Not btn.IsDisposed Then btn.Enabled = (id() > 0L AndAlso sheet() > 0L)
                                End Sub
        For Each c In refreshOn
            If c IsNot Nothing Then AddHandler c.TextChanged, Sub() refresh()
        Next
        ' قد يتغيّر المستند من داخل النموذج دون تغيّر نص — عند استعادة تركيز النافذة نحدّث.
        AddHandler owner.Activated, Sub() refresh()

        AddHandler btn.Click,
            Sub()
                ' Recomputes the state just before opening, because the document may have changed
                ' without a watched event firing.
                refresh()
                ' Sheet, id and title are read at click time, not captured when Attach runs.
                If btn.Enabled Then Open(owner, sheet(), id(), If(title Is Nothing, "", title()), stamps)
            End Sub
        ' Sets the initial state, which is disabled until the accessors return positive numbers.
        refresh()
        Return btn
    End Function


    ''' <summary>SVG ساعة الحركة المشتركة لزر السجل.</summary>
    Friend Shared Function HistoryIcon() As SvgImage
        ' The SVG markup is a string resource of FrmDocumentHistory; it is turned into UTF-8 bytes
        ' and parsed only once.
        If _icon Is Nothing Then
            Dim svg As String = New ComponentResourceManager(GetType(FrmDocumentHistory)).GetString("HistorySvg")
            _icon = SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(svg)))
        End If
        Return _icon
    End Function

    ''' <summary>جدول الأختام لكل نوع شيت وعمود رقم المستند فيه؛ غير ذلك بلا جدول أختام.</summary>
    Private Shared Function StampSource(stamps As SilaDocumentHistoryStamps, ByRef idColumn As String) As String
        ' Each mapped kind names its table and the column holding the document number; an empty
        ' table name tells Read to skip the stamp query.
        Select Case stamps
            Case SilaDocumentHistoryStamps.Invoice
                idColumn = "FatoraID" : Return "TblFatora"
            Case SilaDocumentHistoryStamps.Receipt
                idColumn = "EsalID" : Return "TblEsal"
            Case SilaDocumentHistoryStamps.Journal
                idColumn = "DocumentID" : Return "TblQaidNo"
            Case SilaDocumentHistoryStamps.FinancialVoucher
                idColumn = "FinancialTxnID" : Return "TblFinancialTxn"
            Case Else
                idColumn = "" : Return ""
        End Select
    End Function

    ''' <summary>
    ''' يقرأ سجل الحركة للمستند: جدول الحركات + أختام الإنشاء/التعديل بأسماء المستخدمين.
    ''' الاتصال منفصل عن اتصال نموذج المستند. أختام الإنشاء/التعديل من جدول الأختام
    ''' (حسب نوع الشيت) عند وجوده. اسم المستخدم: رقمه بديلاً لو لم يوجد في TblUser.
    ''' </summary>
    Public Shared Function Read(request As VelratoDocumentHistoryRequest) As VelratoDocumentHistoryResult
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))

        ' اسم المستخدم: جدول المستخدمين، وإلا «مدير النظام» للرقم 0 أو الرقم نفسه.
        Const UserExpr As String = "ISNULL(NULLIF(LTRIM(RTRIM({0}.UserName)),N''),CASE WHEN {1}=0 THEN N'مدير النظام' ELSE CONVERT(nvarchar(20),{1}) END)"
        ' الحركات مرتبة من الأحدث.
        Dim sqlText As New StringBuilder
        ' TOP limits the result to MaxRows; because rows are ordered newest first by IDNumber, any
        ' rows cut off are the oldest events.
        sqlText.Append("SELECT TOP (").Append(MaxRows.ToString(CultureInfo.InvariantCulture)).Append(") ")
        sqlText.Append("h.EventDate,h.EventTime,")
        ' In UserExpr, {0} is the user-table alias and {1} the user-number expression. A blank or
        ' missing name falls back to the admin label for number 0 or to the number as text, so
        ' user 17 with no TblUser row shows 17.
        sqlText.Append(String.Format(CultureInfo.InvariantCulture, UserExpr, "u", "h.UserNo")).Append(" AS UserName,")
        sqlText.Append("LTRIM(RTRIM(ISNULL(h.HarakaType,N''))) AS HarakaType,ISNULL(h.HarakaWasf,N'') AS HarakaWasf,ISNULL(h.ComputerName,N'') AS ComputerName ")
        ' The LEFT JOIN keeps events whose user number has no TblUser row.
        sqlText.Append("FROM dbo.TblUserHitory h LEFT JOIN dbo.TblUser u ON u.UserNo=h.UserNo ")
        ' Sheet and document are passed as parameters, and the trailing semicolon lets the stamp
        ' statement follow in the same batch.
        sqlText.Append("WHERE h.DocumentType=@sheet AND h.DocumentID=@id ORDER BY h.IDNumber DESC;")
        ' أختام الإنشاء/التعديل من جدول الأختام داخل شرط وجود الجدول، مربوطة برقم المستند ونوع الشيت.
        Dim stampIdCol As String = ""
        Dim stampTable As String = StampSource(request.Stamps, stampIdCol)
        ' The table and column names appended below come only from StampSource's fixed mapping.
        If stampTable <> "" Then
            ' The existence check covers databases without that table, and sp_executesql compiles
            ' the inner statement only inside that branch.
            sqlText.Append("IF OBJECT_ID(N'dbo.").Append(stampTable).Append("',N'U') IS NOT NULL ")
            sqlText.Append("EXEC sys.sp_executesql N'")
            sqlText.Append("SELECT TOP 1 t.SaveDate,t.SaveTime,t.EditDate,t.EditTime,")
            ' A null user becomes -1, which Stamp treats as no stamp.
            sqlText.Append("ISNULL(t.SaveUser,-1) AS SaveUserNo,ISNULL(t.EditUser,-1) AS EditUserNo,")
            ' Quotes in the user expression are doubled because it is embedded inside the N'...'
            ' literal given to sp_executesql.
            sqlText.Append(String.Format(CultureInfo.InvariantCulture, UserExpr, "su", "t.SaveUser").Replace("'", "''")).Append(" AS SaveUserName,")
            sqlText.Append(String.Format(CultureInfo.InvariantCulture, UserExpr, "eu", "t.EditUser").Replace("'", "''")).Append(" AS EditUserName ")
            sqlText.Append("FROM dbo.").Append(stampTable).Append(" t LEFT JOIN dbo.TblUser su ON su.UserNo=t.SaveUser LEFT JOIN dbo.TblUser eu ON eu.UserNo=t.EditUser ")
            sqlText.Append("WHERE t.").Append(stampIdCol).Append("=@id AND t.DocumentType=@sheet")
            ' The batch's own @id and @sheet are forwarded by name into the dynamic statement.
            sqlText.Append("',N'@id bigint,@sheet bigint',@id=@id,@sheet=@sheet;")
        End If

        ' Fill puts each result set in its own table: Tables(0) holds the events, and Tables(1)
        ' holds the stamp row only when the stamp branch ran.
        Dim data As New DataSet
        ' This connection is separate from the document form's connection and is closed when the
        ' Using block ends.
        Using cn As New SqlConnection(request.ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(sqlText.ToString(), cn)
                cmd.CommandTimeout = 30
                cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = request.SheetID
                cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = request.DocumentID
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(data)
                End Using
            End Using
        End Using

        Dim rows As New DataTable("DocumentHistory")
        rows.Columns.Add("EventDateText", GetType(String))
        rows.Columns.Add("EventTimeText", GetType(String))
        rows.Columns.Add("UserName", GetType(String))
        rows.Columns.Add("HarakaType", GetType(String))
        rows.Columns.Add("HarakaWasf", GetType(String))
        rows.Columns.Add("ComputerName", GetType(String))
        If data.Tables.Count > 0 Then
            For Each r As DataRow In data.Tables(0).Rows
                ' The action type was already trimmed in SQL; the description is trimmed here.
                rows.Rows.Add(
                    DateText(r("EventDate"), request.DateFormat),
                    TimeText(r("EventTime")),
                    Convert.ToString(r("UserName"), CultureInfo.CurrentCulture),
                    Convert.ToString(r("HarakaType"), CultureInfo.CurrentCulture),
                    Convert.ToString(r("HarakaWasf"), CultureInfo.CurrentCulture).Trim(),
                    Convert.ToString(r("ComputerName"), CultureInfo.CurrentCulture))
            Next
        End If

        ' سطر الأختام من جدول الأختام: أنشأه / آخر تعديل.
        Dim parts As New List(Of String)
        ' Both checks are needed: the second result set is absent when no stamp table applies or
        ' the table does not exist, and empty when no row matches.
        If data.Tables.Count > 1 AndAlso data.Tables(1).Rows.Count > 0 Then
            Dim st As DataRow = data.Tables(1).Rows(0)
            ' Stamp returns empty for a -1 user or a missing date, so that part is left out of the
            ' summary.
            Dim made As String = Stamp(st("SaveUserNo"), st("SaveUserName"), st("SaveDate"), st("SaveTime"), request.DateFormat)
            If made <> "" Then parts.Add("أنشأه: " & made)
            Dim fixed As String = Stamp(st("EditUserNo"), st("EditUserName"), st("EditDate"), st("EditTime"), request.DateFormat)
            If fixed <> "" Then parts.Add("آخر تعديل: " & fixed)
        End If
        ' A count of exactly MaxRows or more means older events may have been cut, so the label
        ' reads as the last 5000; otherwise the exact count is shown, with group separators from
        ' the current culture.
        If rows.Rows.Count = 0 Then
            parts.Add("لا توجد حركات مسجّلة لهذا المستند في سجل المستخدمين.")
        ElseIf rows.Rows.Count >= MaxRows Then
            parts.Add("آخر " & MaxRows.ToString("n0", CultureInfo.CurrentCulture) & " حركة")
        Else
            parts.Add("عدد الحركات: " & rows.Rows.Count.ToString("n0", CultureInfo.CurrentCulture))
        End If

        Return New VelratoDocumentHistoryResult With {
            .Rows = rows,
            .RowCount = rows.Rows.Count,
            .Summary = String.Join("   —   ", parts)
        }
    End Function

    ''' <summary>
    ''' Builds "name في date time", with the time optional. It returns empty when the user number is
    ''' null or negative (the -1 from SQL) or when DateText gives nothing, such as a date before
    ''' 1900.
    ''' </summary>
    Private Shared Function Stamp(userNo As Object, name As Object, dateValue As Object, timeValue As Object, dateFormat As String) As String
        If userNo Is Nothing OrElse IsDBNull(userNo) OrElse Convert.ToInt64(userNo, CultureInfo.InvariantCulture) < 0 Then Return ""
        Dim dateString As String = DateText(dateValue, dateFormat)
        If dateString = "" Then Return ""
        Dim timeString As String = TimeText(timeValue)
        Return Convert.ToString(name, CultureInfo.CurrentCulture) & " في " & dateString & If(timeString = "", "", " " & timeString)
    End Function

    ''' <summary>
    ''' Date values are formatted with dateFormat in the current culture. Strings are parsed with
    ''' the invariant culture and reformatted when they parse; text that does not parse is returned
    ''' trimmed as it is.
    ''' </summary>
    Private Shared Function DateText(value As Object, dateFormat As String) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        If TypeOf value Is Date Then
            Dim d As Date = DirectCast(value, Date)
            ' تواريخ قبل 1900 تعني «غير مسجّل».
            If d.Year < 1900 Then Return ""
            Return d.ToString(dateFormat, CultureInfo.CurrentCulture)
        End If
        Dim s As String = Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
        If s = "" Then Return ""
        Dim parsed As Date
        If Date.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
            Return parsed.ToString(dateFormat, CultureInfo.CurrentCulture)
        End If
        Return s
    End Function

    ''' <summary>
    ''' A TimeSpan gives hours, minutes and seconds; a Date gives its 24-hour time; anything else
    ''' gives its invariant text, trimmed.
    ''' </summary>
    Private Shared Function TimeText(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        If TypeOf value Is TimeSpan Then Return DirectCast(value, TimeSpan).ToString("hh\:mm\:ss", CultureInfo.InvariantCulture)
        If TypeOf value Is Date Then Return DirectCast(value, Date).ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        Return Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>يفتح نافذة سجل الحركة برقم المستند.</summary>
    Public Shared Sub Open(owner As IWin32Window, sheet As Long, id As Long, title As String, stamps As SilaDocumentHistoryStamps)
        ' Returns without a message when there is no sheet or document, so calls made before a
        ' document is loaded do nothing.
        If sheet <= 0 OrElse id <= 0 Then Return
        ' Permission is checked again because Open is public and can be called without Attach.
        If Not CanView() Then
            XtraMessageBox.Show(owner, "عرض سجل الحركة يحتاج صلاحية «حركة المستخدمين».", ButtonCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' For a blank title and id 42, the window title becomes the default word followed by " رقم
        ' 42". The date format falls back to yyyy/MM/dd when SysDateFormat is blank.
        Dim request As New VelratoDocumentHistoryRequest With {
            .ConnectionString = OBJ.SQLconn.ConnectionString,
            .SheetID = sheet,
            .DocumentID = id,
            .Title = If(String.IsNullOrWhiteSpace(title), "المستند", title.Trim()) & " رقم " & id.ToString(CultureInfo.InvariantCulture),
            .Stamps = stamps,
            .DateFormat = If(String.IsNullOrWhiteSpace(Convert.ToString(SysDateFormat, CultureInfo.InvariantCulture)), "yyyy/MM/dd", Convert.ToString(SysDateFormat, CultureInfo.InvariantCulture))
        }
        ' The window is modal and is disposed as soon as it closes.
        Using frm As New FrmDocumentHistory(request)
            If owner Is Nothing Then frm.ShowDialog() Else frm.ShowDialog(owner)
        End Using
    End Sub

End Class
