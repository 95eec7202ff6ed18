''' <summary>
''' نطاق اختيار الدليل المساعد.
''' كائن قيمة بحت - لا يستعلم DB، لا يعرف فورم.
'''   Mode: 0 معطل | 1 كل حسابات الدليل | 2 إلزام تحكم محدد.
''' </summary>
Public NotInheritable Class VelratoSubLedgerPickScope
    ''' <summary>
    ''' Mode 0 means the scope is not enforced, 1 covers every account in the ledger, and 2
    ''' restricts the choice to specific controls. It drives Active, AllowsAll and AllCaption.
    ''' </summary>
    Public Property Mode As Integer
    Public Property IsPartyLookup As Boolean
    Public Property Role As VelratoSubLedgerPickRole
    Public Property DefaultControlID As Long

    Public ReadOnly Property Controls As New List(Of SilaSubLedgerControl)
    Public ReadOnly Property DeniedTypes As New List(Of String)

    ''' <summary>هل النطاق مفعّل.</summary>
    Public Property Enabled As Boolean
    ''' <summary>سبب التعطيل.</summary>
    Public Property Notice As String = ""

    ''' <summary>IDs ضمنية للتحكمات.</summary>
    Public ReadOnly Property ImplicitControlIds As New List(Of Long)

    ''' <summary>نطاق مفروض (Mode&lt;&gt;0).</summary>
    Public ReadOnly Property Active As Boolean
        Get
            Return Me.Mode <> 0
        End Get
    End Property

    ''' <summary>هل للنطاق دور وفيه تحكمات فعلاً.</summary>
    Public ReadOnly Property Offered As Boolean
        Get
            ' Offered needs both a role and at least one control. An empty Controls list hides the
            ' lookup rows even when a role is set.
            Return Me.Role <> VelratoSubLedgerPickRole.None AndAlso Me.Controls.Count > 0
        End Get
    End Property

    Public ReadOnly Property Visible As Boolean
        Get
            ' The scope stays visible even with Mode 0 and no controls, as long as it is Enabled
            ' and has a role.
            Return Me.Active OrElse Me.Offered OrElse (Me.Enabled AndAlso Me.Role <> VelratoSubLedgerPickRole.None)
        End Get
    End Property

    Public ReadOnly Property AllowsAll As Boolean
        Get
            ' Only Mode 2 suppresses the «all» choice. For example, Mode 0 with a role and
            ' controls still allows all.
            Return Me.Offered AndAlso Me.Mode <> 2
        End Get
    End Property

    Public Function AllCaption() As String
        ' Mode 1 gets the analytic wording, and every other mode gets the generic caption.
        Return If(Me.Mode = 1, "كل الحسابات التحليلية", "كل الحسابات")
    End Function

    Public Function Copy() As VelratoSubLedgerPickScope
        Dim Out As New VelratoSubLedgerPickScope With {
            .Mode = Me.Mode,
            .IsPartyLookup = Me.IsPartyLookup,
            .Role = Me.Role,
            .DefaultControlID = Me.DefaultControlID,
            .Enabled = Me.Enabled,
            .Notice = Me.Notice
        }
        ' The copy builds fresh lists, so adding or removing entries on one scope leaves the
        ' other's lists unchanged.
        Out.Controls.AddRange(Me.Controls)
        Out.DeniedTypes.AddRange(Me.DeniedTypes)
        Out.ImplicitControlIds.AddRange(Me.ImplicitControlIds)
        Return Out
    End Function

    ''' <summary>صفوف اختيار جاهزة للعرض («الكل» أولاً عند AllowsAll).</summary>
    Public Function LookupRows() As List(Of VelratoSubLedgerLookupRow)
        Dim Rows As New List(Of VelratoSubLedgerLookupRow)
        ' For example, Mode 1 with a role and two controls yields three rows, with the all row
        ' first. Mode 2 with the same controls yields two rows.
        If Me.AllowsAll Then
            Rows.Add(New VelratoSubLedgerLookupRow With {.TreeID = 0, .TypeCaption = "", .AccountName = Me.AllCaption, .DisplayName = Me.AllCaption})
        End If
        For Each Ctrl As SilaSubLedgerControl In Me.Controls
            Rows.Add(New VelratoSubLedgerLookupRow With {
                .TreeID = Ctrl.TreeID,
                .TypeCaption = SilaSubLedgerControlService.PartyTypeCaption(Ctrl.PartyType),
                .AccountName = Ctrl.TreeNum & " - " & Ctrl.TreeName,
                .DisplayName = Ctrl.DisplayName
            })
        Next
        Return Rows
    End Function
End Class

''' <summary>صف اختيار جاهز للعرض (TreeID=0 يعني «الكل»).</summary>
Public NotInheritable Class VelratoSubLedgerLookupRow
    ''' <summary>
    ''' The value 0 marks the synthetic «all» row built by LookupRows.
    ''' </summary>
    Public Property TreeID As Long
    Public Property TypeCaption As String = ""
    Public Property AccountName As String = ""
    Public Property DisplayName As String = ""
End Class
