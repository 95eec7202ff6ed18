' Keeps the order workflow strip on this invoice form in step with the active order, and runs the
' strip's state and create-next buttons. RefreshOrderWorkflowStripAsync reads a snapshot off the
' UI thread and stores it in _orderWfSnapshot, together with the read-failure flag, the variance
' sets and the awaiting count, then redraws the strip. Each handler captures the connection,
' sheet, document and actor on the UI thread, does its work in Task.Run, and on most paths ends by
' refreshing the strip. The create handler acts only on the snapshot left by the last refresh.
' Overlapping refreshes are ordered by _orderWfVersion.
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ' ================================ Order→Receive/Bill workflow strip (parent subprogram) =========

    ''' <summary>Re-reads the ACTIVE order's stance and redraws the strip. Async so the
    ''' DB reads never freeze the form, and version-checked so a slow read that lands after
    ''' the user already moved to another doc can't roll the strip back to a stale picture.</summary>
    Private Async Function RefreshOrderWorkflowStripAsync() As Task
        ' Returns before bumping the version, so a read that is already in flight can still commit
        ' its result.
        If Me.IsDisposed OrElse Me.Disposing OrElse InvoiceInitialLoadPending Then Exit Function
        ' Each call takes a new number. If call A gets 5 and call B gets 6, A's read finishes,
        ' sees 5 <> 6 and discards its result.
        _orderWfVersion += 1
        Dim ver As Integer = _orderWfVersion
        _orderWfStripLoading = True
        Try
            ' Snapshot the doc id so the background read works on plain locals.
            Dim connStr As String = OBJ.SQLconn.ConnectionString
            Dim sheet As Long = Me.OrderWfSheet
            Dim doc As Long = Me.OrderWfDocument

            ' These start empty and zero and are copied into the form's fields only when the read
            ' is accepted.
            Dim priceVar As New HashSet(Of Long)
            Dim qtyVar As New HashSet(Of Long)
            Dim reviewCount As Integer
            Dim readFailed As Boolean
            ' A book type outside this list, or a missing sheet, clears the strip. It redraws only
            ' if something was shown or flagged, so an idle strip is not repainted on every call.
            If Not {1, 2, 3, 4, 5, 13, 15, 16, 17, 18}.Contains(Me.OrderWfBookType) OrElse sheet <= 0 Then
                If _orderWfSnapshot IsNot Nothing OrElse _orderWfReadFailed OrElse Me.OrderWorkflowStrip.Visible Then
                    _orderWfSnapshot = Nothing
                    _orderWfReadFailed = False
                    ApplyOrderWorkflowStrip()
                End If
                Exit Function
            End If
            Dim snap As SilaOrderStripSnapshot
            Try
                ' The lambda closes over plain locals only, so the background thread never touches
                ' form state.
                snap = Await Task.Run(Function() VelratoOrderWorkflowScreenService.LoadStrip(connStr, sheet, doc))
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "FrmFatora.ReadOrderWorkflowStrip", "", Nothing)
                ' On failure the strip falls back to an inactive snapshot. It is flagged as failed
                ' only when the document id is above zero.
                snap = SilaOrderStripSnapshot.Inactive()
                readFailed = doc > 0
            End Try
            ' Drops the result if the form closed or a newer refresh started during the await.
            If Me.IsDisposed OrElse Me.Disposing OrElse ver <> _orderWfVersion Then Exit Function
            ' Also drops it if the sheet, document or connection changed while the read ran, even
            ' without a newer refresh.
            If sheet <> Me.OrderWfSheet OrElse doc <> Me.OrderWfDocument OrElse
                Not String.Equals(connStr, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
                Exit Function
            End If
            ' All shared fields are replaced together, so ApplyOrderWorkflowStrip sees one
            ' consistent picture.
            _orderWfSnapshot = snap
            _orderWfReadFailed = readFailed
            _orderWfPriceVariance.Clear() : _orderWfPriceVariance.UnionWith(priceVar)
            _orderWfQtyVariance.Clear() : _orderWfQtyVariance.UnionWith(qtyVar)
            _orderWfAwaiting = reviewCount
            ApplyOrderWorkflowStrip()
            ' Price/qty cell colours depend on _orderWfPriceVariance/_orderWfQtyVariance,
            ' so repaint to make the marks follow the document.
            If _orderWfPriceVariance.Count + _orderWfQtyVariance.Count > 0 Then GridView1.LayoutChanged()
        Finally
            ' Clear the overlap guard only for the read that raised it.
            If ver = _orderWfVersion Then _orderWfStripLoading = False
        End Try
    End Function

    ''' <summary>Confirm / Close / Reopen — routed through the command engine so a
    ''' failed write is reported (Outcome ≠ Done). The command runs off the UI thread,
    ''' and the strip is refreshed afterwards.</summary>
    Private Async Sub BtnOrderWfStateCommand_Click(sender As Object, e As EventArgs) _
        Handles BtnOrderWfConfirm.Click, BtnOrderWfClose.Click, BtnOrderWfReopen.Click
        ' On a branch database, RefuseSeededOrderCommand can veto the command before anything
        ' runs.
        If SilaBranchMode.IsBranchDatabase AndAlso
            SilaBranchMode.RefuseSeededOrderCommand(Me, Me.OrderWfSheet, Me.OrderWfDocument, Nothing) Then Exit Sub
        ' Any sender other than Confirm or Close maps to "reopen".
        Dim verb As String = If(sender Is BtnOrderWfConfirm, "confirm", If(sender Is BtnOrderWfClose, "close", "reopen"))
        ' Only Close asks first. Any answer other than Yes aborts without a refresh.
        If verb = "close" AndAlso XtraMessageBox.Show(Me, "إغلاق الأمر يمنع إنشاء استلامات أو فواتير " &
            "جديدة منه حتى يُعاد فتحه. هل تريد الإغلاق؟", "إغلاق الأمر",
            MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        ' Captured on the UI thread so RunOrderCommand gets fixed values.
        Dim connStr As String = OBJ.SQLconn.ConnectionString
        Dim sheet As Long = Me.OrderWfSheet, doc As Long = Me.OrderWfDocument
        Dim actor = OrderWfActor
        Try
            Me.UseWaitCursor = True
            Dim res As SilaOrderStateResult = Await Task.Run(
                Function() VelratoOrderWorkflowScreenService.RunOrderCommand(connStr, sheet, doc, verb, actor:=actor))
            ' A non-Done outcome with a message shows a warning for PermissionDenied or
            ' NeedsLargeApproval, and information otherwise. An outcome without a message shows
            ' nothing.
            If res.Outcome <> SilaOrderCommandOutcome.Done AndAlso Not String.IsNullOrWhiteSpace(res.Message) Then
                XtraMessageBox.Show(Me, res.Message, "دورة الأوامر",
                    MessageBoxButtons.OK, If(res.Outcome = SilaOrderCommandOutcome.PermissionDenied OrElse
                    res.Outcome = SilaOrderCommandOutcome.NeedsLargeApproval, MessageBoxIcon.Warning, MessageBoxIcon.Information))
            ElseIf res.Outcome = SilaOrderCommandOutcome.Done AndAlso Not String.IsNullOrWhiteSpace(res.Message) Then
                XtraMessageBox.Show(Me, res.Message, "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ' Exceptions are reported here, and control still reaches the refresh below.
            FrmVelratoErrorDetails.ShowFailure("تعذر تنفيذ أمر الدورة. أعد فتح المستند للتحقق من حالته.", ex,
                        "FrmFatora.OrderWorkflowCommand", Me, "", "")
        Finally
            Me.UseWaitCursor = False
        End Try
        ' Runs after every outcome, so the strip shows the state the database now holds.
        Await RefreshOrderWorkflowStripAsync()
    End Sub

    ''' <summary>Create-next actions → open the produced doc in its OWN window.
    ''' The target books are read and the document is created off the UI thread,
    ''' like the state commands above.</summary>
    Private Async Sub BtnOrderWfCreate_Click(sender As Object, e As EventArgs) _
        Handles BtnOrderWfCreateFulfil.Click, BtnOrderWfCreateBill.Click, BtnOrderWfCreateOrder.Click

        ' Requires an active snapshot from the last successful refresh. Clicks before one is
        ' loaded do nothing.
        If _orderWfSnapshot Is Nothing OrElse Not _orderWfSnapshot.Active Then Exit Sub
        ' Any sender other than Fulfil or Bill maps to OrderFromRequest.
        Dim kind As SilaDocumentLinkKind =
            If(sender Is BtnOrderWfCreateFulfil, SilaDocumentLinkKind.Fulfil,
            If(sender Is BtnOrderWfCreateBill, SilaDocumentLinkKind.Bill, SilaDocumentLinkKind.OrderFromRequest))
        ' Bill goes through the invoice creation path with the order as its source.
        ' Every other doc link keeps the straight path below.
        If kind = SilaDocumentLinkKind.Bill Then
            ' The bill path skips the target-book lookup below and refreshes on its own.
            Await OrderWfCreateInvoiceAsync(Me, OrderWfSheet, OrderWfDocument, True)
            Await RefreshOrderWorkflowStripAsync()
            Exit Sub
        End If

        ' The basis sent with the request is Auto on this path.
        Dim kindtype As SilaOrderBillBasis = SilaOrderBillBasis.Auto
        Dim targetBook As Integer = VelratoOrderDocumentFactory.TargetBookType(
            _orderWfSnapshot.BookType, kind)
        Dim extraFulfil As Boolean = False
        ' When nothing remains to fulfil, the operator must confirm the over-receipt. The request
        ' then carries BeyondRemaining = True.
        If kind = SilaDocumentLinkKind.Fulfil AndAlso
            _orderWfSnapshot.RemainingToFulfil <= 0D Then
            ' Fulfilment over-receipt needs the explicit operator confirmation.
            If Not ConfirmOrderWfExtraFulfil(_orderWfSnapshot, targetBook) Then Exit Sub
            extraFulfil = True
        End If

        Dim overrideApproved As Boolean? = Nothing
        Dim connStr As String = OBJ.SQLconn.ConnectionString
        Dim sheet As Long = OrderWfSheet
        Dim doc As Long = OrderWfDocument
        Dim actor = OrderWfActor
        ' Computed on the UI thread and passed to both background calls.
        Dim branchScope As String = VelratoBranchScope.BookCondition("BranchID")

        Try
            Me.UseWaitCursor = True
            Dim targets = Await Task.Run(
                Function() VelratoOrderDocumentFactory.OrderTargetBooks(
                    connStr, targetBook,
                    actor, branchScope))
            ' The cursor is reset before any dialog appears.
            Me.UseWaitCursor = False
            ' With no eligible book the handler explains and returns, which skips the final strip
            ' refresh.
            If targets.Count = 0 Then
                Dim noun As String = OrderWfTypeName(targetBook)
                XtraMessageBox.Show(Me,
                    "لا يوجد دفتر «" & noun & "» داخل دورة الأوامر." & Environment.NewLine &
                    "فعّل «داخل دورة الأوامر» على الدفتر المناسب من شاشة «الدفـاتر المالية».",
                    "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' A single book is used directly, and several open the picker. Cancelling the picker
            ' returns Nothing and aborts without a refresh.
            Dim targetBookDescriptor As VelratoOrderTargetBook = targets(0)
            If targets.Count > 1 Then
                targetBookDescriptor = PickOrderWfBook(Me, targets)
                If targetBookDescriptor Is Nothing Then Exit Sub
            End If

            Me.UseWaitCursor = True
            Dim request = New VelratoOrderCreateRequest With {
                .SourceDocType = sheet,
                .SourceFatoraID = doc,
                .Kind = kind,
                .Basis = kindtype,
                .TargetSheetID = targetBookDescriptor.SheetID,
                .BeyondRemaining = extraFulfil
            }
            ' CreateOrFetch returns Created = False with a message when it does not create a
            ' document.
            Dim res As VelratoOrderCreateResult = Await Task.Run(
                Function() VelratoOrderDocumentFactory.CreateOrFetch(
                    connStr, sheet, doc, request,
                    actor:=actor, branchScope:=branchScope))
            Me.UseWaitCursor = False
            If Not res.Created Then
                XtraMessageBox.Show(Me, res.Message, "دورة الأوامر",
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' The new document opens with the ids the factory returned, not the book that was
                ' requested.
                OpenOrderWorkflowDocument(Me, targetBookDescriptor.BookType, targetBookDescriptor.SheetName, res.TargetSheetID, res.TargetFatoraID)
            End If
        Catch ex As Exception
            ' There is no Finally block, so each exit path resets the cursor itself.
            Me.UseWaitCursor = False
            FrmVelratoErrorDetails.ShowFailure("تعذر إنشاء المستند من الأمر؛ لم يُحفظ شيء.", ex,
                        "FrmFatora.OrderWorkflowCreate", Me, "", "")
        End Try
        ' Reached after success or a caught failure, but not after the early returns above.
        Await RefreshOrderWorkflowStripAsync()
    End Sub

End Class
