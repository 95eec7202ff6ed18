' Builds SQL WHERE fragments that limit statement queries to an account subtree, a branch subtree
' and, optionally, one work order. The constructor clamps negative IDs to zero, so zero means "no
' filter". TreeConstraint adds one dbo.ViewTree subquery for each non-zero root, and
' QaidConstraint adds an equality on the work-order column. Every fragment starts with " AND ", so
' callers append it to an existing WHERE clause.
Imports System.Globalization
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaAccountStatementScope

    Public Sub New(accountID As Long, branchID As Long, workOrderID As Long, workOrderDocumentType As Long)
        _AccountID = Math.Max(0L, accountID)
        _BranchID = Math.Max(0L, branchID)
        _WorkOrderID = Math.Max(0L, workOrderID)
        _WorkOrderDocumentType = Math.Max(0L, workOrderDocumentType)
    End Sub

    Public ReadOnly Property AccountID As Long
    Public ReadOnly Property BranchID As Long
    Public ReadOnly Property WorkOrderID As Long
    Public ReadOnly Property WorkOrderDocumentType As Long

    ''' <summary>
    ''' True when at least one filter would be emitted; WorkOrderDocumentType is not counted.
    ''' </summary>
    Public ReadOnly Property HasScope As Boolean
        Get
            Return AccountID > 0 OrElse BranchID > 0 OrElse WorkOrderID > 0
        End Get
    End Property

    Public Function QaidConstraint(treeField As String, workOrderField As String) As String
        Dim result = TreeConstraint(treeField)
        If WorkOrderID > 0 Then
            result &= " AND " & SafeField(workOrderField) & "=" & WorkOrderID.ToString(CultureInfo.InvariantCulture)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Both roots apply together. With AccountID 5 and BranchID 9 the text holds two AND ... IN
    ''' subqueries, so a row must lie under both. When both IDs are zero the result is an empty
    ''' string.
    ''' </summary>
    Public Function TreeConstraint(treeField As String) As String
        Dim result = String.Empty
        If AccountID > 0 Then result &= DescendantConstraint(treeField, AccountID)
        If BranchID > 0 Then result &= DescendantConstraint(treeField, BranchID)
        Return result
    End Function

    ''' <summary>
    ''' For rootID 7 the predicate reads "scopeTree.TreeID=7 OR scopeTree.TreeID_1=7 ... OR
    ''' scopeTree.TreeID_10=7". A tree row matches if its own ID or any of those ten columns equals
    ''' the root.
    ''' </summary>
    Private Shared Function DescendantConstraint(treeField As String, rootID As Long) As String
        Dim id = rootID.ToString(CultureInfo.InvariantCulture)
        Dim predicate = "scopeTree.TreeID=" & id
        For index = 1 To 10
            predicate &= " OR scopeTree.TreeID_" & index.ToString(CultureInfo.InvariantCulture) & "=" & id
        Next
        Return " AND " & SafeField(treeField) & " IN (SELECT scopeTree.TreeID FROM dbo.ViewTree scopeTree WHERE " & predicate & ")"
    End Function

    ''' <summary>
    ''' Accepts a plain identifier or one dotted name such as t.AccID. Brackets, spaces, a second
    ''' dot or Nothing throw ArgumentException, because the name is concatenated into SQL text.
    ''' </summary>
    Private Shared Function SafeField(fieldName As String) As String
        If Regex.IsMatch(If(fieldName, String.Empty), "^[A-Za-z_][A-Za-z0-9_]*(\.[A-Za-z_][A-Za-z0-9_]*)?$") = False Then
            Throw New ArgumentException("Invalid statement field.", NameOf(fieldName))
        End If
        Return fieldName
    End Function

End Class
