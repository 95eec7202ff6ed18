' Decides where in the account tree a new account should go, given its name and an optional group
' hint. Resolve classifies the normalized text. Unclassified input returns at once, with no
' database access. Otherwise every visible, named, non-deleted tree row is loaded once and passed
' either to the fixed-asset resolver or to the generic one. Both resolvers fill the shared result
' and write scores onto the loaded candidate objects themselves. All text comparisons go through
' Normalize, so spelling variants of the same letters still match.
Option Strict On
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports System.Linq

''' <summary>
''' خدمة تحديد مكان إنشاء الحساب في شجرة الحسابات.
''' </summary>
Public NotInheritable Class SilaChartAccountPlacementService

    ''' <summary>
    ''' All members are shared, so no instance is ever created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' When the class is empty, only AccountClass and IsHandled are set on the returned result.
    ''' </summary>
    Public Shared Function Resolve(accountName As String, groupHint As String, logContext As SilaAiLogContext) As SilaAccountPlacementResult
        Dim result As New SilaAccountPlacementResult()
        Dim cleanName As String = CleanText(accountName)
        Dim cleanGroup As String = CleanText(groupHint)
        ' The name and the hint are joined with a space, so a term in either one can decide the
        ' class. The hint plays no other part in placement.
        Dim normalized As String = Normalize(cleanName & " " & cleanGroup)
        Dim accountClass As String = Classify(normalized)

        result.AccountClass = accountClass
        ' An empty class marks the request as unhandled and returns before any query or log event.
        result.IsHandled = accountClass <> ""

        If Not result.IsHandled Then
            Return result
        End If

        SilaAiRuntimeLogger.WriteRuntimeEvent(
            "ACCOUNT_PLACEMENT_CLASSIFIED",
            "تم تصنيف الحساب المطلوب إنشاؤه من Telegram.",
            New Dictionary(Of String, Object) From {
                {"account_name", cleanName},
                {"group_hint", cleanGroup},
                {"account_class", accountClass}
            })

        ' Loaded once per call and shared with the chosen resolver, which overwrites each scored
        ' candidate's Score.
        Dim allCandidates As List(Of SilaAccountParentInfo) = LoadCandidateParents(logContext)

        ' Only fixed_asset gets the dedicated group-aware logic. Every other class goes through
        ' ResolveGeneric.
        If String.Equals(accountClass, "fixed_asset", StringComparison.OrdinalIgnoreCase) Then
            ResolveFixedAsset(cleanName, normalized, allCandidates, result)
        Else
            ResolveGeneric(accountClass, cleanName, normalized, allCandidates, result)
        End If

        ' Written for every handled request, even when no parent was found. In that case the id is
        ' 0 and the name is empty.
        SilaAiRuntimeLogger.WriteRuntimeEvent(
            "ACCOUNT_PLACEMENT_CANDIDATES",
            "تم تقييم أماكن إنشاء الحساب في دليل الحسابات.",
            New Dictionary(Of String, Object) From {
                {"account_name", cleanName},
                {"account_class", accountClass},
                {"candidate_count", If(result.Candidates Is Nothing, 0, result.Candidates.Count)},
                {"selected_parent_id", If(result.TargetParent Is Nothing, 0, result.TargetParent.TreeId)},
                {"selected_parent_name", If(result.TargetParent Is Nothing, "", result.TargetParent.TreeName)},
                {"requires_group", result.RequiresIntermediateGroup},
                {"group_name", result.IntermediateGroupName},
                {"confidence", result.Confidence},
                {"path", result.PathPreview}
            })

        Return result
    End Function

    ''' <summary>
    ''' Makes two passes. The first finds the shallowest fixed-assets node and the shallowest assets
    ''' node. The second scores existing group nodes under the fixed-assets branch. If no group
    ''' scores well enough, it falls back to that branch and asks for an intermediate group.
    ''' </summary>
    Private Shared Sub ResolveFixedAsset(accountName As String, normalized As String, allCandidates As List(Of SilaAccountParentInfo), result As SilaAccountPlacementResult)
        Dim fixedAssetsParent As SilaAccountParentInfo = Nothing
        Dim assetsParent As SilaAccountParentInfo = Nothing

        ' The strict less-than comparison keeps the first node seen among nodes of equal level, in
        ' TreeNum order.
        For Each c In allCandidates
            If c Is Nothing OrElse c.TreeId <= 0 Then Continue For
            Dim p As String = Normalize(c.HierarchyPath & " " & c.TreeName)
            If IsCustomerOrSupplierPath(p) Then Continue For

            If ContainsAny(p, {"الاصول الثابته", "اصول ثابته", "الاصول الثابتة", "اصول ثابتة"}) Then
                If fixedAssetsParent Is Nothing OrElse c.TreeLevel < fixedAssetsParent.TreeLevel Then
                    fixedAssetsParent = c
                End If
            End If

            ' A node matched by the fixed-asset phrases also contains this shorter term, so
            ' assetsParent can end up being the same node or a shallower one.
            If ContainsAny(p, {"الاصول", "اصول"}) Then
                If assetsParent Is Nothing OrElse c.TreeLevel < assetsParent.TreeLevel Then
                    assetsParent = c
                End If
            End If
        Next

        ' Without a fixed-assets node, the fallback is the assets node with confidence 0.
        ' Candidates stays empty, and TargetParent is Nothing if neither node was found.
        If fixedAssetsParent Is Nothing Then
            result.TargetParent = assetsParent
            result.Confidence = 0D
            result.PathPreview = If(assetsParent Is Nothing, "", BuildPath(assetsParent, accountName))
            Return
        End If

        ' Vehicle-like names look for transport group names, and every other name looks for
        ' equipment-style group names.
        Dim groupTerms As String() = If(
            IsVehicle(normalized),
            New String() {"سيارات", "وسائل نقل", "معدات نقل", "مركبات", "اليات"},
            New String() {"معدات", "اثاث", "اجهزة", "اصول ثابتة"})

        Dim bestGroup As SilaAccountParentInfo = Nothing
        ' Counts every candidate dropped by any of the next three checks, whatever the reason. It
        ' is used only in the log event.
        Dim rejectedWithMovements As Integer = 0

        For Each c In allCandidates
            If c Is Nothing OrElse c.TreeId <= 0 Then Continue For
            Dim p As String = Normalize(c.HierarchyPath & " " & c.TreeName)
            Dim nm As String = Normalize(c.TreeName)

            ' An account that already has postings cannot become a parent.
            If c.HasMovement Then
                rejectedWithMovements += 1
                Continue For
            End If

            If Not IsInsideFixedAssetPath(p) Then
                rejectedWithMovements += 1
                Continue For
            End If

            If IsCustomerOrSupplierPath(p) Then
                rejectedWithMovements += 1
                Continue For
            End If

            ' Here the candidate's own name must contain a group term. A match in the path alone
            ' does not qualify it.
            If Not ContainsAny(nm, groupTerms) Then Continue For

            Dim score As Decimal = ScoreGroupCandidate(nm, p, groupTerms, c)
            c.Score = score

            ' The strict greater-than comparison keeps the earlier candidate when scores tie.
            If bestGroup Is Nothing OrElse c.Score > bestGroup.Score Then
                bestGroup = c
            End If
        Next

        ' For example, a group whose name equals a term, sitting at level 5 with no children,
        ' scores 140 - 20 = 120. That clears 90, so the account goes directly under it.
        If bestGroup IsNot Nothing AndAlso bestGroup.Score >= 90D Then
            result.TargetParent = bestGroup
            result.RequiresIntermediateGroup = False
            result.Confidence = bestGroup.Score
            result.PathPreview = BuildPath(bestGroup, accountName)
            result.Candidates.Add(bestGroup)
            Return
        End If

        ' The fallback places the account under the fixed-assets node with a fixed confidence of
        ' 95. The preview shows the group to be created between that node and the account.
        result.TargetParent = fixedAssetsParent
        result.RequiresIntermediateGroup = True
        result.IntermediateGroupName = If(IsVehicle(normalized), "سيارات", "أصول ثابتة أخرى")
        result.Confidence = 95D
        result.PathPreview = BuildPath(fixedAssetsParent, result.IntermediateGroupName & " > " & accountName)
        result.Candidates.Add(fixedAssetsParent)

        SilaAiRuntimeLogger.WriteRuntimeEvent(
            "ACCOUNT_PLACEMENT_GROUP_CREATE_REQUIRED",
            "يلزم إنشاء مجموعة وسيطة قبل إنشاء الحساب.",
            New Dictionary(Of String, Object) From {
                {"account_name", accountName},
                {"parent_tree_id", fixedAssetsParent.TreeId},
                {"parent_name", fixedAssetsParent.TreeName},
                {"group_name", result.IntermediateGroupName},
                {"rejected_candidates", rejectedWithMovements}
            })
    End Sub

    ''' <summary>
    ''' Skips accounts with postings. When the class has path terms, the candidate's path must
    ''' contain at least one of them. The highest scorer wins only if it reaches 80. Otherwise the
    ''' result keeps no parent.
    ''' </summary>
    Private Shared Sub ResolveGeneric(accountClass As String, accountName As String, normalized As String, allCandidates As List(Of SilaAccountParentInfo), result As SilaAccountPlacementResult)
        Dim terms As String() = AllowedPathTerms(accountClass)
        Dim best As SilaAccountParentInfo = Nothing

        For Each c In allCandidates
            If c Is Nothing OrElse c.TreeId <= 0 Then Continue For
            If c.HasMovement Then Continue For

            Dim p As String = Normalize(c.HierarchyPath & " " & c.TreeName)
            If terms.Length > 0 AndAlso Not ContainsAny(p, terms) Then Continue For

            c.Score = ScoreGenericCandidate(Normalize(c.TreeName), p, Normalize(accountName), terms)

            If best Is Nothing OrElse c.Score > best.Score Then
                best = c
            End If
        Next

        ' One matching term gives 50 + 20 = 70, which is below 80. A second matching term, or the
        ' account name appearing in the node name, is needed. A term that contains another term
        ' counts twice.
        If best IsNot Nothing AndAlso best.Score >= 80D Then
            result.TargetParent = best
            result.Confidence = best.Score
            result.PathPreview = BuildPath(best, accountName)
            result.Candidates.Add(best)
        End If
    End Sub

    Private Shared Function LoadCandidateParents(logContext As SilaAiLogContext) As List(Of SilaAccountParentInfo)
        ' These predicates may be the sentinel "1 = 1", meaning no delete filter applies.
        Dim treeDelPredicate As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del")
        Dim childDelPredicate As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")

        Dim childConditions As String = "child.TreeParentID=t.TreeID"
        ' The sentinel is appended only when it is a real filter, so the child check stays a
        ' simple parent-id match otherwise.
        If childDelPredicate <> "1 = 1" Then
            childConditions += " AND " & childDelPredicate
        End If

        ' Five ancestor name columns plus the node's own name are joined with " > ". Empty levels
        ' leave runs of empty separators, which NormalizePath later collapses.
        Dim pathExpression As String = "LTRIM(RTRIM(ISNULL(v.TreeName_1,N'') + N' > ' + ISNULL(v.TreeName_2,N'') + N' > ' + ISNULL(v.TreeName_3,N'') + N' > ' + ISNULL(v.TreeName_4,N'') + N' > ' + ISNULL(v.TreeName_5,N'') + N' > ' + t.TreeName))"

        ' Every account is considered, ordered by TreeNum. NOLOCK lets the query read
        ' uncommitted rows.
        ' HasMovement is set when any non-deleted TblQaid row points at the account. Hidden
        ' and unnamed accounts are excluded.
        Dim query As String = "SELECT" & vbLf &
"       t.TreeID," & vbLf &
"       t.TreeParentID," & vbLf &
"       t.TreeNum," & vbLf &
"       t.TreeName," & vbLf &
"       t.TreeType," & vbLf &
"       t.TreeLevel," & vbLf &
"       COALESCE(NULLIF(v.TreeName_5,N''), NULLIF(v.TreeName_4,N''), NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS ParentName," & vbLf &
"       " & pathExpression & " AS HierarchyPath," & vbLf &
"       CASE WHEN EXISTS (SELECT 1 FROM TblQaid q WITH (NOLOCK) WHERE q.TreeID=t.TreeID AND ISNULL(q.Del,0)<>1) THEN 1 ELSE 0 END AS HasMovement," & vbLf &
"       CASE WHEN EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE " & childConditions & ") THEN 1 ELSE 0 END AS HasChildren," & vbLf &
"       0 AS Score" & vbLf &
"FROM TblTree t WITH (NOLOCK)" & vbLf &
"LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID" & vbLf &
"WHERE " & treeDelPredicate & vbLf &
"  AND ISNULL(t.TreeName,N'')<>N''" & vbLf &
"  AND ISNULL(t.HideTree,0)<>1" & vbLf &
"ORDER BY t.TreeNum, t.TreeName"

        Dim list As New List(Of SilaAccountParentInfo)
        ' The query carries no parameters. Its text comes only from constants and the
        ' schema-derived predicates.
        Dim table As DataTable = SilaSqlExecutor.ExecuteLookup(query, New List(Of SqlClient.SqlParameter)(), logContext)

        For Each row As DataRow In table.Rows
            Dim item As SilaAccountParentInfo = ToParentInfo(row)
            ' Ids that are missing or unparseable read as 0, and such rows are dropped here.
            If item IsNot Nothing AndAlso item.TreeId > 0 Then
                list.Add(item)
            End If
        Next

        Return list
    End Function

    ''' <summary>
    ''' Missing columns and nulls become empty strings or 0. The path is normalized at load time so
    ''' that BuildPath can reuse it.
    ''' </summary>
    Private Shared Function ToParentInfo(row As DataRow) As SilaAccountParentInfo
        If row Is Nothing Then Return Nothing

        Return New SilaAccountParentInfo With {
            .TreeId = SafeRowInt(row, "TreeID"),
            .ParentTreeId = SafeRowInt(row, "TreeParentID"),
            .TreeNum = SafeRowString(row, "TreeNum"),
            .TreeName = SafeRowString(row, "TreeName"),
            .TreeType = SafeRowString(row, "TreeType"),
            .TreeLevel = SafeRowInt(row, "TreeLevel"),
            .ParentName = SafeRowString(row, "ParentName"),
            .HierarchyPath = NormalizePath(SafeRowString(row, "HierarchyPath")),
            .HasMovement = SafeRowInt(row, "HasMovement") <> 0,
            .HasChildren = SafeRowInt(row, "HasChildren") <> 0,
            .Score = SafeRowDecimal(row, "Score")
        }
    End Function

    ''' <summary>
    ''' Order matters. The first list is checked before the expense list, which shares one of
    ''' its words, so those names classify as fixed_asset. The general fixed-asset list follows
    ''' the expense list, so an expense naming an asset stays an expense, and a fixed-asset
    ''' match wins over every later class.
    ''' </summary>
    Private Shared Function Classify(normalized As String) As String
        ' A null input becomes empty. When no list matches, the empty result makes Resolve treat
        ' the request as unhandled.
        Dim n As String = If(normalized, "")

        If ContainsAny(n, {"مجمع اهلاك", "مخصص اهلاك"}) Then Return "fixed_asset"
        If ContainsAny(n, {"مصروف", "اهلاك", "كهرباء", "ايجار", "رواتب"}) Then Return "expense"
        If ContainsAny(n, {"اصل", "اصول", "سيارة", "سيارات", "مركبة", "مركبات", "معدات", "اثاث", "اجهزة"}) Then Return "fixed_asset"
        If ContainsAny(n, {"ايراد", "دخل", "مبيعات"}) Then Return "revenue"
        If ContainsAny(n, {"مورد", "دائن"}) Then Return "supplier"
        If ContainsAny(n, {"عميل", "مدين"}) Then Return "customer"
        If ContainsAny(n, {"خزينة", "مصرف", "بنك", "نقد"}) Then Return "cash"

        Return ""
    End Function

    ''' <summary>
    ''' The class is matched case-insensitively. fixed_asset or an unknown class yields an empty
    ''' array, which disables the path filter in ResolveGeneric.
    ''' </summary>
    Private Shared Function AllowedPathTerms(accountClass As String) As String()
        Select Case (accountClass & "").ToLowerInvariant()
            Case "expense"
                Return New String() {"مصروفات", "مصروف"}
            Case "revenue"
                Return New String() {"ايرادات", "ايراد", "مبيعات"}
            Case "supplier"
                Return New String() {"موردين", "مورد", "التزامات"}
            Case "customer"
                Return New String() {"عملاء", "عميل", "مدينون النشاط"}
            Case "cash"
                Return New String() {"خزائن", "خزينة", "مصارف", "مصرف", "نقدية"}
            Case Else
                Return New String() {}
        End Select
    End Function

    ''' <summary>
    ''' Starts at 60 and raises the score to the best match level: 140 for a name equal to a term,
    ''' 125 when the name contains a term, 105 when only the path does. Level and children adjust it
    ''' afterwards. For example, a name containing a term at level 3 with children scores 125 + 8 +
    ''' 6 = 139.
    ''' </summary>
    Private Shared Function ScoreGroupCandidate(name As String, path As String, terms As String(), candidate As SilaAccountParentInfo) As Decimal
        Dim score As Decimal = 60D

        For Each term In terms
            Dim t As String = Normalize(term)
            If t = "" Then Continue For
            If name = t Then score = Math.Max(score, 140D)
            If name.Contains(t) Then score = Math.Max(score, 125D)
            If path.Contains(t) Then score = Math.Max(score, 105D)
        Next

        If candidate.HasChildren Then score += 8D
        If candidate.TreeLevel <= 3 Then score += 6D
        If candidate.TreeLevel > 4 Then score -= 20D

        Return score
    End Function

    ''' <summary>
    ''' Starts at 50, adds 20 for each term found in the path and 20 more if the node name contains
    ''' the account name, then caps the total at 120. For example, two path terms give 90.
    ''' </summary>
    Private Shared Function ScoreGenericCandidate(name As String, path As String, accountName As String, terms As String()) As Decimal
        Dim score As Decimal = 50D

        For Each term In terms
            Dim t As String = Normalize(term)
            If t <> "" AndAlso path.Contains(t) Then score += 20D
        Next

        If accountName <> "" AndAlso name.Contains(accountName) Then score += 20D

        Return Math.Min(score, 120D)
    End Function

    Private Shared Function IsInsideFixedAssetPath(path As String) As Boolean
        Return ContainsAny(Normalize(path), {"الاصول الثابته", "اصول ثابته", "الاصول الثابتة", "اصول ثابتة"})
    End Function

    Private Shared Function IsCustomerOrSupplierPath(path As String) As Boolean
        Return ContainsAny(Normalize(path), {"عملاء", "عميل", "موردين", "مورد", "مدينون النشاط", "شركة"})
    End Function

    Private Shared Function IsVehicle(normalized As String) As Boolean
        Return ContainsAny(normalized & "", {"سيارة", "سيارات", "مركبة", "مركبات", "نقل"})
    End Function

    ''' <summary>
    ''' A null parent yields just the child name. A parent with no stored path falls back to "number
    ''' - name".
    ''' </summary>
    Private Shared Function BuildPath(parent As SilaAccountParentInfo, childName As String) As String
        If parent Is Nothing Then Return If(childName, "")

        Dim parentPath As String = NormalizePath(parent.HierarchyPath)
        If parentPath = "" Then
            parentPath = (parent.TreeNum & " - " & parent.TreeName).Trim()
        End If

        If childName <> "" Then
            Return parentPath & " > " & childName
        End If

        Return parentPath
    End Function

    ''' <summary>
    ''' Matching is by substring, not by whole word. Empty terms are ignored, so an empty term list
    ''' always returns False.
    ''' </summary>
    Private Shared Function ContainsAny(text As String, terms As IEnumerable(Of String)) As Boolean
        Dim n As String = Normalize(text)

        For Each t0 In terms
            Dim t As String = Normalize(t0)
            If t <> "" AndAlso n.Contains(t) Then Return True
        Next

        Return False
    End Function

    Private Shared Function CleanText(value As String) As String
        Return (value & "").Trim()
    End Function

    ''' <summary>
    ''' The text is lowercased, alef variants are folded to bare alef, and taa marbuta is folded to
    ''' heh. Both spellings of a word then compare equal in every substring check.
    ''' </summary>
    Private Shared Function Normalize(value As String) As String
        Return VelratoCanonicalTerms.NormalizeArabic(value & "").ToLowerInvariant().Replace("أ", "ا").Replace("إ", "ا").Replace("آ", "ا").Replace("ة", "ه").Trim()
    End Function

    ''' <summary>
    ''' For example, "A &gt;  &gt;  &gt; X" loops down to "A &gt; X". Separators left at either end
    ''' by empty top levels are trimmed away.
    ''' </summary>
    Private Shared Function NormalizePath(value As String) As String
        Dim s As String = (value & "").Trim()

        Do While s.Contains(" >  > ")
            s = s.Replace(" >  > ", " > ")
        Loop

        s = s.Replace(">  >", ">").Replace(" > >", " >").Trim(" "c, ">"c)
        Return s.Trim()
    End Function

    ''' <summary>
    ''' A missing column, a DBNull value, or any conversion exception all yield an empty string.
    ''' </summary>
    Private Shared Function SafeRowString(row As DataRow, columnName As String) As String
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then
                Return ""
            End If

            Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Parse failures yield 0, which LoadCandidateParents relies on to drop rows without a usable
    ''' id.
    ''' </summary>
    Private Shared Function SafeRowInt(row As DataRow, columnName As String) As Integer
        Dim v As Integer = 0
        Integer.TryParse(SafeRowString(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, v)
        Return v
    End Function

    ''' <summary>
    ''' The query always returns 0 for Score, so this only seeds the value before scoring overwrites
    ''' it.
    ''' </summary>
    Private Shared Function SafeRowDecimal(row As DataRow, columnName As String) As Decimal
        Dim v As Decimal = 0D
        Decimal.TryParse(SafeRowString(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, v)
        Return v
    End Function

End Class
