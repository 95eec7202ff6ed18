''' <summary>
''' Creates and opens the account screens (chart of accounts and account
''' cards), activating an already open window instead of opening a second one.
''' </summary>
Friend NotInheritable Class SilaAccountScreens
    Private Sub New()
    End Sub

    Friend Shared Function CreateChart() As FrmChartOfAccounts
        Return New FrmChartOfAccounts
    End Function

    ''' <summary>
    ''' Opens FrmTree as a modal dialog only when the current user number is zero; for any other
    ''' user the call does nothing.
    ''' </summary>
    Friend Shared Sub OpenLegacyForSupport(owner As Form)
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber = 0 Then
            Using Win As New FrmTree
                Win.ShowDialog(owner)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' A Nothing permission is stored as an empty CardPermission. When a card kind matches the
    ''' permission exactly, its caption becomes the form's name and title, and only the
    ''' "BarEmployee" kind forces the employee tab.
    ''' </summary>
    Friend Shared Function CreateCard(Optional permission As String = "") As FrmAccountCard
        Dim form As New FrmAccountCard With {.CardPermission = If(permission, "")}
        Dim kind = FindKind(permission)
        If kind IsNot Nothing Then
            form.Name = kind.Caption
            form.Text = kind.Caption
            form.ForceEmployeeTab = String.Equals(kind.Permission, "BarEmployee", StringComparison.Ordinal)
        End If

        Return form
    End Function

    ''' <summary>
    ''' An open chart window is reused by restoring and activating it. Otherwise present receives a
    ''' new chart and the owner.
    ''' </summary>
    Friend Shared Sub OpenChart(owner As Form, present As Action(Of Form, Form))
        If Not Activate(System.Windows.Forms.Application.OpenForms.OfType(Of FrmChartOfAccounts)().FirstOrDefault(
                         Function(form) IsSameWindow(form, owner))) Then
            present(CreateChart(), owner)
        End If
    End Sub

    ''' <summary>
    ''' An unknown permission throws. A root id of zero or less stops the opening: customer and
    ''' supplier kinds show a warning first, and other kinds return silently.
    ''' </summary>
    Friend Shared Sub OpenCard(owner As Form, permission As String, present As Action(Of Form, Form))
        Dim kind = FindKind(permission)
        If kind Is Nothing Then Throw New ArgumentException("permission")
        Dim rootTreeId = RootId(kind)
        If rootTreeId <= 0 Then
            Dim message As String = Nothing
            Select Case permission
                Case "BarCustomer"
                    message = "لم يُحدَّد حساب العملاء الرئيسي. حدّده من «إعدادات دليل الحسابات» ثم أعد المحاولة."
                Case "BarSupplier"
                    message = "لم يُحدَّد حساب الموردين الرئيسي. حدّده من «إعدادات دليل الحسابات» ثم أعد المحاولة."
            End Select
            If message IsNot Nothing Then
                DevExpress.XtraEditors.XtraMessageBox.Show(owner, message, "رسالة",
                                                           Windows.Forms.MessageBoxButtons.OK,
                                                           Windows.Forms.MessageBoxIcon.Warning)
            End If
            Return
        End If

        ' An open card is reused only when its owner, root tree ID and permission all match. The
        ' same kind under a different root therefore opens a new window.
        If Activate(System.Windows.Forms.Application.OpenForms.OfType(Of FrmAccountCard)().FirstOrDefault(
                     Function(form) IsSameWindow(form, owner) AndAlso
                                    form.TempParentTreeID = rootTreeId AndAlso
                                    String.Equals(form.CardPermission, permission, StringComparison.Ordinal))) Then
            Return
        End If

        Dim card = CreateCard(permission)
        ' The root is stored on the card so that the reuse check above can find this window on a
        ' later call.
        card.TempParentTreeID = rootTreeId
        If permission = "BarCustomer" OrElse permission = "BarSupplier" Then
            card.EntryLicensePermission = permission
        End If

        present(card, owner)
    End Sub

    ''' <summary>
    ''' Returns 0 when TreeDr is Nothing or lacks the kind's root column, and OpenCard treats that
    ''' as not configured. Otherwise the column value goes through ToDec and is converted to Long.
    ''' </summary>
    Friend Shared Function RootId(kind As SilaAccountQuickActions.AccountCardKind) As Long
        If TelvaBexModule.TreeDr Is Nothing OrElse Not TelvaBexModule.TreeDr.Table.Columns.Contains(kind.RootColumn) Then Return 0

        Return CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.TreeDr(kind.RootColumn), Nothing))
    End Function

    ''' <summary>
    ''' Shows the tree form modally, with minimize disabled. It returns SavedTreeID only when the
    ''' dialog closes with OK, and 0 otherwise.
    ''' </summary>
    Friend Shared Function ShowForCreation(card As FrmTree, Optional owner As System.Windows.Forms.IWin32Window = Nothing) As Long
        card.MinimizeBox = False
        card.ReturnSavedTreeOnSave = True
        Dim result As DialogResult = If(owner Is Nothing, card.ShowDialog(), card.ShowDialog(owner))

        Return If(result = DialogResult.OK, card.SavedTreeID, 0)
    End Function

    Private Shared Function FindKind(permission As String) As SilaAccountQuickActions.AccountCardKind
        Return SilaAccountQuickActions.CardKinds.
            FirstOrDefault(Function(kind) String.Equals(kind.Permission, permission, StringComparison.Ordinal))
    End Function

    ''' <summary>
    ''' A form counts as the same window when it is not disposed and not modal, and it is owned by
    ''' owner, is an MDI child of owner, or has neither an owner nor an MDI parent.
    ''' </summary>
    Private Shared Function IsSameWindow(form As Form, owner As Form) As Boolean
        Return Not form.IsDisposed AndAlso Not form.Modal AndAlso
               (form.Owner Is owner OrElse form.MdiParent Is owner OrElse (form.Owner Is Nothing AndAlso form.MdiParent Is Nothing))
    End Function

    ''' <summary>
    ''' A minimized form is restored before it is activated. The function returns False only for
    ''' Nothing, which tells the callers to create a new form.
    ''' </summary>
    Private Shared Function Activate(form As Form) As Boolean
        If form Is Nothing Then Return False
        If form.WindowState = FormWindowState.Minimized Then
            form.WindowState = FormWindowState.Normal
        End If

        form.Activate()
        Return True
    End Function
End Class
