''' <summary>
''' Holds the totals, save outcome and permission flags for a financial transaction.
''' SilaFinancialTxnRights builds its flags from the current session's permission evaluator. The
''' Accounting scope and the access route gate the action rights. The legacy tree flags and the
''' currency license are read separately. ForMutation starts from the session rights and then
''' re-evaluates only the book-group override for a given user number, so rights can be checked
''' against the user performing a change.
''' </summary>
Public NotInheritable Class SilaFinancialTxnTotals
    Public Property Debit As Decimal
    Public Property Credit As Decimal
    Public Property HeaderDebit As Decimal
    Public Property HeaderCredit As Decimal
End Class

Public NotInheritable Class SilaFinancialTxnResult
    Public Property Succeeded As Boolean

    Public Property Code As String = ""
    Public Property Message As String = ""
    Public Property FinancialTxnID As Long
    Public Property SheetID As Long
    Public Property QaidID As Long
    Public Property DocumentNo As String = ""
    ''' <summary>
    ''' Defaults to True, so a new result reports pending until the code that builds it clears the
    ''' flag.
    ''' </summary>
    Public Property IsPending As Boolean = True
    Public Property IsLocked As Boolean
    Public Property AlreadySaved As Boolean
End Class

Public NotInheritable Class SilaFinancialTxnRights
    Public Property Access As Boolean
    Public Property Create As Boolean
    Public Property EditDraft As Boolean
    Public Property Delete As Boolean
    Public Property Print As Boolean
    Public Property Approve As Boolean
    Public Property Cancel As Boolean
    Public Property Lock As Boolean
    Public Property Unlock As Boolean
    Public Property SeeHiddenAccounts As Boolean
    Public Property SkipAccountNature As Boolean
    Public Property CurrencyLicensed As Boolean
    Public Property OverrideBookAccountGroup As Boolean

    ''' <summary>
    ''' Grants every flag unconditionally without consulting the permission evaluator.
    ''' </summary>
    Public Shared Function AllowAll() As SilaFinancialTxnRights
        Return New SilaFinancialTxnRights With {
            .Access = True,
            .Create = True,
            .EditDraft = True,
            .Delete = True,
            .Print = True,
            .Approve = True,
            .Cancel = True,
            .Lock = True,
            .Unlock = True,
            .SeeHiddenAccounts = True,
            .SkipAccountNature = True,
            .CurrencyLicensed = True,
            .OverrideBookAccountGroup = True
        }
    End Function

    ''' <summary>
    ''' Every check passes False as its default, so anything the evaluator cannot confirm stays
    ''' denied.
    ''' </summary>
    Public Shared Function FromCurrentSession() As SilaFinancialTxnRights
        Dim rights As New SilaFinancialTxnRights
        Try
            Dim route As String = "accounting.financialtxn"
            Dim accountingScopeAvailable As Boolean = VelratoModuleAccessService.ScopeAvailable("Accounting")
            rights.Access = accountingScopeAvailable AndAlso SilaPermissionEvaluator.CanExecute(route & ".access", False)
            ' Action rights are evaluated only when Access is granted. If the Accounting scope is
            ' unavailable or the access route is denied, Create through Unlock all remain False.
            If rights.Access Then
                rights.Create = SilaPermissionEvaluator.CanExecute(route & ".create", False)
                rights.EditDraft = SilaPermissionEvaluator.CanExecute(route & ".editdraft", False)
                rights.Delete = SilaPermissionEvaluator.CanExecute(route & ".delete", False)
                rights.Print = SilaPermissionEvaluator.CanExecute(route & ".print", False)
                rights.Approve = SilaPermissionEvaluator.CanExecute(route & ".approve", False)
                rights.Cancel = SilaPermissionEvaluator.CanExecute(route & ".cancel", False)
                rights.Lock = SilaPermissionEvaluator.CanExecute(route & ".lock", False)
                rights.Unlock = SilaPermissionEvaluator.CanExecute(route & ".unlock", False)
            End If

            ' These legacy flags are read whether or not Access was granted.
            rights.SeeHiddenAccounts = SilaPermissionEvaluator.CanExecuteLegacyField("ShowHideTree", False)
            rights.SkipAccountNature = SilaPermissionEvaluator.CanExecuteLegacyField("AllowSkipTreeNature", False)
            rights.OverrideBookAccountGroup = SilaPermissionEvaluator.CanExecuteLegacyField("ShowAllTree", False)
        Catch
            ' Any exception in the block above discards the rights gathered so far and returns an
            ' all-False instance.
            Return New SilaFinancialTxnRights
        End Try

        ' The currency license has its own Try, so a failure here clears only that flag and keeps
        ' the rights already computed.
        Try
            rights.CurrencyLicensed = GlobalVariables.FormAccess("تعدد العملات", False)
        Catch
            rights.CurrencyLicensed = False
        End Try
        Return rights
    End Function

    ''' <summary>
    ''' A user number of 0 means the current session's ShowAllTree check. Negative numbers, a user
    ''' with no legacy row, and any exception all yield False.
    ''' </summary>
    Friend Shared Function CanOverrideBookGroup(connectionString As String, userNo As Long) As Boolean
        Try
            If userNo = 0 Then
                Return SilaPermissionEvaluator.CanExecuteLegacyField("ShowAllTree", False)
            End If
            If userNo < 0 Then Return False

            Dim userRow As DataRow = SilaPermissionDiagnostics.LoadLegacyRow(userNo, connectionString)
            If userRow Is Nothing Then Return False
            ' Builds a permission subject for the given user from the user's legacy row and
            ' permission snapshot, then evaluates ShowAllTree for that user.
            Return SilaPermissionEvaluator.EvaluateLegacyPermissionFor(
                SilaPermissionSubject.ForUser(userNo, userRow, SilaPermissionEvaluator.LoadSnapshot(userNo)),
                "ShowAllTree",
                False).ExecuteAllowed
        Catch
            Return False
        End Try
    End Function

    Friend Shared Function ForMutation(connectionString As String, userNo As Long) As SilaFinancialTxnRights
        Dim rights As SilaFinancialTxnRights = FromCurrentSession()
        ' Only the override flag is replaced. For example, a userNo of 0 ends up with the same
        ' session-based ShowAllTree result that FromCurrentSession already set.
        rights.OverrideBookAccountGroup = CanOverrideBookGroup(connectionString, userNo)
        Return rights
    End Function
End Class
