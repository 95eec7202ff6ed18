Imports DevExpress.XtraEditors

''' <summary>
''' Connects a classification picker to the form that hosts it: the picker's access follows the
''' account's clearance, and a form whose document lies above that clearance is closed.
''' </summary>
Public NotInheritable Class VelratoDocumentClassificationBinding

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A standalone picker whose editing is allowed by canEdit. The account is read live, so
    ''' access is re-applied when the form is shown or activated and when a watched control
    ''' changes.
    ''' </summary>
    Public Shared Sub Attach(ByVal owner As Form, ByVal editor As VelratoDocumentClassificationEditor, ByVal canEdit As Func(Of Boolean), ParamArray ByVal watched As Control())
        ' All three are required; the exception names no parameter.
        If owner Is Nothing OrElse editor Is Nothing OrElse canEdit Is Nothing Then Throw New ArgumentNullException()

        Dim apply As Action =
            Sub()
                If owner.IsDisposed OrElse editor.IsDisposed Then Exit Sub
                Dim labeled As Boolean = SilaDocumentClassification.LabelEnabled()
                ' With labelling off, the picker gets Normal as its ceiling and is never editable.
                editor.ApplyAccess(labeled, If(labeled, SilaDocumentClassification.CurrentClearance(), SilaDocumentClassificationLevel.Normal), labeled AndAlso canEdit.Invoke())
            End Sub

        ' Every watched control re-applies the access when it changes.
        For Each ctl As Control In watched
            AddHandler ctl.TextChanged, Sub() apply()
            AddHandler ctl.VisibleChanged, Sub() apply()
        Next

        ' When access is invalidated, a form that shows a classified document closes. The
        ' subscription ends with the form.
        Dim onAccessInvalidated As EventHandler =
            Sub()
                If owner.IsDisposed OrElse editor.IsDisposed Then Exit Sub
                ' The new clearance is not compared here, so any nonzero level closes the form.
                If editor.Level <> 0 Then
                    ' Hiding first removes the document from view before the form is torn down.
                    owner.Hide()
                    owner.Dispose()
                End If
            End Sub
        AddHandler VelratoDocumentClassificationRuntime.AccessInvalidated, onAccessInvalidated
        ' The static event holds the handler, and the handler captures owner and editor. Without
        ' this removal the disposed form would stay referenced and keep being called.
        AddHandler owner.Disposed, Sub() RemoveHandler VelratoDocumentClassificationRuntime.AccessInvalidated, onAccessInvalidated

        AddHandler owner.Shown, Sub() apply()
        AddHandler owner.Activated, Sub() apply()

        ' A document above the account's clearance is hidden at once and the form is closed
        ' after a message; this happens once per form.
        Dim denied As Boolean
        Dim enforceAccess As Action =
            Sub()
                If Not denied AndAlso Not owner.IsDisposed AndAlso Not editor.IsDisposed AndAlso SilaDocumentClassification.LabelEnabled() AndAlso editor.Level > SilaDocumentClassification.CurrentClearance() Then
                    denied = True
                    Try
                        ' A failure here only leaves the form visible until the message closes it.
                        owner.Opacity = 0
                    Catch ex As Exception
                    End Try
                    Dim showDenied As MethodInvoker =
                        Sub()
                            If Not owner.IsDisposed Then
                                XtraMessageBox.Show("هذا المستند سري، ولا تملك صلاحية الاطلاع عليه.", "سرية المستندات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                owner.Close()
                            End If
                        End Sub
                    ' BeginInvoke needs a window handle. Without one, the message waits for Shown
                    ' instead.
                    If owner.IsHandleCreated Then
                        ' Queuing the message keeps it out of the EditValueChanged or Shown
                        ' handler that triggered it.
                        owner.BeginInvoke(showDenied)
                        Exit Sub
                    End If
                    AddHandler owner.Shown, Sub() showDenied()
                End If
            End Sub
        AddHandler editor.DocumentClassification.EditValueChanged, Sub() enforceAccess()
        AddHandler owner.Shown, Sub() enforceAccess()

        ' The first run covers a level and an account state that were already set before Attach.
        apply()
        enforceAccess()
    End Sub

    ''' <summary>
    ''' A picker inside a form that shows several documents. identity returns the selected
    ''' document (or Nothing), readOnlyReason an extra reason to lock the picker, and
    ''' afterCommitted receives the stored level after a successful change. A failed change
    ''' reverts the picker and shows the reason in its note.
    ''' </summary>
    Public Shared Sub Attach(ByVal owner As Form, ByVal editor As VelratoDocumentClassificationEditor, ByVal identity As Func(Of VelratoDocumentClassificationIdentity), ByVal readOnlyReason As Func(Of String), ByVal afterCommitted As Action(Of SilaDocumentClassificationLevel), ParamArray ByVal watched As Control())
        If owner Is Nothing OrElse editor Is Nothing OrElse identity Is Nothing Then Throw New ArgumentNullException()

        ' This is captured at the first edit and consumed by commit.
        Dim pendingIdentity As VelratoDocumentClassificationIdentity = Nothing
        ' This holds the previously selected row and is used to spot a new document that has just
        ' been saved.
        Dim lastIdentity As VelratoDocumentClassificationIdentity = Nothing

        ' Every decision re-reads the identity and the lock; a failing callback never surfaces
        ' as an error popup.
        Dim liveIdentity As Func(Of VelratoDocumentClassificationIdentity) =
            Function()
                Try
                    Return identity.Invoke()
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                    Return Nothing
                End Try
            End Function
        Dim reason As Func(Of VelratoDocumentClassificationIdentity, String) =
            Function(doc As VelratoDocumentClassificationIdentity) As String
                Dim custom As String = ""
                If readOnlyReason IsNot Nothing Then
                    Try
                        custom = If(readOnlyReason.Invoke(), "")
                    Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                        custom = ""
                    End Try
                End If
                ' A caller's reason wins over the rights and branch checks.
                If custom <> "" Then Return custom
                ' A new document skips the rights and branch checks.
                If doc IsNot Nothing AndAlso Not doc.IsNew Then
                    If Not SilaDocumentClassificationChange.CanChange() Then Return "لا تملك صلاحية تغيير درجة السرية."
                    Dim branchReason As String = SilaDocumentClassificationChange.BranchReadOnlyReason(doc)
                    If branchReason <> "" Then Return branchReason
                End If
                Return ""
            End Function

        Dim apply As Action =
            Sub()
                If owner.IsDisposed OrElse editor.IsDisposed Then Exit Sub
                Dim labeled As Boolean = SilaDocumentClassification.LabelEnabled()
                Dim current As SilaDocumentClassificationLevel = If(labeled, SilaDocumentClassification.CurrentClearance(), SilaDocumentClassificationLevel.Normal)
                Dim doc As VelratoDocumentClassificationIdentity = liveIdentity()
                Dim why As String = If(labeled, reason(doc), "")
                ' Editing is allowed only with labelling on and no reason to lock; the reason is
                ' shown as the note.
                editor.ApplyAccess(labeled, current, labeled AndAlso why = "", why)
            End Sub

        ' One commit path: the pending level is stored on the row it was picked for, and only
        ' that row's picker accepts or reverts the result.
        Dim commit As Action =
            Sub()
                If owner.IsDisposed OrElse editor.IsDisposed OrElse Not editor.HasPendingCommit Then Exit Sub
                Dim level As SilaDocumentClassificationLevel = editor.PendingLevel
                ' The pending capture is consumed with its reading, so it never reaches the
                ' next call.
                Dim stored As VelratoDocumentClassificationIdentity = If(pendingIdentity, liveIdentity())
                pendingIdentity = Nothing
                Dim now As VelratoDocumentClassificationIdentity = liveIdentity()
                Dim sameRow As Boolean = stored IsNot Nothing AndAlso stored.SameDocument(now)
                ' A new or absent document is not written here, and its pending mark is dropped
                ' whichever row the picker now shows.
                If stored Is Nothing OrElse stored.IsNew Then
                    editor.DropPending()
                    Exit Sub
                End If
                ' The write happens before the row comparison, so a level picked on a row that has
                ' since been left is still stored on that row.
                Dim result As VelratoDocumentClassificationChangeResult = SilaDocumentClassificationChange.SetDocumentLevel(stored, level)
                If Not sameRow Then
                    ' The stored row is no longer the selected one: the result belongs to it,
                    ' and this picker must not receive the change.
                    editor.DropPending()
                    Exit Sub
                End If
                If result.Ok Then
                    ' The stored level is accepted, which may differ from the level picked.
                    editor.AcceptCommitted(result.StoredLevel)
                    If afterCommitted IsNot Nothing Then
                        Try
                            afterCommitted.Invoke(result.StoredLevel)
                        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                        End Try
                    End If
                Else
                    editor.RevertPending()
                End If
                ' The note is shown both after success and after failure.
                editor.ShowNote(result.Message)
            End Sub

        ' The pending decision is bound to the row it was picked on at the first edit, so a
        ' stale capture never commits onto the current row.
        AddHandler editor.LevelEdited, Sub()
                                           ' Only the first edit captures a row; later edits keep
                                           ' the original row.
                                           If pendingIdentity Is Nothing Then pendingIdentity = liveIdentity()
                                       End Sub
        AddHandler editor.CommitRequested, Sub() commit()

        ' When a new document of the same family has just been saved, the picker shows the
        ' level the backend stored for it if that is higher.
        Dim rowCheckQueued As Boolean
        Dim checkRowChange As Action =
            Sub()
                ' The flag is cleared first so that a later change can queue another check.
                rowCheckQueued = False
                If Not owner.IsDisposed AndAlso Not editor.IsDisposed Then
                    apply()
                    Dim current As VelratoDocumentClassificationIdentity = liveIdentity()
                    ' Example: the previous selection "sales#0/0" and the current "sales#15/0"
                    ' mean the new sales document was just saved.
                    Dim wasNew As Boolean = lastIdentity IsNot Nothing AndAlso lastIdentity.IsNew AndAlso String.Equals(lastIdentity.Family, If(current Is Nothing, "", current.Family), StringComparison.Ordinal)
                    If current IsNot Nothing AndAlso Not current.IsNew Then
                        ' A level the user is still picking is not overwritten by the stored one.
                        If wasNew AndAlso Not editor.HasPendingCommit Then
                            Dim storedLevel As SilaDocumentClassificationLevel = SilaDocumentClassificationChange.ReadStoredLevel(current)
                            ' The display is only ever raised here, never lowered.
                            If storedLevel > editor.Level Then
                                editor.Level = storedLevel
                                editor.ShowNote("صار المستند: " & SilaDocumentClassification.Caption(storedLevel) & " (حساب سري أو مستند مصدر سري).")
                            End If
                        End If
                    End If
                    lastIdentity = current
                End If
            End Sub

        ' A watched control changed: a pending level of another row is committed first, then
        ' the access is re-applied and the row check runs once after the current message.
        Dim onWatchedChanged As Action =
            Sub()
                If Not owner.IsDisposed AndAlso Not editor.IsDisposed Then
                    ' The pending level is committed before apply, so it goes to the row it was
                    ' picked on and not to the newly selected one.
                    If editor.HasPendingCommit AndAlso pendingIdentity IsNot Nothing AndAlso Not pendingIdentity.SameDocument(liveIdentity()) Then
                        commit()
                    End If
                    apply()
                    ' Many text changes in one burst queue a single check. Without a handle, no
                    ' check is queued.
                    If Not rowCheckQueued AndAlso owner.IsHandleCreated Then
                        rowCheckQueued = True
                        owner.BeginInvoke(CType(Sub() checkRowChange(), MethodInvoker))
                    End If
                End If
            End Sub

        For Each ctl As Control In watched
            If ctl IsNot Nothing Then
                AddHandler ctl.TextChanged, Sub() onWatchedChanged()
                AddHandler ctl.VisibleChanged, Sub() onWatchedChanged()
            End If
        Next

        AddHandler owner.Shown, Sub()
                                    ' Shown restarts the comparison from the row visible when the
                                    ' form appears.
                                    lastIdentity = liveIdentity()
                                    onWatchedChanged()
                                End Sub
        AddHandler owner.Activated, Sub() apply()

        ' Closing the form is itself a decision: the still-pending level is flushed first.
        AddHandler owner.FormClosing, Sub() editor.FlushPending()

        ' When access is invalidated, a form that shows a classified document closes. The
        ' subscription ends with the form.
        Dim onAccessInvalidated As EventHandler =
            Sub()
                If owner.IsDisposed OrElse editor.IsDisposed Then Exit Sub
                If editor.Level <> 0 Then
                    owner.Hide()
                    owner.Dispose()
                End If
            End Sub
        AddHandler VelratoDocumentClassificationRuntime.AccessInvalidated, onAccessInvalidated
        AddHandler owner.Disposed, Sub() RemoveHandler VelratoDocumentClassificationRuntime.AccessInvalidated, onAccessInvalidated

        ' A stored document above the account's clearance is hidden at once and the form is
        ' closed after a message; this happens once per form.
        Dim denied As Boolean
        Dim enforceAccess As Action =
            Sub()
                ' A level that is still pending is not yet the document's stored level, so it does
                ' not trigger the denial.
                If Not denied AndAlso Not owner.IsDisposed AndAlso Not editor.IsDisposed AndAlso SilaDocumentClassification.LabelEnabled() AndAlso Not editor.HasPendingCommit AndAlso editor.Level > SilaDocumentClassification.CurrentClearance() Then
                    denied = True
                    Try
                        owner.Opacity = 0
                    Catch ex As Exception
                    End Try
                    Dim showDenied As MethodInvoker =
                        Sub()
                            If Not owner.IsDisposed Then
                                XtraMessageBox.Show("هذا المستند سري، ولا تملك صلاحية الاطلاع عليه.", "سرية المستندات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                owner.Close()
                            End If
                        End Sub
                    If owner.IsHandleCreated Then
                        owner.BeginInvoke(showDenied)
                        Exit Sub
                    End If
                    AddHandler owner.Shown, Sub() showDenied()
                End If
            End Sub
        AddHandler editor.DocumentClassification.EditValueChanged, Sub() enforceAccess()
        AddHandler owner.Shown, Sub() enforceAccess()

        ' This sets the starting row for the first new-to-saved comparison.
        lastIdentity = liveIdentity()
        apply()
        enforceAccess()
    End Sub

End Class
