Imports System.Runtime.CompilerServices
Imports DevExpress.XtraBars.Alerter

''' <summary>
''' Transient notice shown when the user opens a sheet from another branch's book,
''' telling them that the document is counted on that sheet's branch.
''' Best effort and never modal (a popup must never block opening, saving, or printing).
''' </summary>
Public NotInheritable Class VelratoBranchBookNotice

#Region " Fields & Properties "

    Private Shared _alerts As AlertControl
    ''' <summary>
    ''' Keyed weakly by form, so each form's set of noticed sheets is dropped with the form and
    ''' the table never keeps a closed form alive.
    ''' </summary>
    Private Shared ReadOnly ShownBooks As New ConditionalWeakTable(Of Form, HashSet(Of Long))()

#End Region

#Region " Methods "

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Exact notice text for an other-branch sheet; empty branch label falls back to "آخر".
    ''' </summary>
    Public Shared Function NoticeText(sheetBranchId As Long) As String
        Dim branchName As String = SilaDimensionUi.BranchName(sheetBranchId)
        If String.IsNullOrWhiteSpace(branchName) Then
            ' An unresolved branch name still yields readable text instead of empty
            ' guillemets.
            branchName = "آخر"
        End If

        Return "تعمل على دفتر فرع «" & branchName & "» وأنت داخل على فرع «" & CurrentBranchName &
               "»، فيُحسب المستند على فرع «" & branchName & "»."
    End Function

    ''' <summary>
    ''' Surfaces the notice at most once per form and sheet; returns False when the
    ''' sheet is the current branch's own, already shown, or on any failure.
    ''' </summary>
    Public Shared Function ShowOnce(owner As Form, sheetId As Long, sheetBranchId As Long,
                                    Optional statusBar As SilaSaveStatusBar = Nothing, Optional statusLabel As Control = Nothing) As Boolean
        Try
            ' Nothing is recorded when the sheet is not another branch's, so WasShown stays
            ' False for such sheets.
            If owner Is Nothing OrElse Not VelratoBranchScope.IsOtherBranchBook(sheetBranchId) Then
                Return False
            End If

            ' The first call for a form creates its empty set. WasShown only reads, so it
            ' never creates one.
            Dim shown As HashSet(Of Long) = ShownBooks.GetOrCreateValue(owner)
            If shown.Contains(sheetId) Then
                Return False
            End If
            ' The sheet is recorded before anything is surfaced. If a later step throws, later
            ' calls still return False for it and the notice is not retried.
            shown.Add(sheetId)

            Dim notice As String = NoticeText(sheetBranchId)
            If statusBar IsNot Nothing AndAlso Not statusBar.IsDisposed Then
                statusBar.ShowHint(notice)
            End If

            If statusLabel IsNot Nothing AndAlso Not statusLabel.IsDisposed Then
                statusLabel.Text = notice
            End If

            ShowAlert(owner, notice)
            Return True
        Catch ex As Exception
            ' Only the exception type is logged. The caller just gets False.
            Trace.TraceWarning("Other-branch book notice unavailable: " & ex.GetType().Name)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when the notice was already surfaced for this owner and sheet.
    ''' </summary>
    Public Shared Function WasShown(owner As Form, sheetId As Long) As Boolean
        If owner Is Nothing Then
            Return False
        End If

        Dim shown As HashSet(Of Long) = Nothing
        Return ShownBooks.TryGetValue(owner, shown) AndAlso shown.Contains(sheetId)
    End Function

    ''' <summary>
    ''' Show the alert toast for an other-branch sheet without per-form dedupe.
    ''' Reuses the shared <see cref="AlertControl"/>: AutoFormDelay auto-closes the
    ''' toast, so the notice never lingers or needs manual dismissal. For an MDI child
    ''' the toast attaches to its MDI parent; a form not yet visible shows it once shown.
    ''' </summary>
    Private Shared Sub ShowAlert(owner As Form, message As String)
        If _alerts Is Nothing Then
            ' One control, created lazily and shared by every form. 8000 ms closes each toast
            ' after eight seconds.
            _alerts = New AlertControl() With {.AutoFormDelay = 8000}
            ' Caption and text are right-to-left script, so both appearances are set.
            _alerts.AppearanceText.TextOptions.RightToLeft = True
            _alerts.AppearanceCaption.TextOptions.RightToLeft = True
        End If

        ' Parent to the actual visible window; for MDI children that is the MDI container.
        Dim anchor As Form = If(owner.IsMdiChild AndAlso owner.MdiParent IsNot Nothing, owner.MdiParent, owner)
        If anchor.IsHandleCreated AndAlso anchor.Visible Then
            _alerts.Show(anchor, "دفتر فرع آخر", message)
        Else
            Dim ownerLocal As Form = owner
            ' Declared before the lambda so the handler can unsubscribe itself and run only
            ' once.
            Dim showHandler As EventHandler = Nothing
            showHandler = Sub(sender, e)
                              RemoveHandler ownerLocal.Shown, showHandler
                              Try
                                  ' Recomputed at Shown time because the MDI parent may be
                                  ' assigned after ShowAlert was called.
                                  Dim anchorLocal As Form = If(ownerLocal.IsMdiChild AndAlso ownerLocal.MdiParent IsNot Nothing, ownerLocal.MdiParent, ownerLocal)
                                  ' If the anchor is still hidden at Shown, the toast is
                                  ' dropped and not retried.
                                  If Not ownerLocal.IsDisposed AndAlso anchorLocal.Visible Then
                                      _alerts.Show(anchorLocal, "دفتر فرع آخر", message)
                                  End If
                              Catch ex As Exception
                                  ' This runs later from the Shown event, outside ShowOnce's
                                  ' Try, so it needs its own guard.
                                  Trace.TraceWarning("Other-branch book notice unavailable: " & ex.GetType().Name)
                              End Try
                          End Sub
            AddHandler ownerLocal.Shown, showHandler
        End If
    End Sub

#End Region

End Class
