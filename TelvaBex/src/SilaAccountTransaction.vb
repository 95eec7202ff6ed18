' Pure, THE-authority data contract for an account-rooted financial
' transaction.
Friend NotInheritable Class SilaAccountTxnRights
    ' Document kinds (saTBLSheet.Sheet_Kind values) the caller may post.
    Public ReadOnly Property ReceiptKinds As New HashSet(Of Integer)
    Public Property CanJournal As Boolean
    Public Property OwnCashOnly As Boolean
    Public ReadOnly Property OwnCashIds As New HashSet(Of Long)
    Public Property SeeHiddenAccounts As Boolean
    Public Property SkipAccountNature As Boolean
    Public Property SkipMaxBalance As Boolean
    Public Property CurrencyLicensed As Boolean
    Public Property CanManageCategories As Boolean

    ' Convenience factory, every right granted, for callers with unrestricted user.
    Public Shared Function AllowAll() As SilaAccountTxnRights
        ' OwnCashOnly stays False and OwnCashIds empty, so no cash-box restriction applies.
        Dim rights As New SilaAccountTxnRights With {
            .CanJournal = True,
            .SeeHiddenAccounts = True,
            .SkipAccountNature = True,
            .SkipMaxBalance = True,
            .CurrencyLicensed = True,
            .CanManageCategories = True
        }
        ' These are the same three kinds that FromCurrentSession checks.
        For Each k As Integer In {8, 9, 12}
            rights.ReceiptKinds.Add(k)
        Next
        Return rights
    End Function

    ' Build the rights bag from the CURRENTLY LOGGED-IN user (Sila globals).
    Public Shared Function FromCurrentSession() As SilaAccountTxnRights
        Dim rights As New SilaAccountTxnRights()
        ' A user id that converts to 0 is treated as the super user and bypasses the approve,
        ' journal and category checks below.
        Dim isSuper As Boolean = (CLng(OBJ.ToDec(User, Nothing)) = 0)
        For Each kind As Integer In {8, 9, 12}
            ' Create is always required. Approve is also required unless the user is super.
            ' For example, kind 9 with Create but without Approve is left out for a normal
            ' user.
            If SilaPermissionEvaluator.CanExecuteReceipt(kind, "Create", True) Then
                If isSuper OrElse SilaPermissionEvaluator.CanExecuteReceipt(kind, "Approve", False) Then
                    rights.ReceiptKinds.Add(kind)
                End If
            End If
        Next
        rights.CanJournal = isSuper OrElse SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "Create", True)
        ' With no user row, these three flags are granted; otherwise a missing or zero column
        ' denies them.
        rights.SeeHiddenAccounts = (UserDr Is Nothing) OrElse SafeUserFlag("ShowHideTree")
        rights.SkipAccountNature = (UserDr Is Nothing) OrElse SafeUserFlag("AllowSkipTreeNature")
        rights.SkipMaxBalance = (UserDr Is Nothing) OrElse SafeUserFlag("SkipMaxMelsavel")
        ' Verify the restriction AND fetch the assigned CASHY(ies).
        rights.OwnCashOnly = IsUserKhazenaSearchRestricted("AllowChangeEsalKhazena")
        If UserDr IsNot Nothing Then
            ' Both cash boxes are collected. Zero ids and absent columns are skipped, and the
            ' set drops a repeated id.
            For Each c As String In {"KhazenaID", "CardKhazenaID"}
                If UserDr.Table.Columns.Contains(c) Then
                    Dim k As Long = CLng(OBJ.ToDec(UserDr(c), Nothing))
                    If k <> 0 Then rights.OwnCashIds.Add(k)
                End If
            Next
        End If
        ' Any failure while reading the currency licence counts as unlicensed.
        Try
            rights.CurrencyLicensed = GlobalVariables.FormAccess("تعدد العملات", False)
        Catch
            rights.CurrencyLicensed = False
        End Try
        rights.CanManageCategories = isSuper OrElse SilaPermissionEvaluator.CanExecuteLegacyField("BarTree", False)
        Return rights
    End Function

    ''' <summary>
    ''' False for a missing row, table or column, or when conversion throws. Any non-zero value,
    ''' including negatives, reads as True.
    ''' </summary>
    Private Shared Function SafeUserFlag(column As String) As Boolean
        Try
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing _
               OrElse Not UserDr.Table.Columns.Contains(column) Then Return False
            Return CDec(OBJ.ToDec(UserDr(column), Nothing)) <> 0D
        Catch
            Return False
        End Try
    End Function
End Class

' One financial document to post: POD-core ADO.NET data only, no Sila display twins.
Friend NotInheritable Class SilaAccountTxnPayload
    Public Property RowUuid As Guid
    Public Property AccountTreeID As Long       ' tree id of the driven account
    Public Property CounterTreeID As Long       ' tree id of the offsetting account
    Public Property CategoryID As Long          ' header category (saTBLSheet.Category)
    ''' <summary>
    ''' Defaults to the date when the payload is constructed, not when it is posted.
    ''' </summary>
    Public Property TxnDate As Date = Date.Today
    Public Property Note As String = ""
    Public Property Amount As Decimal
    Public Property CurrID As Long
    Public Property CurrSarf As Decimal
    Public Property CostCenterID As Long        ' the driven account's own CC (routed internally)
    Public Property ProjectID As Long           ' ProjID header (direct; tax lands here)
    Public Property ProjectItemID As Long       ' ProjItemID header (direct)
    Public Property PreferredSheetID As Long    ' Sila's own receipt/sale screen pin, 0=none (no legacy twin)
    Public Property BranchID As Long            ' BranchID header (direct)
    Public Property ShiftID As Long             ' ShiftID header (direct)
End Class

Friend NotInheritable Class SilaAccountTxnAccount
    Public Property TreeID As Long
    Public Property Exists As Boolean
    Public Property Name As String = ""
    Public Property ParentID As Long
    Public Property IsLeaf As Boolean
    Public Property IsHidden As Boolean
    Public Property IsMa As Boolean
    Public Property IsDa As Boolean
    Public Property IsCashBank As Boolean               ' TreeCashKhazena>0 → asset (credit contra)
    Public Property AccountClass As String = ""
    Public Property NaturalSide As Integer              ' 1 debit / 2 credit / 0 none
    Public Property Problem As String = ""              ' human reason when not usable
End Class

Friend NotInheritable Class SilaAccountTxnPlan
    Public Property Accepted As Boolean
    Public Property Code As String = ""                 ' stable machine token
    Public Property Message As String = ""              ' user-facing reason
    Public Property Kind As Integer                     ' resolved saTBLSheet.Sheet_kind
    Public Property SheetID As Long                     ' resolved saTBLSheet.Sheet_id
    Public Property SheetName As String = ""
    Public Property NumberTable As String = ""
    Public Property DebitTreeID As Long                 ' resolved debit-side tree
    Public Property CreditTreeID As Long                ' resolved credit-side tree
    Public Property DebitCostCenterID As Long           ' CC resolved for the debit leg
    Public Property CreditCostCenterID As Long          ' CC resolved for the credit leg
    Public Property Magnitude As Decimal                ' RealAmount for the cash-anchor leg
    Public Property CurrID As Long
    ''' <summary>
    ''' The rate defaults to 1, so an unset rate posts the amount unchanged.
    ''' </summary>
    Public Property Rate As Decimal = 1D
    Public Property BaseCurrID As Long
    Public Property CurrencyLicensed As Boolean
    Public Property Account As SilaAccountTxnAccount
    Public Property Counter As SilaAccountTxnAccount
End Class

' Outcome of a single save attempt.
Friend NotInheritable Class SilaAccountTxnResult
    Public Property RowUuid As Guid
    Public Property Succeeded As Boolean
    Public Property AlreadyConfirmed As Boolean   ' duplicate Reference at the header seam
    Public Property Conflict As Boolean           ' duplicate (user, clientRef)
    Public Property Code As String = ""           ' stable machine token
    Public Property Message As String = ""        ' user-facing reason
    Public Property Kind As Integer
    Public Property SheetID As Long
    Public Property DocumentID As Long            ' ID assigned at the header seam
    Public Property QaidID As Long                ' set when cash posting materialised a qaid
    Public Property DocumentNo As String = ""     ' the document's visible to humans number
End Class
