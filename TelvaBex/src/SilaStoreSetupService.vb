' Prepares store setup data in two stages. Propose only reads: it resolves the candidate store,
' sales book, preliminary book and guest account IDs from saved settings and the database. The two
' Ensure functions create the preliminary book or the guest account only when no usable one
' exists. Each Ensure function works inside a serializable transaction under an exclusive
' application lock. It checks the name again under that lock and returns a matching record instead
' of inserting a second one. Audit rows are written inside the transaction; log entries are
' written only after commit.
Imports System.Data.SqlClient
Imports System.Globalization

' خدمة تهيئة المتجر: تقترح قيم ربط المتجر الناقصة، وتُنشئ دفتر المبدئيات والحساب الضيف
' عند الحاجة دون تكرار.
Public NotInheritable Class SilaStoreSetupService

    ''' <summary>
    ''' Both names are reuse keys: an undeleted record with exactly this name is returned instead of
    ''' a new one being created.
    ''' </summary>
    Public Const PreliminaryBookName As String = "مبدئيات المتجر"
    Public Const GuestAccountName As String = "عملاء المتجر الإلكتروني"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Snapshot built by Propose. The two choice tables hold ID/Name rows, and an ID of 0 means
    ''' nothing was resolved.
    ''' </summary>
    Public Class Proposal
        Public Property Stores As DataTable
        Public Property SalesBooks As DataTable
        Public Property PreliminaryBooks As DataTable
        Public Property StoreID As Long
        Public Property SalesSheetID As Long
        Public Property PreliminarySheetID As Long
        Public Property GuestAccountID As Long
        Public Property GuestAccountName As String = ""
        Public Property CustomerParentID As Long
        Public Property CanCreateGuest As Boolean
        Public Property SubLedgerOn As Boolean

        ''' <summary>
        ''' True when no preliminary book was resolved, so setup would have to create one.
        ''' </summary>
        Public ReadOnly Property CreatesPreliminary() As Boolean
            Get
                Return PreliminarySheetID <= 0
            End Get
        End Property

        Public ReadOnly Property CreatesGuest() As Boolean
            Get
                Return GuestAccountID <= 0 AndAlso CanCreateGuest
            End Get
        End Property
    End Class

    ' قراءة قيم الربط المقترحة فقط؛ لا كتابة.
    Public Shared Function Propose(repo As VelratoStoreRepository) As Proposal
        Dim p As New Proposal
        p.Stores = repo.Read("SELECT StoreID ID,StoreName Name FROM dbo.TblStore ORDER BY StoreID")
        p.SalesBooks = repo.Read("SELECT SheetID ID,SheetName Name FROM dbo.TblSheet WHERE DocumentType=1 AND ISNULL(Del,0)=0 ORDER BY SheetID")
        p.PreliminaryBooks = repo.Read("SELECT SheetID ID,SheetName Name FROM dbo.TblSheet WHERE DocumentType=5 AND ISNULL(Del,0)=0 ORDER BY SheetID")
        Dim st = repo.Settings()
        ' Because takeFirst is always True here, the store falls back to the lowest StoreID
        ' whenever the saved one is missing or no longer listed.
        p.StoreID = Pick(VelratoStoreRepository.Column(Of Long)(st, "StoreID", 0), p.Stores, True)
        ' A sales book is auto-picked only when exactly one undeleted type-1 sheet exists; with
        ' several and no valid saved value it stays 0.
        p.SalesSheetID = Pick(VelratoStoreRepository.Column(Of Long)(st, "SalesSheetID", 0), p.SalesBooks, p.SalesBooks.Rows.Count = 1)
        Dim prelimRow = p.PreliminaryBooks.AsEnumerable().FirstOrDefault(Function(r) CStr(r("Name")) = PreliminaryBookName)
        p.PreliminarySheetID = Pick(VelratoStoreRepository.Column(Of Long)(st, "PreliminarySheetID", 0), p.PreliminaryBooks, p.PreliminaryBooks.Rows.Count = 1)
        ' Example: with books 4 and 9 and no valid saved ID, Pick returns 0, so the book named
        ' PreliminaryBookName is chosen if it exists.
        If p.PreliminarySheetID <= 0 AndAlso prelimRow IsNot Nothing Then
            p.PreliminarySheetID = CLng(prelimRow("ID"))
        End If
        ' عند تعذر قراءة حالة الأستاذ المساعد تُعدّ غير مفعّلة.
        Try
            p.SubLedgerOn = SilaSubLedgerSettings.Load(repo.ConnectionString).Enabled
        Catch ex As Exception
            p.SubLedgerOn = False
        End Try
        ' TOP(1) with ISNULL gives 0 when the parent is unset; an empty result also leaves 0, and
        ' that blocks guest creation.
        Dim parent = repo.Read("SELECT TOP(1) ISNULL(TreeID_Customer,0) FROM dbo.TblTreeStatic")
        p.CustomerParentID = If(parent.Rows.Count = 1, Convert.ToInt64(parent.Rows(0)(0)), 0)
        Dim existingGuest = VelratoStoreRepository.Column(Of Long)(st, "GuestAccountID", 0)
        ' A saved guest is kept only if it is still an undeleted account with no undeleted
        ' children; otherwise the named account under the customer parent is looked up.
        If existingGuest > 0 AndAlso IsLeafAccount(repo, existingGuest) Then
            p.GuestAccountID = existingGuest
        ElseIf p.CustomerParentID > 0 Then
            Dim byName = repo.Read("SELECT TOP(1) TreeID FROM dbo.TblTree WHERE TreeParentID=@p AND TreeName=@n AND ISNULL(Del,0)=0", "@p", p.CustomerParentID, "@n", GuestAccountName)
            If byName.Rows.Count = 1 Then p.GuestAccountID = CLng(byName.Rows(0)(0))
        End If
        If p.GuestAccountID > 0 Then
            Dim nm = repo.Read("SELECT TreeName FROM dbo.TblTree WHERE TreeID=@id", "@id", p.GuestAccountID)
            If nm.Rows.Count = 1 Then p.GuestAccountName = Convert.ToString(nm.Rows(0)(0))
        End If
        ' إنشاء الحساب الضيف مشروط بعدم تفعيل الأستاذ المساعد ووجود حساب العملاء الرئيسي.
        p.CanCreateGuest = Not p.SubLedgerOn AndAlso p.CustomerParentID > 0
        Return p
    End Function

    ''' <summary>
    ''' Returns the saved ID when rows still contain it, otherwise the first row's ID if takeFirst
    ''' allows, otherwise 0. Example: saved 7 with rows {3,5} gives 3 with takeFirst and 0 without.
    ''' </summary>
    Private Shared Function Pick(saved As Long, rows As DataTable, takeFirst As Boolean) As Long
        If saved > 0 AndAlso rows.AsEnumerable().Any(Function(r) CLng(r("ID")) = saved) Then Return saved
        If takeFirst AndAlso rows.Rows.Count > 0 Then Return CLng(rows.Rows(0)("ID"))
        Return 0
    End Function

    Public Shared Function IsLeafAccount(repo As VelratoStoreRepository, id As Long) As Boolean
        ' COUNT is 1 only when the ID exists, is not deleted and has no undeleted child; a missing
        ' ID or a parent account gives 0.
        Return CInt(repo.Read("SELECT COUNT(*) FROM dbo.TblTree t WHERE TreeID=@id AND ISNULL(Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree x WHERE x.TreeParentID=t.TreeID AND ISNULL(x.Del,0)=0)", "@id", id).Rows(0)(0)) = 1
    End Function

    ' ينشئ دفتر «مبدئيات المتجر» (نوع 5) نسخةً من دفتر المبيعات تحت قفل تطبيقي، وينشئ
    ' جدول الترقيم إن لزم، وينسخ ربط المجموعات ويمنح مجموعة المستخدم الحالي رؤيته.
    Public Shared Function EnsurePreliminaryBook(repo As VelratoStoreRepository, salesSheetID As Long, storeID As Long) As Long
        Dim createdID As Long = 0
        Using cn = repo.Open()
            ' The application lock is owned by this transaction, so it is released on commit or on
            ' rollback when an exception disposes the transaction. A wait longer than 15 seconds
            ' raises error 51111.
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                repo.Demand(cn, tx, "ChStoreSettings")
                VelratoStoreRepository.Exec(cn, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource='SilaStore:Setup',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51111,'STORE_SETUP_BUSY',1;")
                ' This check runs under the lock, so concurrent calls get the same book. The early
                ' return skips the audit, history and log steps.
                Dim exists = VelratoStoreRepository.Scalar(cn, tx, "SELECT TOP(1) SheetID FROM dbo.TblSheet WHERE SheetName=@n AND DocumentType=5 AND ISNULL(Del,0)=0 ORDER BY SheetID", "@n", PreliminaryBookName)
                If exists IsNot Nothing AndAlso Not IsDBNull(exists) Then
                    tx.Commit()
                    Return Convert.ToInt64(exists)
                End If
                ' Any other row with this name is deleted or of another type, so creation is
                ' refused rather than duplicating the name.
                If Convert.ToInt32(VelratoStoreRepository.Scalar(cn, tx, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetName=@n", "@n", PreliminaryBookName)) > 0 Then
                    Throw New InvalidOperationException("يوجد دفتر باسم «مبدئيات المتجر» من نوع آخر أو محذوف؛ أعد تسميته من شاشة الدفاتر أو اختر دفتر مبدئيات موجودًا.")
                End If
                ' The source must be exactly one undeleted sales sheet, because every copied
                ' column value comes from that row.
                If Convert.ToInt32(VelratoStoreRepository.Scalar(cn, tx, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetID=@s AND DocumentType=1 AND ISNULL(Del,0)=0", "@s", salesSheetID)) <> 1 Then
                    Throw New InvalidOperationException("اختر دفتر المبيعات أولًا؛ يُنسخ منه دفتر المبدئيات بحساباته.")
                End If
                ' تُنسخ كل أعمدة الدفتر القابلة للإدخال ما عدا الهوية والمحسوبة.
                Dim cols = VelratoStoreRepository.Table(cn, tx, "SELECT c.name FROM sys.columns c JOIN sys.types t ON t.user_type_id=c.user_type_id WHERE c.object_id=OBJECT_ID(N'dbo.TblSheet') AND c.is_identity=0 AND c.is_computed=0 AND t.name NOT IN('timestamp','rowversion') ORDER BY c.column_id")
                Dim names As List(Of String) = cols.AsEnumerable _
                    .Select(Function(r) CStr(r("name"))).ToList()
                ' These entries replace the copied value for matching columns, matched
                ' case-insensitively; keys that are not real columns are ignored, because only
                ' catalog names are iterated. TblNoName starts NULL and is filled in once the
                ' numbering table exists.
                Dim [overrides] As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
                    {"SheetName", "@name"}, {"DocumentType", "5"}, {"TblNoName", "NULL"}, {"Del", "0"},
                    {"SaveUser", "@user"}, {"SaveDate", "CONVERT(date,SYSDATETIME())"},
                    {"SaveTime", "CONVERT(time(7),SYSDATETIME())"}, {"EditUser", "NULL"},
                    {"EditDate", "NULL"}, {"EditTime", "NULL"}, {"DeleteUser", "NULL"},
                    {"DeleteDate", "NULL"}, {"DeleteTime", "NULL"}}
                ' عند تحديد مخزن يُعيَّن مخزنًا للدفتر الجديد.
                If storeID > 0 Then [overrides]("FatoraStoreID") = "@store"
                ' OUTPUT INTO a table variable captures the new identity from the INSERT ...
                ' SELECT, which copies the single source row.
                Dim create = "DECLARE @created TABLE(SheetID bigint); " &
                    "INSERT dbo.TblSheet(" & String.Join(",", names.Select(Function(n) "[" & n & "]")) & ") OUTPUT INSERTED.SheetID INTO @created " &
                    "SELECT " & String.Join(",", names.Select(Function(n) If([overrides].ContainsKey(n), [overrides](n), "[" & n & "]"))) &
                    " FROM dbo.TblSheet WHERE SheetID=@sales; SELECT TOP(1) SheetID FROM @created;"
                createdID = Convert.ToInt64(VelratoStoreRepository.Scalar(cn, tx, create,
                    "@name", PreliminaryBookName, "@user", repo.Actor, "@store", storeID, "@sales", salesSheetID))
                If createdID <= 0 Then Throw New InvalidOperationException("تعذر إنشاء دفتر المبدئيات")
                ' Invariant formatting keeps the suffix to plain digits, for example book 42 gives
                ' TblFatoraTempPayNo_42.
                Dim tempTable As String = "TblFatoraTempPayNo_" & createdID.ToString(CultureInfo.InvariantCulture)
                ' OBJECT_ID returns NULL only when the table is absent, so an existing table with
                ' that name is reused.
                If IsDBNull(VelratoStoreRepository.Scalar(cn, tx, "SELECT OBJECT_ID(@t)", "@t", "dbo." & tempTable)) Then
                    VelratoStoreRepository.Exec(cn, tx, "CREATE TABLE [dbo].[" & tempTable & "]([FatoraID] [bigint] IDENTITY(1,1) NOT NULL,[SaveUser] [bigint] NULL, CONSTRAINT [PK_" & tempTable & "] PRIMARY KEY CLUSTERED ([FatoraID] ASC))")
                End If
                VelratoStoreRepository.Exec(cn, tx, "UPDATE dbo.TblSheet SET TblNoName=@t WHERE SheetID=@id", "@t", tempTable, "@id", createdID)
                ' ربط المجموعات نفسها المرتبطة بدفتر المبيعات.
                VelratoStoreRepository.Exec(cn, tx, "INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) SELECT DISTINCT g.GroupNo,@id " &
                    "FROM dbo.TblGroupAndSheet g WHERE g.SheetID=@sales AND g.GroupNo IS NOT NULL " &
                    "AND NOT EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet x WHERE x.GroupNo=g.GroupNo AND x.SheetID=@id)",
                    "@id", createdID, "@sales", salesSheetID)
                ' منح المستخدم الحالي الرؤية عبر مجموعته.
                VelratoStoreRepository.Exec(cn, tx, "INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) SELECT u.GroupNo,@id FROM dbo.TblUser u " &
                    "WHERE u.UserNo=@u AND u.GroupNo IS NOT NULL " &
                    "AND NOT EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet x WHERE x.GroupNo=u.GroupNo AND x.SheetID=@id)",
                    "@id", createdID, "@u", repo.Actor)
                ' The audit row shares the transaction, so it rolls back with the book if commit
                ' is not reached.
                repo.Audit(cn, tx, "setup_preliminary_book", createdID.ToString(CultureInfo.InvariantCulture))
                tx.Commit()
            End Using
        End Using
        ' سجل الإجراءات خارج المعاملة؛ فشله لا يُفشل الإنشاء.
        Try
            ' Runs only after commit; a failure is reduced to a trace warning that shows just the
            ' exception type.
            SetUserHistory(0, 0, "إضافة دفتر", "تهيئة المتجر: إضافة الدفتر [ " & CStr(createdID) & " - " & PreliminaryBookName & " ]")
        Catch ex As Exception
            Trace.TraceWarning("Store setup history unavailable: " & ex.GetType().Name)
        End Try
        repo.Log("info", "setup", "preliminary_book", "أُنشئ دفتر «" & PreliminaryBookName & "» رقم " & createdID.ToString(CultureInfo.InvariantCulture), Nothing)
        Return createdID
    End Function

    ' ينشئ حساب «عملاء المتجر الإلكتروني» تحت حساب العملاء الرئيسي بترقيم الأشقاء، ويرفض
    ' ترقيمًا غير متوافق. حساب موجود بالاسم نفسه يُعاد استخدامه.
    Public Shared Function EnsureGuestAccount(repo As VelratoStoreRepository) As Long
        Dim createdID As Long = 0
        ' Propose runs outside the transaction. It decides whether creation is needed and supplies
        ' the customer parent, which is checked again under the lock.
        Dim proposal = Propose(repo)
        If proposal.GuestAccountID > 0 Then Return proposal.GuestAccountID
        If proposal.SubLedgerOn Then
            Throw New InvalidOperationException("الأستاذ المساعد مفعّل: أنشئ حساب ضيف المتجر من بطاقة الحساب التحليلي ثم اختره هنا.")
        End If
        If proposal.CustomerParentID <= 0 Then Throw New InvalidOperationException("لم يُحدد حساب العملاء الرئيسي في دليل الحسابات؛ اختر حساب الضيف يدويًا.")
        Using cn = repo.Open()
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                repo.Demand(cn, tx, "ChStoreSettings")
                ' The lock resource includes the parent ID, so only setups for the same customer
                ' parent wait on each other.
                VelratoStoreRepository.Exec(cn, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51111,'STORE_SETUP_BUSY',1;", "@res", "SilaStore:GuestAccount:" & proposal.CustomerParentID.ToString(CultureInfo.InvariantCulture))
                Dim exists = VelratoStoreRepository.Scalar(cn, tx, "SELECT TOP(1) TreeID FROM dbo.TblTree WHERE TreeParentID=@p AND TreeName=@n AND ISNULL(Del,0)=0", "@p", proposal.CustomerParentID, "@n", GuestAccountName)
                If exists IsNot Nothing AndAlso Not IsDBNull(exists) Then
                    tx.Commit()
                    Return Convert.ToInt64(exists)
                End If
                Dim parent = VelratoStoreRepository.Table(cn, tx, "SELECT TreeID,TreeNum,TreeType,TreeLevel,TreeCurrID FROM dbo.TblTree WHERE TreeID=@id AND ISNULL(Del,0)=0", "@id", proposal.CustomerParentID)
                If parent.Rows.Count <> 1 Then Throw New InvalidOperationException("حساب العملاء الرئيسي غير موجود في الدليل.")
                ' Example: a parent at level 8 gives level 9, which is allowed; a parent at level
                ' 9 gives 10, which is refused.
                Dim level As Long = Convert.ToInt64(parent.Rows(0)("TreeLevel")) + 1
                If level > 9 Then Throw New InvalidOperationException("لا يمكن إنشاء الحساب لتجاوز الحد الأقصى لمستويات دليل الحسابات.")
                ' لا يُنشأ حساب فرعي تحت حساب عليه قيود مباشرة.
                If VelratoStoreRepository.Scalar(cn, tx, "SELECT TOP(1) 1 FROM dbo.TblQaid WHERE TreeID=@id AND ISNULL(Del,0)<>1", "@id", proposal.CustomerParentID) IsNot Nothing Then Throw New InvalidOperationException("لا يمكن إنشاء حساب فرعي تحت حساب عليه قيود مباشرة؛ اختر حساب الضيف يدويًا.")
                Dim parentNum As String = Convert.ToString(parent.Rows(0)("TreeNum"))
                ' Ordering by length and then by text picks the numerically highest sibling, so
                ' 1210 ranks above 129. UPDLOCK with HOLDLOCK keeps that range locked until
                ' commit.
                Dim maxNum = Convert.ToString(VelratoStoreRepository.Scalar(cn, tx, "SELECT TOP(1) TreeNum FROM dbo.TblTree WITH (UPDLOCK,HOLDLOCK) WHERE TreeParentID=@id AND ISNULL(TreeNum,N'')<>N'' ORDER BY LEN(TreeNum) DESC,TreeNum DESC", "@id", proposal.CustomerParentID))
                Dim suffix As String = "1"
                If maxNum <> "" Then
                    If Not maxNum.StartsWith(parentNum, StringComparison.Ordinal) Then Throw New InvalidOperationException("ترقيم الحسابات تحت حساب العملاء غير متوافق؛ اختر حساب الضيف يدويًا.")
                    Dim oldSuffix = maxNum.Substring(parentNum.Length)
                    Dim n As Long
                    ' NumberStyles.None accepts digits only, so a sign, space or letter in the
                    ' suffix stops creation; Long.MaxValue is refused because adding one would
                    ' overflow.
                    If Not Long.TryParse(oldSuffix, NumberStyles.None, CultureInfo.InvariantCulture, n) OrElse n = Long.MaxValue Then Throw New InvalidOperationException("تعذر توليد رقم الحساب؛ اختر حساب الضيف يدويًا.")
                    ' Padding keeps the suffix width. Example: parent 12 with highest child 1207
                    ' gives suffix 07, then n=7, new suffix 08 and number 1208. With no numbered
                    ' children the suffix is 1, giving 121.
                    suffix = (n + 1).ToString(CultureInfo.InvariantCulture).PadLeft(oldSuffix.Length, "0"c)
                End If
                Dim uniqueNum As String = parentNum & suffix
                ' The number must be unused across the whole chart, including deleted rows and
                ' other parents, not just among siblings.
                If Convert.ToInt32(VelratoStoreRepository.Scalar(cn, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeNum=@num", "@num", uniqueNum)) <> 0 Then Throw New InvalidOperationException("رقم الحساب المقترح مستخدم في الدليل: " & uniqueNum)
                ' The parent's currency is inherited. When it is unset or not positive, the
                ' currency from the settings row with group 0 is used, and a missing row becomes
                ' NULL.
                Dim currency = parent.Rows(0)("TreeCurrID")
                If IsDBNull(currency) OrElse Convert.ToInt64(currency) <= 0 Then
                    currency = VelratoStoreRepository.Scalar(cn, tx, "SELECT TOP(1) CurrID FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0")
                End If
                ' The dotted form joins the parent number and suffix with a hyphen, for example
                ' 12-08; the account type is copied from the parent.
                createdID = Convert.ToInt64(VelratoStoreRepository.Scalar(cn, tx, "DECLARE @created TABLE(ID bigint); INSERT dbo.TblTree(TreeParentID,TreeNum,TreeNumDoted,TreeName,TreeType,TreeLevel,TreeMelsavel,MelsavelFirstMa,MelsavelFirstDa,TreeCurrID,TreeCostID,HideTree,IsMa,IsDa,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.TreeID INTO @created VALUES(@parent,@num,@dotted,@name,@type,@level,0,0,0,@currency,0,0,1,1,@user,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0); SELECT ID FROM @created;",
                    "@parent", proposal.CustomerParentID, "@num", uniqueNum, "@dotted", parentNum & "-" & suffix, "@name", GuestAccountName,
                    "@type", Convert.ToString(parent.Rows(0)("TreeType")), "@level", level, "@currency", If(currency Is Nothing, DBNull.Value, currency), "@user", repo.Actor))
                repo.Audit(cn, tx, "setup_guest_account", createdID.ToString(CultureInfo.InvariantCulture))
                tx.Commit()
            End Using
        End Using
        ' Logged only after a successful commit; accounts that are reused return earlier and write
        ' no log entry.
        repo.Log("info", "setup", "guest_account", "أُنشئ حساب «" & GuestAccountName & "» رقم " & createdID.ToString(CultureInfo.InvariantCulture), Nothing)
        Return createdID
    End Function

End Class
