' Builds a per-branch status table for display: which branches keep a local copy, when their
' desktop device was last seen, how many requests are waiting for it, how fresh the copy is and
' the latest reconcile result. Load gets the branch list from the registry and reads every lookup
' up front in two queries over one connection, filling in-memory dictionaries. It then builds one
' row per registered branch from those dictionaries alone. StateOf and ReconcileCell turn UTC
' times into status text against a single read time.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class SilaBranchStatus

    ''' <summary>
    ''' Four statements that return four result sets in a fixed order. Each one checks that its
    ''' tables and columns exist, and if they don't it returns an empty result set with the same
    ''' columns. This keeps the reader's NextResult sequence stable. The real SELECT sits inside
    ''' sp_executesql, so it is only compiled when the objects exist. In the third set, TRY_CONVERT
    ''' turns a non-numeric OfflineDevice into NULL, so that request joins no device and is not
    ''' counted.
    ''' </summary>
    Public Const ReadSql As String = "IF OBJECT_ID(N'dbo.TblBranch',N'U') IS NULL SELECT CONVERT(bigint,0) BranchID,CONVERT(nvarchar(200),N'') BranchName WHERE 1=0 " &
        "ELSE EXEC sys.sp_executesql N'SELECT CONVERT(bigint,BranchID) BranchID,CONVERT(nvarchar(200),BranchName) BranchName FROM dbo.TblBranch WHERE ISNULL(Del,0)=0'; " &
        "IF OBJECT_ID(N'sila_web.PosDevice',N'U') IS NULL OR COL_LENGTH(N'sila_web.PosDevice',N'Machine') IS NULL OR COL_LENGTH(N'sila_web.PosDevice',N'Kind') IS NULL " &
        "SELECT CONVERT(nvarchar(128),N'') Machine,CONVERT(datetime2(0),NULL) LastSeenUtc WHERE 1=0 " &
        "ELSE EXEC sys.sp_executesql N'SELECT CONVERT(nvarchar(128),d.Machine) Machine,MAX(d.LastSeenUtc) LastSeenUtc FROM sila_web.PosDevice d WHERE d.Kind=''desktop'' GROUP BY d.Machine'; " &
        "IF OBJECT_ID(N'sila_web.PosDevice',N'U') IS NULL OR OBJECT_ID(N'sila_web.Request',N'U') IS NULL OR COL_LENGTH(N'sila_web.PosDevice',N'Machine') IS NULL " &
        "OR COL_LENGTH(N'sila_web.PosDevice',N'Kind') IS NULL OR COL_LENGTH(N'sila_web.Request',N'OfflineDevice') IS NULL " &
        "SELECT CONVERT(nvarchar(128),N'') Machine,CONVERT(int,0) Waiting WHERE 1=0 " &
        "ELSE EXEC sys.sp_executesql N'SELECT CONVERT(nvarchar(128),d.Machine) Machine,COUNT(*) Waiting FROM sila_web.Request r " &
        "INNER JOIN sila_web.PosDevice d ON TRY_CONVERT(int,r.OfflineDevice)=d.DeviceCode WHERE d.Kind=''desktop'' " &
        "AND r.State IN (''pending'',''awaiting_approval'',''failed'') GROUP BY d.Machine'; " &
        "IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy',N'MachineKey') IS NULL SELECT CONVERT(int,0) BranchID,CONVERT(nvarchar(128),N'') MachineKey WHERE 1=0 " &
        "ELSE EXEC sys.sp_executesql N'SELECT BranchID,CONVERT(nvarchar(128),MachineKey) MachineKey FROM dbo.TblSilaBranchLocalCopy WHERE LEN(ISNULL(MachineKey,N''''))>0';"

    ''' <summary>الفرع لا يُعدّ قديماً إلا إذا لم يُحدِّث نسخته منذ ٤٨ ساعة أو أكثر.</summary>
    Public Const StaleHours As Integer = 48

    ''' <summary>
    ''' Private so the class cannot be instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>شكل جدول حالة الفروع (دون صفوف).</summary>
    Public Shared Function EmptyTable() As DataTable
        ' Load fills these columns by name. The date columns and ReconcileDiff stay DBNull when no
        ' data matches a branch.
        Dim table As New DataTable("BranchStatus")
        table.Columns.Add("BranchID", GetType(Integer))
        table.Columns.Add("BranchName", GetType(String))
        table.Columns.Add("MachineName", GetType(String))
        table.Columns.Add("ServerName", GetType(String))
        table.Columns.Add("LastContactLocal", GetType(Date))
        table.Columns.Add("WaitingCount", GetType(Integer))
        table.Columns.Add("LastRefreshLocal", GetType(Date))
        table.Columns.Add("ProgramVersion", GetType(String))
        table.Columns.Add("StateText", GetType(String))
        table.Columns.Add("ReconcileText", GetType(String))
        table.Columns.Add("ReconcileTip", GetType(String))
        table.Columns.Add("ReconcileDiff", GetType(Integer))
        table.Columns.Add("ReconcileLocal", GetType(Date))
        Return table
    End Function

    ''' <summary>حالة الفرع بناء على آخر تحديث لنسخته.</summary>
    Public Shared Function StateOf(lastRefreshUtc As Date?, nowUtc As Date) As String
        If Not lastRefreshUtc.HasValue Then Return "لم تُحدَّث بعد"
        ' Exactly 48 hours counts as stale: a refresh at 10:00 UTC checked two days later at 10:00
        ' gives 48.0, which is >= StaleHours. A refresh time in the future gives a negative age
        ' and reads as fresh.
        Dim ageHours = (nowUtc - lastRefreshUtc.Value).TotalHours
        Return If(ageHours >= StaleHours, "قديمة (أكثر من 48 ساعة)", "حديثة")
    End Function

    ''' <summary>نص عمود نتيجة الفحص: فرق الفواتير مع تاريخ ووقت الفحص، أو تاريخ آخر فحص
    ''' فقط إذا مضى على الفحص ٤٨ ساعة أو أكثر.</summary>
    Public Shared Function ReconcileCell(text As String, checkedUtc As Date, nowUtc As Date) As String
        ' SpecifyKind forces the value to be read as UTC, so a value whose Kind is Local is still
        ' converted rather than returned unchanged.
        Dim localChecked = DateTime.SpecifyKind(checkedUtc, DateTimeKind.Utc).ToLocalTime()
        ' When the check is stale, the result text is dropped and only the local date of the check
        ' is shown.
        If (nowUtc - checkedUtc).TotalHours >= StaleHours Then
            Return "لم تُفحص منذ " & localChecked.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
        End If
        Dim localToday = DateTime.SpecifyKind(nowUtc, DateTimeKind.Utc).ToLocalTime().Date
        ' A check made earlier today shows only HH:mm. One made 23:30 yesterday and viewed at
        ' 08:00 shows MM/dd HH:mm.
        Return text & " · " & localChecked.ToString(If(localChecked.Date = localToday, "HH:mm", "MM/dd HH:mm"), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>قراءة عينة (snapshot) بيانات حالة الفروع من السيرفر، بالتجميع المسبق
    ''' لأقل عدد من الاستدعاءات. نقطة تكوين المفاتيح في الربط: اسم الجهاز (TblSilaBranchLocalCopy)
    ''' أو معرّف الطلب Request.OfflineDevice (= PosDevice.DeviceCode) — وكلاهما يطابق PosDevice.Machine.</summary>
    Public Shared Function Load(companyCs As String) As DataTable
        Dim t = EmptyTable()
        Dim targets = VelratoBranchLocalCopyRegistry.ReadAll(companyCs)
        ' With no registered branches, no database connection is opened.
        If targets.Count = 0 Then Return t

        ' البحث المسبق (لكل صف لا نقرأ القاعدة): ReadSql يجلب أربع مجموعات في استعلام واحد،
        ' واستعلام نتائج فحص المطابقة يجلب مجموعة خامسة لكل الفروع.
        Dim branchNames As New Dictionary(Of Long, String)
        ' Machine names match case-insensitively, both for device names and for the registry or
        ' MachineKey lookup key.
        Dim lastSeen As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)
        Dim waitingByMachine As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        ' Maps BranchID to the trimmed MachineKey stored for that branch.
        Dim morningThreadByBranch As New Dictionary(Of Integer, String)
        Const ReconcileSelect = "IF COL_LENGTH(N'dbo.TblSilaBranchLocalCopy',N'ReconcileUtc') IS NULL " &
            "SELECT CONVERT(int,0) BranchID,CONVERT(datetime2(0),NULL) ReconcileUtc,CONVERT(int,0) ReconcileDiff,CONVERT(nvarchar(1000),N'') ReconcileText WHERE 1=0 " &
            "ELSE EXEC sys.sp_executesql N'SELECT BranchID,ReconcileUtc,ReconcileDiff,CONVERT(nvarchar(1000),ReconcileText) ReconcileText " &
            "FROM dbo.TblSilaBranchLocalCopy WHERE ReconcileUtc IS NOT NULL';"
        ' Each value holds four items: check time as UTC, invoice difference, first line of the
        ' stored text, and the rest of it.
        Dim reconcileRows As New Dictionary(Of Integer, Object())
        Dim readUtc As DateTime
        Using cn As New SqlConnection(companyCs)
            cn.Open()
            ' One 30-second timeout applies per command.
            Using cmd = New SqlCommand(ReadSql, cn) With {.CommandTimeout = 30}, rd = cmd.ExecuteReader()
                While rd.Read()
                    ' If a BranchID repeats, the last row read wins.
                    branchNames(Convert.ToInt64(rd.GetValue(0), CultureInfo.InvariantCulture)) = Convert.ToString(rd.GetValue(1), CultureInfo.InvariantCulture)
                End While
                ' If a result set is missing, the dictionaries for it and any later sets stay
                ' empty, and their rows fall back to the defaults.
                If rd.NextResult() Then
                    While rd.Read()
                        ' The datetime2 value comes back with Kind Unspecified. It is marked UTC
                        ' so that ToLocalTime in the row loop converts it. A machine whose MAX is
                        ' NULL is skipped.
                        If Not rd.IsDBNull(1) Then lastSeen(Convert.ToString(rd.GetValue(0), CultureInfo.InvariantCulture)) = DateTime.SpecifyKind(rd.GetDateTime(1), DateTimeKind.Utc)
                    End While
                End If
                If rd.NextResult() Then
                    While rd.Read()
                        waitingByMachine(Convert.ToString(rd.GetValue(0), CultureInfo.InvariantCulture)) = Convert.ToInt32(rd.GetValue(1), CultureInfo.InvariantCulture)
                    End While
                End If
                ' مفتاح الجهاز (MachineKey) المسجّل لكل فرع في TblSilaBranchLocalCopy.
                If rd.NextResult() Then
                    While rd.Read()
                        If Not rd.IsDBNull(1) Then morningThreadByBranch(Convert.ToInt32(rd.GetValue(0), CultureInfo.InvariantCulture)) = Convert.ToString(rd.GetValue(1), CultureInfo.InvariantCulture).Trim()
                    End While
                End If
            End Using
            ' This runs only after the first reader has been disposed, so the connection never has
            ' two readers open at once.
            Using cmd = New SqlCommand(ReconcileSelect, cn) With {.CommandTimeout = 30}, rd = cmd.ExecuteReader()
                While rd.Read()
                    If Not rd.IsDBNull(1) Then
                        Dim branchID = Convert.ToInt32(rd.GetValue(0), CultureInfo.InvariantCulture)
                        Dim stored = If(rd.IsDBNull(3), String.Empty, rd.GetString(3))
                        ' The stored text is split at the first line feed: "A" & vbLf & "B" & vbLf
                        ' & "C" gives cell text "A" and tip "B" & vbLf & "C". Text with no line
                        ' feed gives an empty tip.
                        Dim sep = stored.IndexOf(ChrW(10))
                        reconcileRows(branchID) = {DateTime.SpecifyKind(rd.GetDateTime(1), DateTimeKind.Utc),
                            Convert.ToInt32(rd.GetValue(2), CultureInfo.InvariantCulture),
                            If(sep >= 0, stored.Substring(0, sep), stored),
                            If(sep >= 0, stored.Substring(sep + 1), String.Empty)}
                    End If
                End While
            End Using
        End Using
        ' Taken once after all reads, so every row's StateOf and ReconcileCell results are judged
        ' against the same instant.
        readUtc = DateTime.UtcNow

        For Each e In targets
            Dim row = t.NewRow()
            row("BranchID") = e.BranchID
            Dim bn As String = Nothing
            ' A missing or blank name becomes a label built from the branch ID.
            row("BranchName") = If(branchNames.TryGetValue(e.BranchID, bn) AndAlso Not String.IsNullOrWhiteSpace(bn), bn, "الفرع " & e.BranchID.ToString(CultureInfo.InvariantCulture))
            row("MachineName") = e.MachineName
            row("ServerName") = e.ServerName

            ' المفتاح لآخر نشاط وعدد الطلبات المنتظرة هو الجهاز الحقيقي الذي يدخل فواتير هذا
            ' الفرع. السجل الملصق في الفرع قد يكون جهازاً قديماً، واسم الجهاز غير ثابت
            ' أصلاً، لذلك نعود أولاً إلى مفتاح الجهاز MachineKey المسجّل للفرع ثم لاسم الجهاز في السجل.
            Dim key As String = Nothing
            ' An empty or absent MachineKey falls back to the registry's machine name.
            If Not morningThreadByBranch.TryGetValue(e.BranchID, key) OrElse String.IsNullOrEmpty(key) Then key = e.MachineName
            Dim ls As Date
            ' With no matching device, LastContactLocal stays DBNull.
            If lastSeen.TryGetValue(key, ls) Then row("LastContactLocal") = ls.ToLocalTime()
            Dim w As Integer
            ' No waiting requests for the machine is shown as 0, not DBNull.
            row("WaitingCount") = If(waitingByMachine.TryGetValue(key, w), w, 0)

            If e.LastRefreshUtc.HasValue Then row("LastRefreshLocal") = e.LastRefreshUtc.Value.ToLocalTime()
            row("ProgramVersion") = e.ProgramVersion
            row("StateText") = StateOf(e.LastRefreshUtc, readUtc)

            Dim rec As Object() = Nothing
            If reconcileRows.TryGetValue(e.BranchID, rec) Then
                row("ReconcileLocal") = CType(rec(0), DateTime).ToLocalTime()
                row("ReconcileDiff") = CInt(rec(1))
                ' ReconcileCell gets the raw UTC time, not the local one, because it compares
                ' against readUtc and converts the time itself.
                row("ReconcileText") = ReconcileCell(CStr(rec(2)), CType(rec(0), DateTime), readUtc)
                row("ReconcileTip") = CStr(rec(3))
            Else
                ' Branches never checked keep ReconcileDiff and ReconcileLocal as DBNull.
                row("ReconcileText") = "لم تُفحص بعد"
            End If

            t.Rows.Add(row)
        Next

        Return t
    End Function

End Class

''' <summary>
''' Holds the outcome of a branch move: Status starts as "none" and Line as an empty string, and
''' both flags start False.
''' </summary>
Public NotInheritable Class SilaBranchOnlineMoveResult
    Public Property Status As String = "none"
    Public Property Line As String = String.Empty
    Public Property BooksReturned As Boolean
    Public Property Registered As Boolean
End Class
