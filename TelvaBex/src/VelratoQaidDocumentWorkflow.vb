' Builds SQL text for header lookup, navigation and search over TblQaidNo, and decides how a
' loaded document may be edited or deleted. IDs go into the text through PositiveOrZero, so a
' negative argument becomes 0 and never a minus sign. CostScope, ProjectScope and
' VelratoBranchScope append optional AND clauses, and the first two return an empty string when
' their filter is off. The two public search builders share BuildSearchCore and differ only in
' whether deleted rows and deleted child lines count. The access and delete rules are pure
' functions of flags the caller loads from the header.
Imports System.Globalization

Friend Enum VelratoQaidDocumentAccessMode
    ManualEditable
    AutomaticReadOnly
    LockedReadOnly
End Enum

Friend NotInheritable Class VelratoQaidDocumentWorkflow
    Private Sub New()
    End Sub

    Public Shared Function BuildHeaderByQaidIDQuery(qaidID As Long, documentType As Long) As String
        Return "SELECT a.* FROM TblQaidNo a WHERE a.QaidID=" & PositiveOrZero(qaidID)
    End Function

    ''' <summary>
    ''' The order of checks matters. A missing type on either side locks first. A type mismatch then
    ''' gives AutomaticReadOnly before any status flag is read. Only a matching type with
    ''' DocumentWait 1, not deleted, not done and with edit rights gives ManualEditable. Example:
    ''' selected 5, persisted 7 and deleted gives AutomaticReadOnly, not LockedReadOnly.
    ''' </summary>
    Public Shared Function ResolveAccessMode(selectedDocumentType As Long, persistedDocumentType As Long, documentWait As Integer, isDeleted As Boolean, isDone As Boolean, canEditMovement As Boolean) As VelratoQaidDocumentAccessMode
        If selectedDocumentType <= 0 OrElse persistedDocumentType <= 0 Then Return VelratoQaidDocumentAccessMode.LockedReadOnly
        If persistedDocumentType <> selectedDocumentType Then Return VelratoQaidDocumentAccessMode.AutomaticReadOnly
        If isDeleted OrElse documentWait <> 1 OrElse isDone OrElse Not canEditMovement Then Return VelratoQaidDocumentAccessMode.LockedReadOnly
        Return VelratoQaidDocumentAccessMode.ManualEditable
    End Function

    ''' <summary>
    ''' Unlike ResolveAccessMode, this ignores the deleted flag and DocumentWait. It needs a
    ''' positive header ID, matching positive types, edit rights and a document that is not done.
    ''' </summary>
    Public Shared Function CanManageManualDocumentState(qaidID As Long, selectedDocumentType As Long, persistedDocumentType As Long, canEditMovement As Boolean, isDone As Boolean) As Boolean
        Return qaidID > 0 AndAlso selectedDocumentType > 0 AndAlso persistedDocumentType = selectedDocumentType AndAlso canEditMovement AndAlso Not isDone
    End Function

    Public Shared Function BuildQaidIDByDocumentQuery(documentID As Long, documentType As Long, treeCostID As Long) As String
        ' The ORDER BY puts rows whose Del is 0 or null ahead of deleted ones, then the highest
        ' QaidID. So a live header wins over deleted ones for the same document, and the newest
        ' wins among equals.
        Return "SELECT TOP(1) a.QaidID FROM TblQaidNo a WHERE a.DocumentType=" & PositiveOrZero(documentType) & " AND a.DocumentID=" & PositiveOrZero(documentID) & CostScope(treeCostID) & " ORDER BY CASE WHEN ISNULL(a.Del,0)=0 THEN 0 ELSE 1 END, a.QaidID DESC"
    End Function

    Public Shared Function BuildNavigationQuery(currentQaidID As Long, documentType As Long, saveUser As Long, ownOnly As Boolean, treeCostID As Long, moveNext As Boolean) As String
        Dim query = "SELECT TOP(1) a.QaidID FROM TblQaidNo a WHERE 1=1 AND a.DocumentType=" & PositiveOrZero(documentType)
        If ownOnly AndAlso saveUser > 0 Then query &= " AND a.SaveUser=" & saveUser
        ' Navigation passes includeDeleted True, so deleted lines can also satisfy the cost
        ' filter.
        query &= CostScope(treeCostID, True)
        query &= VelratoBranchScope.DocumentCondition("a.BranchID")
        ' With no current header (0 or less), no bound is added, so moving next lands on the
        ' lowest QaidID and moving back on the highest. Otherwise the strict comparison and the
        ' matching sort direction pick the nearest neighbour. Example: current 40, moving next,
        ' picks the smallest ID above 40.
        If currentQaidID > 0 Then query &= If(moveNext, " AND a.QaidID>", " AND a.QaidID<") & currentQaidID
        query &= If(moveNext, " ORDER BY a.QaidID", " ORDER BY a.QaidID DESC")
        Return query
    End Function

    Public Shared Function BuildSearchQuery(documentType As Long, saveUser As Long, ownOnly As Boolean, fromDate As Date?, toDate As Date?, waitOnly As Boolean, treeCostID As Long, Optional projectId As Long = 0, Optional branchId As Long = 0) As String
        Return BuildSearchCore(documentType, saveUser, ownOnly, fromDate, toDate, waitOnly, treeCostID, projectId, branchId, False)
    End Function

    Public Shared Function BuildDocumentSearchQuery(documentType As Long, saveUser As Long, ownOnly As Boolean, fromDate As Date?, toDate As Date?, waitOnly As Boolean, treeCostID As Long, Optional projectId As Long = 0, Optional branchId As Long = 0) As String
        Return BuildSearchCore(documentType, saveUser, ownOnly, fromDate, toDate, waitOnly, treeCostID, projectId, branchId, True)
    End Function

    Private Shared Function BuildSearchCore(documentType As Long, saveUser As Long, ownOnly As Boolean, fromDate As Date?, toDate As Date?, waitOnly As Boolean, treeCostID As Long, projectId As Long, branchId As Long, includeDeleted As Boolean) As String
        ' A null DocumentWait counts as 1. The label column tests Del first, so a deleted row
        ' shows the deleted label even when it is also waiting.
        Dim query = "SELECT a.DocumentID AS QaidMalyID, a.QaidID, a.DocumentNo, a.DocumentDate, a.QaidNote, ISNULL(a.DocumentWait,1) AS DocumentWait, " &
            "CASE WHEN ISNULL(a.Del,0)=1 THEN N'مستند محذوف' WHEN ISNULL(a.DocumentWait,1)=1 THEN N'غير مرحـل' ELSE N'مرحـل' END AS DocumentWait_Name, " &
            "(SELECT UserName FROM TblUser WHERE UserNo=a.SaveUser) AS UserName FROM TblQaidNo a WHERE a.DocumentType=" & PositiveOrZero(documentType) & If(includeDeleted, "", " AND ISNULL(a.Del,0)<>1")
        If ownOnly AndAlso saveUser > 0 Then query &= " AND a.SaveUser=" & saveUser
        ' The date range applies only when both ends are given, so a single bound is ignored.
        ' Dates are written yyyy-MM-dd with the invariant culture so the text does not depend on
        ' the machine's locale.
        If fromDate.HasValue AndAlso toDate.HasValue Then query &= " AND a.DocumentDate BETWEEN '" & SqlDate(fromDate.Value) & "' AND '" & SqlDate(toDate.Value) & "'"
        If waitOnly Then query &= " AND ISNULL(a.DocumentWait,1)=1"
        ' Only the document search (includeDeleted True) lets deleted lines satisfy the cost and
        ' project filters.
        query &= CostScope(treeCostID, includeDeleted)
        query &= ProjectScope(projectId, includeDeleted)
        query &= VelratoBranchScope.DocumentCondition("a.BranchID")
        query &= VelratoBranchScope.ReportFilter("a.BranchID", branchId)
        query &= " ORDER BY a.DocumentID DESC, a.QaidID DESC"
        Return query
    End Function

    ''' <summary>
    ''' Walks the exception and then its inner chain. It returns True for the cancellation exception
    ''' types, or for a message containing "cancel" in any case or the second keyword below.
    ''' Reaching Nothing at the end of the chain returns False.
    ''' </summary>
    Public Shared Function IsCancellationError(ex As Exception) As Boolean
        If ex Is Nothing Then Return False
        If TypeOf ex Is OperationCanceledException OrElse TypeOf ex Is Threading.Tasks.TaskCanceledException Then Return True
        Dim message = If(ex.Message, "")
        If message.IndexOf("cancel", StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
        If message.IndexOf("إلغاء", StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
        Return IsCancellationError(ex.InnerException)
    End Function

    Public Shared Function CanOfferDelete(qaidID As Long, isDeleted As Boolean) As Boolean
        Return qaidID > 0 AndAlso Not isDeleted
    End Function

    Private Shared Function ProjectScope(projectId As Long, Optional includeDeleted As Boolean = False) As String
        If projectId <= 0 Then Return ""
        ' Keeps only headers that have at least one TblQaid line for the project. includeDeleted
        ' decides whether deleted lines count.
        Return " AND EXISTS (SELECT 1 FROM TblQaid pb WHERE pb.QaidID=a.QaidID" & If(includeDeleted, "", " AND ISNULL(pb.Del,0)<>1") & " AND pb.ProjectID=" & projectId & ")"
    End Function

    Private Shared Function CostScope(treeCostID As Long, Optional includeDeleted As Boolean = False) As String
        If treeCostID <= 0 Then Return ""
        ' Same pattern as ProjectScope, matched on the line's TreeCostID.
        Return " AND EXISTS (SELECT 1 FROM TblQaid b WHERE b.QaidID=a.QaidID" & If(includeDeleted, "", " AND ISNULL(b.Del,0)<>1") & " AND b.TreeCostID=" & treeCostID & ")"
    End Function

    Private Shared Function SqlDate(value As Date) As String
        Return value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function PositiveOrZero(value As Long) As Long
        Return Math.Max(0, value)
    End Function
End Class
