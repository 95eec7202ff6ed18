' Links a customer card to a relations (CRM) party record and builds the datasets for the customer
' file view and the daily work dashboard. EnsureCrmParty returns an existing link or creates a
' party through SilaCrmService.Save and then claims it with LinkParty inside a transaction. Load
' and TodayData each open a connection through the service and run a single multi-statement batch.
' Their results are filtered by the visibility clauses the service builds from the access object,
' and extra columns or tables appear only when the cached schema checks report the optional
' schema. Result tables are named by position after filling, so the order of the SELECT statements
' is part of each method's contract.
Imports System.Data.SqlClient

Public NotInheritable Class SilaCrmCustomerFileData
    ''' <summary>
    ''' This type is never instantiated; it exposes only shared members.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Returns the relations ID for a card in one of three ways: the existing link, a newly saved
    ''' party claimed by LinkParty, or, if another record won the link first, that record's ID. The
    ''' new party is saved with ID 0 before any link is attempted.
    ''' </summary>
    Public Shared Function EnsureCrmParty(ByVal s As SilaCrmService, ByVal partyId As Long) As Long
        If s Is Nothing Then Throw New ArgumentNullException("s")
        ' Non-positive IDs are rejected before any connection is opened.
        If partyId <= 0 Then Throw New ArgumentException("حدد بطاقة العميل أولًا")
        Using cn As New SqlConnection(OBJ.SQLconn.ConnectionString)
            cn.Open()
            ' An existing link is returned as is, and nothing new is created.
            Dim o = SilaCrmService.Scalar(cn, Nothing, "SELECT ID FROM dbo.TblCrmParty WHERE PartyID=@p", "@p", partyId)
            If o IsNot Nothing AndAlso Not IsDBNull(o) Then Return CLng(o)
            ' The phone falls back from Phone2 to the first non-deleted contact phone, preferred
            ' contacts first, then the lowest IDNumber. Deleted cards return no row.
            Dim t = SilaCrmService.Table(cn, Nothing, "SELECT p.PartyName,p.Phone2,p.CustomerTreeID,COALESCE(NULLIF(p.Phone2,N''),pref.Phone) AS Phone FROM dbo.TblParty p OUTER APPLY(SELECT TOP(1) pc.Phone FROM dbo.TblPartyContact pc WHERE pc.PartyID=p.PartyID AND ISNULL(pc.Del,0)=0 AND pc.Phone IS NOT NULL AND pc.Phone<>N'' ORDER BY pc.Preferred DESC,pc.IDNumber) pref WHERE p.PartyID=@p AND ISNULL(p.Del,0)=0", "@p", partyId)
            ' A missing or deleted card yields zero rows and throws here, and so would a duplicate
            ' PartyID.
            If t.Rows.Count <> 1 Then Throw New ArgumentException("بطاقة العميل غير موجودة")
            Dim nm As String = CStr(t.Rows(0)("PartyName"))
            ' A NULL phone becomes Nothing, which skips normalization and leaves Phone out of the
            ' saved values.
            Dim ph As String = If(IsDBNull(t.Rows(0)("Phone")), Nothing, CStr(t.Rows(0)("Phone")))
            If Not String.IsNullOrEmpty(ph) Then
                Try
                    ' A phone that cannot be normalized to E.164 is dropped rather than failing
                    ' the whole link.
                    ph = VelratoWhatsAppE164.Normalize(ph)
                Catch ex As ArgumentException
                    ph = Nothing
                End Try
            End If
            ' A NULL tree becomes 0, and PartyValues then omits TreeID entirely.
            Dim tid As Long = If(IsDBNull(t.Rows(0)("CustomerTreeID")), 0, CLng(t.Rows(0)("CustomerTreeID")))
            Dim crmId As Long
            ' If saving with a tree is refused with UnauthorizedAccessException, the save is
            ' retried once without TreeID. The When tid > 0 filter lets the exception propagate
            ' when there is no tree, because a retry would send the same values.
            Try
                crmId = s.Save("Party", 0, Nothing, PartyValues(nm, ph, tid), Nothing)
            Catch ex As UnauthorizedAccessException When tid > 0
                crmId = s.Save("Party", 0, Nothing, PartyValues(nm, ph, 0), Nothing)
            End Try
            ' The connection stays open here, so LinkParty runs its transaction on it before the
            ' Using block disposes it.
            Return LinkParty(cn, crmId, partyId)
        End Using
    End Function
    ''' <summary>
    ''' Always sets Name and adds Phone and TreeID only when they carry a value. For example, ("A",
    ''' Nothing, 0) yields just {Name="A"}, while ("A", "+9665…", 12) yields all three keys.
    ''' </summary>
    Private Shared Function PartyValues(ByVal name As String, ByVal phone As String, ByVal tree As Long) As IDictionary(Of String, Object)
        ' The keys are matched case-sensitively.
        Dim v As New Dictionary(Of String, Object)(StringComparer.Ordinal) From {{"Name", name}}
        If Not String.IsNullOrEmpty(phone) Then v("Phone") = phone
        If tree > 0 Then v("TreeID") = tree
        Return v
    End Function
    ''' <summary>
    ''' Needs an open connection with no active transaction. Returns the given ID when this call
    ''' makes the link or the record is already linked to the same card. Otherwise it returns the
    ''' card's existing record after a unique-key conflict, or throws.
    ''' </summary>
    Private Shared Function LinkParty(ByVal c As SqlConnection, ByVal id As Long, ByVal partyId As Long) As Long
        Using tx As SqlTransaction = c.BeginTransaction()
            Try
                ' The update only claims a relations record whose PartyID is still NULL, so an
                ' existing link is never overwritten. Exactly one affected row means this call
                ' made the link.
                Using cm As SqlCommand = SilaCrmService.Cmd(c, tx, "UPDATE dbo.TblCrmParty SET PartyID=@p WHERE ID=@id AND PartyID IS NULL", "@p", partyId, "@id", id)
                    Dim rows As Integer = cm.ExecuteNonQuery()
                    If rows = 1 Then
                        tx.Commit()
                        Return id
                    End If
                End Using
                ' No row was updated, so the record is already linked. It succeeds only if it is
                ' linked to this same card; otherwise the call throws.
                Dim o = SilaCrmService.Scalar(c, tx, "SELECT PartyID FROM dbo.TblCrmParty WHERE ID=@id", "@id", id)
                ' The transaction is committed before the check so it is closed on both the
                ' success and the throw path; the SELECT made no changes.
                tx.Commit()
                If o IsNot Nothing AndAlso Not IsDBNull(o) AndAlso CLng(o) = partyId Then Return id
                Throw New InvalidOperationException("بطاقة العميل مرتبطة بعميل آخر في علاقات العملاء")
            Catch ex As SqlException When ex.Number = 2601 OrElse ex.Number = 2627
                tx.Rollback()
                Dim o = SilaCrmService.Scalar(c, Nothing, "SELECT ID FROM dbo.TblCrmParty WHERE PartyID=@p", "@p", partyId)
                If o IsNot Nothing AndAlso Not IsDBNull(o) Then Return CLng(o)
                Throw
            End Try
        End Using
    End Function
    ''' <summary>
    ''' Returns one dataset with the tables Header, Deals, Activities, Cases and Contacts. Header
    ''' has no row when the card is missing or deleted, and the other tables filter on the relations
    ''' ID and the card ID.
    ''' </summary>
    Public Shared Function Load(ByVal s As SilaCrmService, ByVal partyId As Long) As DataSet
        If s Is Nothing Then Throw New ArgumentNullException("s")
        If partyId <= 0 Then Throw New ArgumentException("حدد بطاقة العميل أولًا")
        ' The access object decides whether deal amounts are selected and which visibility clause
        ' each record type gets. The visits flag adds location and check-in columns.
        Using c As SqlConnection = s.OpenForCustomerFile()
            Dim a As SilaCrmAccess = s.AccessForCustomerFile(c)
            Dim visits As Boolean = SilaCrmService.VisitsSchemaCached(c, Nothing)
            ' Expects aliases r and u in the query that uses it. Owner 0 gets a fixed label, and
            ' an owner with no matching user gets a generic one. The header query uses its own
            ' copy aliased on c.
            Dim ownerExpr As String = "CASE WHEN r.OwnerUser=0 THEN N'مسؤول سيلا' ELSE COALESCE(u.UserName,N'مستخدم') END AS OwnerName"
            ' If the card has no relations record, @crm is NULL. The deal, activity and case
            ' queries then return empty tables, while the header row still comes back with a NULL
            ' CrmPartyId.
            Dim sql As String = "DECLARE @crm bigint=(SELECT ID FROM dbo.TblCrmParty WHERE PartyID=@party);" & "SELECT p.PartyName AS Name,COALESCE(NULLIF(p.Phone2,N''),pref.Phone) AS Phone,CASE WHEN c.OwnerUser=0 THEN N'مسؤول سيلا' ELSE COALESCE(u.UserName,N'مستخدم') END AS OwnerName,ISNULL(src.Name,N'غير محدد') AS SourceName,c.ID AS CrmPartyId," & If(visits, "CASE WHEN c.Lat IS NULL THEN 0 ELSE 1 END AS HasLocation,", "0 AS HasLocation,") & "(SELECT COUNT(*) FROM dbo.TblCrmDeal d WHERE d.PartyId=c.ID AND d.Archived=0 AND d.Status IN('Open','Deferred')) AS OpenDeals,(SELECT MAX(x.OccurredUtc) FROM dbo.TblCrmEvent x WHERE x.PartyId=c.ID) AS LastActivityUtc " &
                "FROM dbo.TblParty p LEFT JOIN dbo.TblCrmParty c ON c.PartyID=p.PartyID LEFT JOIN dbo.TblUser u ON u.UserNo=c.OwnerUser LEFT JOIN dbo.TblCrmLookup src ON src.ID=c.SourceId OUTER APPLY(SELECT TOP(1) pc.Phone FROM dbo.TblPartyContact pc WHERE pc.PartyID=p.PartyID AND ISNULL(pc.Del,0)=0 AND pc.Phone IS NOT NULL AND pc.Phone<>N'' ORDER BY pc.Preferred DESC,pc.IDNumber) pref WHERE p.PartyID=@party AND ISNULL(p.Del,0)=0;" & _
             "SELECT r.ID,r.Name,st.Name AS StageName,r.Status" & If(a.CanAmounts, ",r.ExpectedValue", "") & ",r.ExpectedDate," & ownerExpr & " FROM dbo.TblCrmDeal r LEFT JOIN dbo.TblCrmLookup st ON st.ID=r.StageId LEFT JOIN dbo.TblUser u ON u.UserNo=r.OwnerUser WHERE r.PartyId=@crm AND r.Archived=0 AND " & SilaCrmService.VisibilityWhereForCustomerFile("Deal", a) & " ORDER BY r.ID DESC;" & _
             "SELECT TOP(200) r.ID,r.Name,lk.Name AS ActivityTypeName,r.DueDate,r.Status,r.Result," & ownerExpr & If(visits, ",v.CheckInUtc,v.CheckOutUtc", "") & " FROM dbo.TblCrmActivity r LEFT JOIN dbo.TblCrmLookup lk ON lk.ID=r.ActivityTypeId LEFT JOIN dbo.TblUser u ON u.UserNo=r.OwnerUser " & If(visits, "LEFT JOIN dbo.TblCrmVisit v ON v.ActivityId=r.ID ", "") & "WHERE r.PartyId=@crm AND r.Archived=0 AND " & SilaCrmService.VisibilityWhereForCustomerFile("Activity", a) & " AND (r.Status='Open' OR r.ID IN(SELECT TOP(20) x.ID FROM dbo.TblCrmActivity x WHERE x.PartyId=@crm AND x.Archived=0 AND x.Status<>'Open' ORDER BY x.CompletedUtc DESC,x.ID DESC)) ORDER BY CASE WHEN r.Status='Open' THEN 0 ELSE 1 END,CASE WHEN r.Status='Open' THEN r.DueDate END ASC,CASE WHEN r.Status<>'Open' THEN r.DueDate END DESC;" & _
             "SELECT r.ID,r.Name,cat.Name AS CategoryName,r.Priority,r.Status,r.DueDate," & ownerExpr & " FROM dbo.TblCrmCase r LEFT JOIN dbo.TblCrmLookup cat ON cat.ID=r.CategoryId LEFT JOIN dbo.TblUser u ON u.UserNo=r.OwnerUser WHERE r.PartyId=@crm AND r.Archived=0 AND " & SilaCrmService.VisibilityWhereForCustomerFile("Case", a) & " ORDER BY r.ID DESC;" & _
             "SELECT pc.IDNumber AS ID,pc.ContactName AS Name,pc.ContactRole,pc.Phone,COALESCE(cc.WhatsApp,pc.WhatsApp) AS WhatsApp,cc.Consent,cc.ID AS ContactId FROM dbo.TblPartyContact pc OUTER APPLY(SELECT TOP(1) x.WhatsApp,x.Consent,x.ID FROM dbo.TblCrmContact x WHERE x.PartyContactID=pc.IDNumber AND x.Archived=0 ORDER BY x.ID) cc " & _
             "WHERE pc.PartyID=@party AND ISNULL(pc.Del,0)=0 ORDER BY pc.Preferred DESC,pc.IDNumber;"
            ' Activities keep every visible open row plus the completed ones among the 20 most
            ' recently completed, capped at 200. The TOP(20) subquery ignores visibility, so fewer
            ' than 20 completed rows may appear. ExpectedValue exists in Deals only when amounts
            ' are allowed. Contacts take WhatsApp from the earliest non-archived CRM contact when
            ' it is non-NULL, and otherwise from the card.
            Dim data As New DataSet()
            ' Only @party is bound; @crm is declared inside the batch.
            Using cm As SqlCommand = SilaCrmService.Cmd(c, Nothing, sql, "@party", partyId)
                Using da As New SqlDataAdapter(cm)
                    da.Fill(data)
                End Using
            End Using
            ' Tables are named by position, so this list must follow the order of the SELECT
            ' statements above.
            Dim names() As String = {"Header", "Deals", "Activities", "Cases", "Contacts"}
            ' The count guard names only the tables actually returned, so a short result does not
            ' raise an index error.
            For i As Integer = 0 To names.Length - 1
                If data.Tables.Count > i Then data.Tables(i).TableName = names(i)
            Next
            Return data
        End Using
    End Function
    ''' <summary>
    ''' Returns the acting user's dashboard: activities due today, overdue activities, recent new
    ''' parties, unresolved cases, deals with no next step, and, with the tasks schema, activities
    ''' the user assigned.
    ''' </summary>
    Public Shared Function TodayData(ByVal s As SilaCrmService) As DataSet
        If s Is Nothing Then Throw New ArgumentNullException("s")
        Using c As SqlConnection = s.OpenForCustomerFile()
            Dim a As SilaCrmAccess = s.AccessForCustomerFile(c)
            ' When this is false, the Priority and AssignedByName columns and the AssignedByMe
            ' table are all omitted.
            Dim tasks As Boolean = SilaCrmService.TasksSchemaCached(c, Nothing)
            Dim ownerExpr As String = "CASE WHEN r.OwnerUser=0 THEN N'مسؤول سيلا' ELSE COALESCE(u.UserName,N'مستخدم') END AS OwnerName"
            ' Shared by the Due and Overdue statements. It ends with a space so the WHERE clause
            ' can be appended directly, and it carries RowVersion.
            Dim actSelect As String = "SELECT r.ID,r.PartyId,p.Name AS PartyName,p.PartyID AS CardPartyId,r.Name,lk.Name AS ActivityTypeName,r.DueDate,r.Status," & ownerExpr & If(tasks, ",r.Priority,CASE WHEN r.AssignedBy IS NULL THEN N'' ELSE COALESCE(ab.UserName,N'مستخدم') END AS AssignedByName", "") & ",r.RowVersion FROM dbo.TblCrmActivity r JOIN dbo.TblCrmParty p ON p.ID=r.PartyId LEFT JOIN dbo.TblCrmLookup lk ON lk.ID=r.ActivityTypeId LEFT JOIN dbo.TblUser u ON u.UserNo=r.OwnerUser " & If(tasks, "LEFT JOIN dbo.TblUser ab ON ab.UserNo=r.AssignedBy ", "")
            ' The window is today's local calendar day expressed in UTC. Overdue means open and
            ' due before today starts. New leads are records created in the 7 days before today
            ' starts.
            Dim sql As String = "DECLARE @from datetime2=@localFrom;DECLARE @to datetime2=@localTo;DECLARE @week datetime2=DATEADD(day,-7,@from);" & actSelect & "WHERE r.Archived=0 AND r.Status='Open' AND r.DueDate>=@from AND r.DueDate<@to AND " & SilaCrmService.VisibilityWhereForCustomerFile("Activity", a) & " ORDER BY r.DueDate,r.ID;" & actSelect & "WHERE r.Archived=0 AND r.Status='Open' AND r.DueDate<@from AND " & SilaCrmService.VisibilityWhereForCustomerFile("Activity", a) & " ORDER BY r.DueDate,r.ID;" & _
                "SELECT r.ID,r.Name,r.Phone,ISNULL(src.Name,N'غير محدد') AS SourceName,r.CreatedUtc,r.PartyID AS CardPartyId," & ownerExpr & " FROM dbo.TblCrmParty r LEFT JOIN dbo.TblCrmLookup src ON src.ID=r.SourceId LEFT JOIN dbo.TblUser u ON u.UserNo=r.OwnerUser WHERE r.Archived=0 AND r.CreatedUtc>=@week AND " & SilaCrmService.VisibilityWhereForCustomerFile("Party", a) & " ORDER BY r.CreatedUtc DESC,r.ID;" & _
             "SELECT r.ID,r.PartyId,p.Name AS PartyName,p.PartyID AS CardPartyId,r.Name,cat.Name AS CategoryName,r.Priority,r.Status,r.DueDate," & ownerExpr & " FROM dbo.TblCrmCase r JOIN dbo.TblCrmParty p ON p.ID=r.PartyId LEFT JOIN dbo.TblCrmLookup cat ON cat.ID=r.CategoryId LEFT JOIN dbo.TblUser u ON u.UserNo=r.OwnerUser WHERE r.Archived=0 AND r.Status NOT IN('Solved','Closed') AND " & SilaCrmService.VisibilityWhereForCustomerFile("Case", a) & " ORDER BY r.DueDate,r.ID;" & _
             "SELECT r.ID,r.PartyId,p.Name AS PartyName,p.PartyID AS CardPartyId,r.Name,st.Name AS StageName,r.Status,r.ResumeDate,r.ExpectedDate," & ownerExpr & " FROM dbo.TblCrmDeal r JOIN dbo.TblCrmParty p ON p.ID=r.PartyId LEFT JOIN dbo.TblCrmLookup st ON st.ID=r.StageId LEFT JOIN dbo.TblUser u ON u.UserNo=r.OwnerUser " & _
             "WHERE r.Archived=0 AND r.Status IN('Open','Deferred') AND NOT EXISTS(SELECT 1 FROM dbo.TblCrmActivity x WHERE x.DealId=r.ID AND x.Archived=0 AND x.Status='Open') AND " & SilaCrmService.VisibilityWhereForCustomerFile("Deal", a) & " ORDER BY r.ID DESC" & If(tasks, ";SELECT r.ID,r.PartyId,p.Name AS PartyName,p.PartyID AS CardPartyId,r.Name,lk.Name AS ActivityTypeName,r.DueDate,r.Priority," & ownerExpr & ",CASE WHEN r.AcknowledgedUtc IS NULL THEN N'لا' ELSE N'نعم' END AS Acknowledged,r.RowVersion FROM dbo.TblCrmActivity r JOIN dbo.TblCrmParty p ON p.ID=r.PartyId LEFT JOIN dbo.TblCrmLookup lk ON lk.ID=r.ActivityTypeId LEFT JOIN dbo.TblUser u ON u.UserNo=r.OwnerUser " & _
                "WHERE r.Archived=0 AND r.AssignedBy=@me AND r.Status='Open' AND " & SilaCrmService.VisibilityWhereForCustomerFile("Activity", a) & " ORDER BY r.DueDate,r.ID", "")
            ' NewParties lists relations records rather than cards, so CardPartyId is NULL for
            ' unlinked ones. OpenCases excludes the Solved and Closed statuses. NoNext keeps Open
            ' or Deferred deals with no open, non-archived activity linked by DealId.
            Dim data As New DataSet()
            ' DateTime.Today is local, so ToUniversalTime shifts it by the zone offset. For
            ' example, in UTC+3 the window runs from 21:00 UTC the previous day to 21:00 UTC
            ' today.
            Using cm As SqlCommand = SilaCrmService.Cmd(c, Nothing, sql, "@localFrom", DateTime.Today.ToUniversalTime(), "@localTo", DateTime.Today.AddDays(1).ToUniversalTime(), "@me", s.ActorUserNo)
                Using da As New SqlDataAdapter(cm)
                    da.Fill(data)
                End Using
            End Using
            ' AssignedByMe exists only when the tasks schema is present, matching the optional
            ' sixth SELECT.
            Dim names() As String = If(tasks, {"Due", "Overdue", "NewParties", "OpenCases", "NoNext", "AssignedByMe"}, {"Due", "Overdue", "NewParties", "OpenCases", "NoNext"})
            ' The five-name list is used without the tasks schema, so the count guard matches the
            ' batch in both shapes.
            For i As Integer = 0 To names.Length - 1
                If data.Tables.Count > i Then data.Tables(i).TableName = names(i)
            Next
            Return data
        End Using
    End Function
End Class
