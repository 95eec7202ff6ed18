' Holds an immutable description of which branches a financial read may cover, and turns it into a
' SQL filter fragment with matching parameters. The constructor replaces null strings with empty
' strings and a null id list with an empty list. BuildFilter puts the stored fields into a
' completed account-balance request with a branch snapshot. It passes that request to
' SilaScopedAccountBalance.AppendBranchFilter, which returns the SQL text and adds its parameters
' to a scratch command. The method then returns those parameters to the caller as copies.
Imports System.Data.SqlClient

Friend NotInheritable Class SilaFinancialBranchReadScope
    Private ReadOnly _source As String
    Private ReadOnly _enabled As Boolean
    Private ReadOnly _allBranches As Boolean
    Private ReadOnly _mainId As Long
    Private ReadOnly _ids As List(Of Long)
    Private ReadOnly _selectedId As Long
    Private ReadOnly _label As String
    Private ReadOnly _denied As Boolean
    Private ReadOnly _unavailableReason As String
    Private ReadOnly _stamp As String

    ''' <summary>
    ''' The id list is stored by reference, not copied here. BuildFilter copies it into the
    ''' snapshot, so the filter reflects the list's contents at call time.
    ''' </summary>
    Friend Sub New(ByVal sourceValue As String, ByVal enabledValue As Boolean, ByVal allBranchesValue As Boolean, ByVal mainIdValue As Long, ByVal idsValue As List(Of Long), ByVal selectedIdValue As Long, ByVal labelValue As String, ByVal deniedValue As Boolean, ByVal unavailableReasonValue As String, ByVal stampValue As String)
        _source = If(sourceValue, "")
        _enabled = enabledValue
        _allBranches = allBranchesValue
        _mainId = mainIdValue
        _ids = If(idsValue, New List(Of Long)())
        _selectedId = selectedIdValue
        _label = If(labelValue, "")
        _denied = deniedValue
        _unavailableReason = If(unavailableReasonValue, "")
        _stamp = If(stampValue, "")
    End Sub

    Friend ReadOnly Property Source As String
        Get
            Return _source
        End Get
    End Property

    Friend ReadOnly Property Enabled As Boolean
        Get
            Return _enabled
        End Get
    End Property

    Friend ReadOnly Property AllBranches As Boolean
        Get
            Return _allBranches
        End Get
    End Property

    Friend ReadOnly Property MainID As Long
        Get
            Return _mainId
        End Get
    End Property

    Friend ReadOnly Property SelectedID As Long
        Get
            Return _selectedId
        End Get
    End Property

    Friend ReadOnly Property Label As String
        Get
            Return _label
        End Get
    End Property

    Friend ReadOnly Property Denied As Boolean
        Get
            Return _denied
        End Get
    End Property

    Friend ReadOnly Property UnavailableReason As String
        Get
            Return _unavailableReason
        End Get
    End Property

    ''' <summary>
    ''' True only when the scope is enabled and not set to all branches. For example, Enabled=True
    ''' with AllBranches=True gives False, so BuildFilter returns "" and no parameters.
    ''' </summary>
    Friend ReadOnly Property IsBranchScoped As Boolean
        Get
            Return _enabled AndAlso Not _allBranches
        End Get
    End Property

    Friend Function BuildFilter(ByVal qualifiedColumn As String, ByVal parameterPrefix As String, ByRef extraParameters As List(Of SqlParameter)) As String
        ' The out list is created before the early return, so callers always get a non-null list,
        ' which is empty when no filter applies.
        extraParameters = New List(Of SqlParameter)()
        If Not IsBranchScoped Then Return ""

        Dim request As New SilaScopedAccountBalanceRequest(_source, 0, 0, Nothing, "", "", 0, 0, 0, Nothing, Nothing, Nothing, Nothing)
        ' The request is marked Complete, and the snapshot fixes AllBranches and PrivacyEnabled to
        ' False, because IsBranchScoped has already ruled out the all-branches case.
        request.CaptureState = SilaScopedAccountBalanceState.Complete
        request.Scope = New SilaScopedAccountBalance.BranchSnapshot With {
            .Enabled = True,
            .PrivacyEnabled = False,
            .MainID = _mainId,
            .SelectedID = _selectedId,
            .AllBranches = False,
            .IDs = New List(Of Long)(_ids),
            .Label = _label,
            .Stamp = _stamp
        }

        ' The command is never executed; it only collects the parameters that AppendBranchFilter
        ' adds.
        Using command As New SqlCommand()
            Dim sql As String = SilaScopedAccountBalance.AppendBranchFilter(request, qualifiedColumn, parameterPrefix, command)
            For i As Integer = 0 To command.Parameters.Count - 1
                Dim p As SqlParameter = command.Parameters(i)
                ' Each parameter is rebuilt with its name, type and value, because an ADO.NET
                ' SqlParameter cannot belong to two parameter collections at once. The caller can
                ' then attach these to its own command after this one is disposed.
                extraParameters.Add(New SqlParameter(p.ParameterName, p.SqlDbType) With {.Value = p.Value})
            Next
            Return sql
        End Using
    End Function
End Class
