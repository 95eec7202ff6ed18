' Builds an in-memory index of the non-deleted chart-of-accounts rows, resolves account text typed
' by a user against it, and inserts accounts for accepted proposals. Load reads TblTree once into
' maps by id, by number form, by exact name key and by tolerant name key, plus an optional map of
' control accounts to their party type. Resolve, FindNumber, IsUnder, InferParent and
' CanKeepNumber only read those maps, and a number is always tried before any name. Add is private
' and only Load calls it, so an instance never sees accounts inserted after it was loaded.
' CreateAccounts takes the numbering lock, loads a fresh lookup inside the host's transaction, and
' returns a map from proposal key to new TreeID.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' الحسابات الشجرية: بحث الحساب بالرقم أوّلاً (مع اسم مخصّص لحالة
''' رقم-برقم اسم)، حل قسم الحساب الرئيسي من نوع الحساب، ومقترح المطابقة
''' بالتشابه. منطق صِرف؛ الفحوص القاعدية (الحساب التحكّمي) من
''' <see cref="SilaSubLedgerControlService"/> عند الانتشار من المضيف.
''' </summary>
Public NotInheritable Class VelratoImportAccountLookup

    ''' <summary>
    ''' TreeID to row; it backs Accounts, ChildrenOf and every walk up the parent chain.
    ''' </summary>
    Private ReadOnly _byID As New Dictionary(Of Long, VelratoImportAccountInfo)()
    ''' <summary>
    ''' Each number form maps to the first row that produced it, because Add never overwrites a key.
    ''' The comparer ignores case, so numbers containing letters match in any case.
    ''' </summary>
    Private ReadOnly _byNumber As New Dictionary(Of String, VelratoImportAccountInfo)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Exact name key to every account carrying that name, in load order. Resolve reads a bucket
    ''' with more than one entry as an ambiguous name.
    ''' </summary>
    Private ReadOnly _byName As New Dictionary(Of String, List(Of VelratoImportAccountInfo))(StringComparer.Ordinal)
    ''' <summary>
    ''' Same bucketing under the tolerant key, used only after exact matching finds nothing.
    ''' </summary>
    Private ReadOnly _byTolerant As New Dictionary(Of String, List(Of VelratoImportAccountInfo))(StringComparer.Ordinal)
    ''' <summary>
    ''' TreeID to party type. It stays empty when the control table or the UseSubLedger column is
    ''' absent, or when the setting is off.
    ''' </summary>
    Private ReadOnly _controls As New Dictionary(Of Long, String)()

    ''' <summary>
    ''' Private, so an instance can only come from Load.
    ''' </summary>
    Private Sub New()
    End Sub

    Public ReadOnly Property Accounts As IEnumerable(Of VelratoImportAccountInfo)
        Get
            Return _byID.Values
        End Get
    End Property

    ''' <summary>يحمّل دليل الحسابات للاختيار وحل المطابقة.</summary>
    Public Shared Function Load(connection As SqlConnection, transaction As SqlTransaction) As VelratoImportAccountLookup
        Dim lookup As New VelratoImportAccountLookup()

        ' ISNULL defaults: no parent gives 0, IsMa and IsDa default to true, and HideTree defaults
        ' to false. The last column is 1 only when no row names this row as its parent; deleted
        ' children are not filtered out of that test.
        Using cmd As New SqlCommand(
            "SELECT t.TreeID,ISNULL(t.TreeParentID,0),ISNULL(CONVERT(nvarchar(100),t.TreeNum),N''),ISNULL(CONVERT(nvarchar(200),t.TreeNumDoted),N''),ISNULL(t.TreeName,N''),ISNULL(t.TreeLevel,0),ISNULL(t.TreeType,N''),ISNULL(t.IsMa,1),ISNULL(t.IsDa,1),ISNULL(t.HideTree,0),CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree c WHERE c.TreeParentID=t.TreeID) THEN 0 ELSE 1 END FROM dbo.TblTree t WHERE ISNULL(t.Del,0)<>1", connection, transaction)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    ' The name is cleaned here with the same Clean that Resolve applies to typed
                    ' text, so both sides compare alike.
                    lookup.Add(New VelratoImportAccountInfo With {
                        .TreeID = Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture),
                        .TreeParentID = Convert.ToInt64(reader.GetValue(1), CultureInfo.InvariantCulture),
                        .TreeNum = Convert.ToString(reader.GetValue(2), CultureInfo.InvariantCulture).Trim(),
                        .TreeNumDoted = Convert.ToString(reader.GetValue(3), CultureInfo.InvariantCulture).Trim(),
                        .TreeName = SilaImportTextNormalizer.Clean(Convert.ToString(reader.GetValue(4), CultureInfo.InvariantCulture)),
                        .TreeLevel = Convert.ToInt64(reader.GetValue(5), CultureInfo.InvariantCulture),
                        .TreeType = Convert.ToString(reader.GetValue(6), CultureInfo.InvariantCulture),
                        .IsMa = Convert.ToInt64(reader.GetValue(7), CultureInfo.InvariantCulture) <> 0,
                        .IsDa = Convert.ToInt64(reader.GetValue(8), CultureInfo.InvariantCulture) <> 0,
                        .Hidden = Convert.ToInt64(reader.GetValue(9), CultureInfo.InvariantCulture) <> 0,
                        .IsLeaf = (Convert.ToInt32(reader.GetValue(10), CultureInfo.InvariantCulture) = 1)
                    })
                End While
            End Using
        End Using

        ' حسابات تحكّمية نشطة (قائمة جاهزة للاختيار). الجدول اختياري.
        Using ccmd As New SqlCommand(
            "IF OBJECT_ID(N'dbo.TblSubLedgerControl',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting',N'UseSubLedger') IS NOT NULL EXEC(N'SELECT c.TreeID,ISNULL(c.PartyType,N'''') FROM dbo.TblSubLedgerControl c WHERE EXISTS(SELECT 1 FROM dbo.TblProgSetting p WHERE ISNULL(p.ProgGroupNo,0)=0 AND ISNULL(p.UseSubLedger,0)<>0)')", connection, transaction)
            ' When the table or column is missing, the IF skips the EXEC and no result set comes
            ' back, so the FieldCount test below stops any read.
            Using creader = ccmd.ExecuteReader()
                If creader.FieldCount > 0 Then
                    While creader.Read()
                        ' Indexer assignment: if a TreeID repeats, the last party type is kept and
                        ' no duplicate-key error is raised.
                        lookup._controls(Convert.ToInt64(creader.GetValue(0), CultureInfo.InvariantCulture)) =
                            Convert.ToString(creader.GetValue(1), CultureInfo.InvariantCulture)
                    End While
                End If
            End Using
        End Using

        Return lookup
    End Function

    Private Sub Add(info As VelratoImportAccountInfo)
        _byID(info.TreeID) = info

        ' Both the plain and the dotted number are indexed. For example, TreeNum "0012" adds the
        ' keys "0012" and "12".
        For Each key In NumberKeys(info.TreeNum).Concat(NumberKeys(info.TreeNumDoted))
            ' When two accounts collide on a number form, the first row read keeps it. The query
            ' has no ORDER BY, so the winner follows the order rows come back in.
            If Not _byNumber.ContainsKey(key) Then _byNumber(key) = info
        Next

        AddTo(_byName, SilaImportTextNormalizer.KeyOf(info.TreeName), info)
        AddTo(_byTolerant, SilaImportTextNormalizer.TolerantKey(info.TreeName), info)
    End Sub

    Private Shared Sub AddTo(map As Dictionary(Of String, List(Of VelratoImportAccountInfo)),
                             key As String, info As VelratoImportAccountInfo)
        ' Empty keys are dropped, so an account whose name cleans to nothing can only be found by
        ' number or id.
        If key = "" Then Return
        Dim bucket As List(Of VelratoImportAccountInfo) = Nothing
        If Not map.TryGetValue(key, bucket) Then
            bucket = New List(Of VelratoImportAccountInfo)()
            map.Add(key, bucket)
        End If
        bucket.Add(info)
    End Sub

    ' صيغتا الرقم: كما في الدليل، وبلا أصفار بادئة (الإدخال يُلبّدها
    ' لعدد خانات الحساب الأب).
    Private Shared Function NumberKeys(number As String) As List(Of String)
        Dim keys As New List(Of String)()
        Dim key As String = VelratoImportValueParser.NormalizeDigits(SilaImportTextNormalizer.Clean(number))
        ' A blank number yields no keys; FindNumber then returns Nothing and Add indexes nothing.
        If key = "" Then Return keys
        keys.Add(key)
        ' Only all-digit keys get a second form without leading zeros; "1-2" keeps one form. "000"
        ' strips to "" and keeps only itself, while "0105" yields "0105" and "105".
        If key.All(Function(ch) Char.IsDigit(ch)) Then
            Dim bare = key.TrimStart("0"c)
            If bare <> "" AndAlso Not String.Equals(bare, key) Then keys.Add(bare)
        End If
        Return keys
    End Function

    Public Function ById(treeID As Long) As VelratoImportAccountInfo
        Dim info As VelratoImportAccountInfo = Nothing
        _byID.TryGetValue(treeID, info)
        Return info
    End Function

    ''' <summary>بحث مباشر بالرقم (مع احتمال دخول الرقم مُلبَّداً).</summary>
    Public Function FindNumber(number As String) As VelratoImportAccountInfo
        ' The exact form is tried before the stripped one, so "0105" prefers an account stored as
        ' "0105" over one stored as "105".
        For Each key In NumberKeys(number)
            Dim info As VelratoImportAccountInfo = Nothing
            If _byNumber.TryGetValue(key, info) Then Return info
        Next
        Return Nothing
    End Function

    ''' <summary>أبناء الحساب المباشرون (اختيار الأب بالقائمة).</summary>
    Public Function ChildrenOf(parentID As Long) As IEnumerable(Of VelratoImportAccountInfo)
        Return _byID.Values.Where(Function(a) a.TreeParentID = parentID)
    End Function

    Public Function IsControl(treeID As Long, ByRef partyType As String) As Boolean
        ' True only for TreeIDs read from the control table; partyType then carries the stored
        ' type.
        partyType = ""
        Return _controls.TryGetValue(treeID, partyType)
    End Function

    ''' <summary>
    ''' Text counts as a number when its first character is a digit and it holds only digits, dashes
    ''' and dots. "1-02.3" passes; "-5" and "A12" do not.
    ''' </summary>
    Private Shared Function LooksLikeNumber(text As String) As Boolean
        Dim digits As String = VelratoImportValueParser.NormalizeDigits(text)
        If digits = "" OrElse Not Char.IsDigit(digits(0)) Then Return False
        Return digits.All(Function(ch) Char.IsDigit(ch) OrElse ch = "-"c OrElse ch = "."c)
    End Function

    ''' <summary>
    ''' Names match when either their exact keys or their tolerant keys are equal.
    ''' </summary>
    Private Shared Function SameName(stored As String, typed As String) As Boolean
        Return String.Equals(SilaImportTextNormalizer.KeyOf(stored),
                             SilaImportTextNormalizer.KeyOf(typed)) _
            OrElse String.Equals(SilaImportTextNormalizer.TolerantKey(stored),
                                 SilaImportTextNormalizer.TolerantKey(typed))
    End Function

    ''' <summary>هل الحساب ابنٌ (مباشر أو غير مباشر) للحساب المحدد؟</summary>
    Public Function IsUnder(account As VelratoImportAccountInfo, ancestorID As Long) As Boolean
        ' Root accounts were loaded with parent 0, so a non-positive ancestor can never match.
        If account Is Nothing OrElse ancestorID <= 0 Then Return False
        Dim current As VelratoImportAccountInfo = account
        Dim guard As Integer = 0
        ' Checks the account itself and at most 24 ancestors, so a cycle in parent links still
        ' ends. An ancestor further up returns False.
        Do While current IsNot Nothing AndAlso guard < 25
            If current.TreeID = ancestorID Then Return True
            ' ById(0) returns Nothing, which ends the walk above a root.
            current = ById(current.TreeParentID)
            guard += 1
        Loop
        Return False
    End Function

    ''' <summary>
    ''' حل نصّ الحساب: «رقم - اسم» أوّلاً بالرقم ثم بالاسم. <paramref
    ''' name="nameText"/> مصدرٌ مستقلٌّ للاسم لحالة (رقم | رقم | اسم | اسم).
    ''' <paramref name="scopeID"/> = 0 لبحث شجري عامّ، أو قسم الحساب الرئيسي
    ''' لحالة السطور والتسميات (الأسماء المتطابقة مع حسابين فأكثر خارج القسم
    ''' غير مقبولة). المطابقة المرنة (همزات/ياءات/مسافات) تُقبل لحساب فريد
    ''' في القسم ويُنبَّه إليها. لا يفترض وجود حساب: IsLeaf إشارةٌ لا شرط.
    ''' </summary>
    Public Function Resolve(text As String, Optional nameText As String = "",
                            Optional scopeID As Long = 0) As VelratoImportAccountResolution
        Dim result As New VelratoImportAccountResolution()

        Dim clean As String = SilaImportTextNormalizer.Clean(text)
        ' مصدر الاسم المستقل: وصفٌ حرّ لا يُعترض عليه، ولا يحلّ مقام رقم
        ' معلومٍ غير مطابق للاسم.
        Dim extra As String = SilaImportTextNormalizer.Clean(nameText)

        Dim num As String = ""
        Dim nm As String = ""
        ' Text that does not split into a number and a name becomes entirely a number or entirely
        ' a name. "1201" gives a number; "Cash" gives a name.
        If Not SilaImportTextNormalizer.SplitNumberAndName(clean, num, nm) Then
            If LooksLikeNumber(clean) Then
                num = VelratoImportValueParser.NormalizeDigits(clean)
            Else
                nm = clean
            End If
        End If
        ' nameText only fills a part that is still empty; it never replaces the number or name
        ' taken from text. With text "1201" and nameText "Cash", num is "1201" and nm is "Cash".
        If extra <> "" Then
            Dim en As String = ""
            Dim em As String = ""
            If SilaImportTextNormalizer.SplitNumberAndName(extra, en, em) Then
                If num = "" Then num = en
                If nm = "" Then nm = em
            ElseIf nm = "" Then
                nm = extra
            End If
        End If

        ' Recorded before any lookup, so the caller sees what was parsed even when resolution
        ' fails.
        result.TypedNumber = num
        result.TypedName = nm

        If num = "" AndAlso nm = "" Then
            result.ErrorMessage = "حدد الحساب برقمه أو اسمه."
            Return result
        End If

        ' --- الرقم أوّلاً ---
        If num <> "" Then
            Dim byNumber As VelratoImportAccountInfo = FindNumber(num)
            If byNumber IsNot Nothing Then
                ' A found number decides the outcome. A different name leaves Account empty and
                ' sets an error plus a suggestion of the numbered account.
                If nm <> "" AndAlso Not SameName(byNumber.TreeName, nm) Then
                    ' رقم موجود باسم مختلف: الرقم أقوى، مع تنبيه.
                    result.ErrorMessage =
                        "رقم الحساب " + num + " مسجل باسم «" + byNumber.TreeName + "»."
                    result.Suggestion = byNumber.Display
                Else
                    result.Account = byNumber
                End If
                Return result
            End If

            ' رقم-برقم اسم جديد: حالات مؤهَّلة لطلب اسم مخصّص.
            If nm = "" Then
                result.ErrorMessage = "رقم الحساب " + num + " غير موجود في الدليل."
            Else
                Dim existing As List(Of VelratoImportAccountInfo) = ByExactName(nm)
                If existing.Count = 1 Then
                    result.ErrorMessage =
                        "رقم الحساب " + num + " غير موجود، والاسم «" + existing(0).TreeName +
                        "» مسجل برقم " + existing(0).TreeNum + "."
                    result.Suggestion = existing(0).Display
                End If
            End If
            Return result
        End If

        ' رقم غير معروف وإدخال لا يقبل التصحيح: رقمٌ صريحٌ غير موجود لا
        ' يُفسَّر بهدوء أبداً — لا بدقيق ولا بتقريب.

        ' --- الأسماء: دقيقة، ثم مرنة، ثم فورية ---
        Dim nameMatches As List(Of VelratoImportAccountInfo) = ByExactName(nm)

        ' تقييد بقسم الحساب الرئيسي لحالة السطور والتسميات.
        If scopeID > 0 Then
            ' Inside a scope, a single descendant with the name is accepted even when accounts
            ' elsewhere share it.
            Dim scoped As List(Of VelratoImportAccountInfo) =
                nameMatches.Where(Function(a) IsUnder(a, scopeID)).ToList()
            If scoped.Count = 1 Then
                result.Account = scoped(0)
                Return result
            ElseIf scoped.Count > 1 Then
                ' Several descendants match: a single leaf among them wins. Otherwise the scoped
                ' list falls through to the ambiguity error below.
                Dim scopedLeaves = scoped.Where(Function(a) a.IsLeaf).ToList()
                If scopedLeaves.Count = 1 Then
                    result.Account = scopedLeaves(0)
                    Return result
                End If
                nameMatches = scoped
            Else
                ' No exact match in scope: a tolerant match is accepted only when exactly one lies
                ' under the scope, and it is flagged as Tolerant.
                Dim tol As List(Of VelratoImportAccountInfo) = Nothing
                If _byTolerant.TryGetValue(SilaImportTextNormalizer.TolerantKey(nm), tol) Then
                    Dim scopedTol = tol.Where(Function(a) IsUnder(a, scopeID)).ToList()
                    If scopedTol.Count = 1 Then
                        result.Account = scopedTol(0)
                        result.Tolerant = True
                        Return result
                    End If
                End If
                ' لا مطابقة داخل القسم: مقترح إن وُجد خارجه.
                Dim outside = nameMatches.FirstOrDefault()
                If outside IsNot Nothing Then result.Suggestion = outside.Display
                ' غياب حسابٍ تحت القسم بهذا الاسم: مقترحٌ من أبناء القسم
                ' المباشرين إن وُجد اسمٌ قريب.
                Dim candidates = SilaImportSimilarity.Suggest(nm,
                    _byID.Values.Where(Function(a) a.TreeParentID = scopeID).Select(Function(a) a.TreeName), 1)
                If candidates.Count > 0 Then
                    Dim asIs = ByExactName(candidates(0)).FirstOrDefault(Function(a) IsUnder(a, scopeID))
                    If asIs IsNot Nothing Then result.Suggestion = asIs.Display
                End If
                ' The scoped path ends here and never reaches the unscoped tolerant or similarity
                ' steps.
                Return result
            End If
        End If

        If nameMatches.Count = 1 Then
            result.Account = nameMatches(0)
            Return result
        ElseIf nameMatches.Count > 1 Then
            result.ErrorMessage = "أكثر من حساب باسم «" + nm + "»؛ اكتب رقم الحساب أو الحساب الرئيسي."
            ' True sorts before False, so a leaf is suggested whenever one shares the name. Ties
            ' keep bucket order because LINQ ordering is stable.
            result.Suggestion = nameMatches.OrderByDescending(Function(a) a.IsLeaf).First().Display
            Return result
        End If

        Dim tolerantMatches As List(Of VelratoImportAccountInfo) = Nothing
        ' Unscoped tolerant matching is accepted only when the tolerant key points to one account.
        If _byTolerant.TryGetValue(SilaImportTextNormalizer.TolerantKey(nm), tolerantMatches) AndAlso tolerantMatches.Count = 1 Then
            result.Account = tolerantMatches(0)
            result.Tolerant = True
            Return result
        End If

        ' لا حساب بهذا الاسم وخارج أيّ قسم: مقترح المطابقة.
        Dim suggestions = SilaImportSimilarity.Suggest(nm,
            _byName.Values.SelectMany(Function(bucket) bucket).Select(Function(a) a.TreeName), 1)
        If suggestions.Count > 0 Then
            Dim named = ByExactName(suggestions(0))
            If named.Count >= 1 Then
                result.Suggestion = named.OrderByDescending(Function(a) a.IsLeaf).First().Display
            End If
        End If
        ' Reaching here sets no ErrorMessage, so a failed search returns at most a Suggestion.
        Return result
    End Function

    Private Function ByExactName(name As String) As List(Of VelratoImportAccountInfo)
        Dim bucket As List(Of VelratoImportAccountInfo) = Nothing
        If _byName.TryGetValue(SilaImportTextNormalizer.KeyOf(name), bucket) Then Return bucket
        Return New List(Of VelratoImportAccountInfo)()
    End Function

    ''' <summary>
    ''' الحساب الرئيسي المستنتج من رقم كتبه المستخدم: أطول بادئة تطابق
    ''' رقم حساب مسجل (بلا تغيير بنية شجرية). لا إسناد رقم، فلا ضمّ فجوات
    ''' ولا تعديل رُتَب.
    ''' </summary>
    Public Function InferParent(typedNumber As String) As VelratoImportAccountInfo
        ' Only TreeNum values are offered as candidate prefixes; dotted numbers are not.
        Dim number As String = VelratoImportValueParser.NormalizeDigits(SilaImportTextNormalizer.Clean(typedNumber))
        If number = "" Then Return Nothing
        Dim parentNumber As String = SilaTreeNumbering.LongestPrefixParent(number, _byID.Values.Select(Function(a) a.TreeNum))
        If parentNumber = "" Then Return Nothing
        ' The prefix found is mapped back to its account through the same number keys; an empty
        ' prefix returns Nothing.
        Return FindNumber(parentNumber)
    End Function

    ''' <summary>هل يصمد الرقم المكتوب فعلاً (نظامياً وغير مشغول)؟</summary>
    Public Function CanKeepNumber(typedNumber As String, parent As VelratoImportAccountInfo) As Boolean
        Dim number As String = VelratoImportValueParser.NormalizeDigits(SilaImportTextNormalizer.Clean(typedNumber))
        If number = "" OrElse Not number.All(Function(ch) Char.IsDigit(ch)) _
            OrElse number.TrimStart("0"c) = "" Then Return False
        Dim parentNumber As String = If(parent Is Nothing, "", parent.TreeNum)
        If parentNumber <> "" Then
            ' يجب أن يكون الرقم تحت رقم الحساب الرئيسي، وإلّا فهو نسخٌ أعمى
            ' لرقم المصدر يطمس الحساب الرئيسي المعتمد.
            If Not number.StartsWith(parentNumber, StringComparison.Ordinal) OrElse
               number.Length <= parentNumber.Length Then Return False
        End If
        ' FindNumber checks both forms against the loaded index. "0105" is refused when "105"
        ' exists, and "105" is refused when "0105" exists.
        Return FindNumber(number) Is Nothing
    End Function

    Public Function PermissionFor(parentID As Long, context As VelratoImportHostContext) As String
        Dim partyType As String = ""
        ' A control account takes its permission from its party type before any type-root walk.
        If IsControl(parentID, partyType) Then Return SilaSubLedgerControlService.PartyTypePermission(partyType)
        Dim current = ById(parentID)
        Dim guard As Integer = 0
        ' The first account up the chain from parentID, itself included, that appears in
        ' AccountTypeRoots gives the permission. A missing context, no match, or 20 steps without
        ' a hit fall back to "BarTree".
        Do While current IsNot Nothing AndAlso guard < 20
            Dim value As String = Nothing
            If context IsNot Nothing AndAlso context.AccountTypeRoots IsNot Nothing AndAlso
               context.AccountTypeRoots.TryGetValue(current.TreeID, value) Then Return value
            current = ById(current.TreeParentID)
            guard += 1
        Loop
        Return "BarTree"
    End Function

    Public Shared Function CanCreate(permission As String, context As VelratoImportHostContext) As Boolean
        ' No context or creation switched off refuses. Without a per-type delegate, any permission
        ' is allowed.
        If context Is Nothing OrElse Not context.CanCreateAccounts Then Return False
        Return If(context.CanCreateAccountType Is Nothing, True, context.CanCreateAccountType(permission))
    End Function

    ' مفتاح الاقتراح: الأب + الاسم منقّى (يتجاهل رقم الحساب المنسوخ).
    Public Shared Function ProposalKey(parentID As Long, name As String) As String
        ' The key leaves out the number, so the same name proposed twice under one parent
        ' collapses to one key. Parent 15 with "Cash" gives "A|15|" plus the name key.
        Return "A|" + parentID.ToString(CultureInfo.InvariantCulture) + "|" + SilaImportTextNormalizer.KeyOf(name)
    End Function

    ''' <summary>هل يصلح الحساب الرئيسي أباً لحساب جديد؟ يعيد نصّ المشكلة أو "".</summary>
    Public Shared Function ParentProblem(connection As SqlConnection, transaction As SqlTransaction, parentID As Long) As String
        Return VelratoTreeImportProfile.CheckParentById(connection, transaction, parentID)
    End Function

    ''' <summary>
    ''' إنشاء الحسابات المقترَحة داخل معاملة المُضيف. الرقم المكتوب فعلاً
    ''' يصمد إن صَدَق (نظامياً وغير مشغولٍ) وإلّا يُوَلَّد تلقائياً بصيغة
    ''' الشجرة (خانات الأب + تسلسل). المفتاح المكرّر لا يُنشأ مرتين.
    ''' تعود خريطة (مفتاح الاقتراح ← رقم الحساب المُنشأ).
    ''' </summary>
    Public Shared Function CreateAccounts(connection As SqlConnection, transaction As SqlTransaction,
                                          proposals As IEnumerable(Of VelratoImportAccountProposal),
                                          context As VelratoImportHostContext) As Dictionary(Of String, Long)
        Dim created As New Dictionary(Of String, Long)(StringComparer.Ordinal)
        ' Null proposals are dropped, and an empty list returns before any lock or query.
        Dim list As List(Of VelratoImportAccountProposal) = proposals.Where(Function(p) p IsNot Nothing).ToList()
        If list.Count = 0 Then Return created

        ' The lock is taken before the fresh Load, so the index and every number check below are
        ' read while it is held.
        VelratoTreeImportProfile.AcquireNumberingLock(connection, transaction)

        ' This snapshot is not updated after inserts. Later proposals in the loop are protected
        ' only by the NumberExists checks against the database.
        Dim lookup As VelratoImportAccountLookup = Load(connection, transaction)
        Dim existing As HashSet(Of String) = VelratoTreeImportProfile.ExistingColumns(connection, transaction)

        For Each proposal In list
            ' A repeated key is skipped, so the first proposal's parent and name are the ones
            ' created.
            If created.ContainsKey(proposal.Key) Then Continue For
            Dim parent As VelratoImportAccountInfo = lookup.ById(proposal.ParentID)
            ' Failures throw without undoing anything; earlier inserts remain in the host's
            ' transaction.
            If parent Is Nothing Then Throw New InvalidOperationException("الحساب الرئيسي للحساب «" + proposal.Name + "» غير موجود.")
            Dim problem As String = ParentProblem(connection, transaction, parent.TreeID)
            If problem <> "" Then Throw New InvalidOperationException(problem + " (" + parent.Display + ")")

            Dim number As SilaTreeNumbering.Result
            Dim typedNum As String = VelratoImportValueParser.NormalizeDigits(SilaImportTextNormalizer.Clean(proposal.TypedNumber))
            ' A typed number is kept only if it passes CanKeepNumber against the snapshot and is
            ' absent from the database. The database check catches numbers inserted earlier in
            ' this loop.
            If typedNum <> "" AndAlso lookup.CanKeepNumber(typedNum, parent) AndAlso
               Not VelratoTreeImportProfile.NumberExists(connection, transaction, typedNum) Then
                ' The dotted form is the parent number, a dash, then the remaining digits: parent
                ' "12" with typed "1205" gives "12-05". With an empty parent number it equals the
                ' typed number.
                number = New SilaTreeNumbering.Result() With {
                    .TreeNum = typedNum,
                    .TreeNumDoted = If(parent.TreeNum = "", typedNum, parent.TreeNum + "-" + typedNum.Substring(parent.TreeNum.Length))
                }
            Else
                ' Otherwise a number is generated from the parent in the host's numbering mode.
                number = VelratoTreeImportProfile.NextNumberFor(connection, transaction, parent.TreeID, parent.TreeNum, context.TreeNumberingMode)
            End If
            ' Both branches are checked again just before insert, covering generated numbers too.
            If Not VelratoTreeImportProfile.IsValidNumber(number.TreeNum) OrElse VelratoTreeImportProfile.NumberExists(connection, transaction, number.TreeNum) Then Throw New InvalidOperationException("رقم حساب غير صالح أو مكرر: " + number.TreeNum)
            ' The new account sits one level below its parent and inherits the parent's TreeType.
            Dim treeID As Long = VelratoTreeImportProfile.InsertAccountCore(connection, transaction, existing, parent.TreeID, parent.TreeLevel + 1, number, proposal.Name, parent.TreeType, context.SysCurrID, context.SaveUser, Nothing, 0L)
            If treeID <= 0 Then Throw New InvalidOperationException("لم يرجع رقم الحساب الجديد «" + proposal.Name + "».")
            ' Add cannot hit a duplicate key here, because repeated keys were skipped at the top
            ' of the loop.
            created.Add(proposal.Key, treeID)
        Next

        Return created
    End Function

End Class
