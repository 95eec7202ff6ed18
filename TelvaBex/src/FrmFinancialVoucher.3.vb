' Overrides the form's lifecycle so a screen refused under reference mode closes during load and
' skips the base shown, activated and closing handlers. It also restores account-search memory for
' main and line accounts. Saved search text and scope are reused only when their context string
' still matches the current one. Otherwise the memory is discarded.
Imports System.Globalization

Partial Public Class FrmFinancialVoucher
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The flag is set before Close so the later overrides see it, and base OnLoad is never
        ' reached for a refused screen.
        If SilaReferenceMode.Active AndAlso SilaReferenceMode.RefuseScreen(Me) Then
            _referenceRefused = True
            MyBase.Close()
            Return
        End If
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        If Not _referenceRefused Then
            MyBase.OnShown(e)
        End If
    End Sub

    Protected Overrides Sub OnActivated(e As EventArgs)
        If Not _referenceRefused Then
            MyBase.OnActivated(e)
        End If
    End Sub

    ''' <summary>
    ''' For a refused screen, base closing and closed handling, and any handlers it raises, are
    ''' skipped.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If Not _referenceRefused Then
            MyBase.OnFormClosing(e)
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If Not _referenceRefused Then
            MyBase.OnFormClosed(e)
        End If
    End Sub

    Public Property DocumentType_Sheet As Long
    Public Property SelectedFinancialTxnID As Long
    Friend Property PresetMainAccountID As Long
    Friend Property PresetMainAccountName As String
    Friend Property ReminderTarget As VelratoReminderItem
    Friend ReadOnly Property ReminderReadRecorded As Boolean
        Get
            Return _reminderReadRecorded
        End Get
    End Property
#Region "Common Declarations"
    Private WithEvents _autoSaveTimer As New System.Windows.Forms.Timer

#End Region

    ''' <summary>
    ''' Builds a key from the connection, user, permission, scope, sheet, account tree setting,
    ''' account kind and party-link state. A change in any part makes saved search memory stale.
    ''' </summary>
    Private Function AccountSearchContext(mainAccount As Boolean) As String
        Return ConnectionString & vbNullChar & CurrentUserNo.ToString(CultureInfo.InvariantCulture) & "|" & VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() & "|" & VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() & "|" & SelectedSheetId().ToString(CultureInfo.InvariantCulture) & "|" & BookAccountSetting(If(mainAccount, "EsalTreeID_ma", "EsalTreeID_da")).ToString(CultureInfo.InvariantCulture) & "|" & mainAccount.ToString() & "|" & VelratoPartyLinkService.Active().ToString()
    End Function

    Private Sub PrepareAccountSearch(picker As FrmSearchTree, mainAccount As Boolean, context As String, initialText As String)
        Dim memory As AccountSearchMemory = If(mainAccount, _mainSearchMemory, _lineSearchMemory)
        ' Stale memory is cleared from its field too, so it cannot be reused later.
        If memory IsNot Nothing AndAlso Not String.Equals(memory.Context, context, StringComparison.Ordinal) Then
            memory = Nothing
            If mainAccount Then
                _mainSearchMemory = Nothing
            Else
                _lineSearchMemory = Nothing
            End If
        End If
        ' Any non-Nothing text, even an empty string, takes priority and leaves the scope unset.
        ' Memory restores text and scope only when no text is passed.
        If initialText IsNot Nothing Then
            picker.InitialSearchText = initialText
            Return
        End If
        If memory IsNot Nothing Then
            picker.InitialSearchText = memory.Text
            picker.InitialSearchScopeID = memory.Scope
        End If
    End Sub

End Class
