' Lets a proforma document be linked to the sales or purchase invoice made from it, and lets that
' link be undone, keeping an order-workflow strip on the form current. Links are recorded as text
' markers in the document's note: ConvertedNoteRegex finds the active "approved as" marker, and
' ReleasedNoteRegex finds "released from" markers left by earlier undos. Del 2 means the proforma
' is locked as converted, and Del 0 means it is editable. Database changes go through
' ExecuteProformaUpdate as conditional UPDATEs, whose affected-row count shows whether the guards
' held. Every change is followed by FatoraID_KeyDown to reload the form. Text and Shown events
' queue workflow refreshes and syncs through BeginInvoke.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Compared with integer literals such as 1, 2, 5 and 17 in this file, and converted with CLng
    ''' or OBJ.ToDec when a number is needed.
    ''' </summary>
    Public Property FormType_Number As Object
    Public Property DocumentType_Sheet As Object


    ''' <summary>
    ''' Matches by case-insensitive ordinal comparison on the SheetName column, so the table must
    ''' have that column; an empty table gives an empty array.
    ''' </summary>
    Private Shared Function NamedRows(table As DataTable, sheetName As String) As DataRow()
        Dim matches As New List(Of DataRow)()
        For Each row As DataRow In table.Rows
            If String.Equals(Convert.ToString(row("SheetName")), sheetName, StringComparison.OrdinalIgnoreCase) Then
                matches.Add(row)
            End If
        Next
        Return matches.ToArray()
    End Function


    ''' <summary>
    ''' Returns the purchase-invoice label when _convertedTargetBook is 2, and the sales-invoice
    ''' label for any other book.
    ''' </summary>
    Private Function ConvertedTargetBookName() As String
        Return If(_convertedTargetBook = 2, "فاتورة مشتريات", "فاتورة مبيعات")
    End Function

    ''' <summary>
    ''' Built from the _convertedTargetSheetName and _convertedTargetFatora fields, so a target must
    ''' be resolved before this is called. Later code compares the "title" and "id" groups of
    ''' ReleasedNoteRegex matches against a sheet name and Num(FatoraID), which makes these two
    ''' bracketed values the marker's identity.
    ''' </summary>
    Private Function ReleasedMarker() As String
        Return "أُلغي ترحيلها من " & ConvertedTargetBookName() & " [ " & _convertedTargetSheetName & " ] رقم: [ " & Num(_convertedTargetFatora) & " ]"
    End Function


    ''' <summary>
    ''' The active-link marker that ConvertedNoteRegex looks for. Like ReleasedMarker, it needs the
    ''' current target fields to be set.
    ''' </summary>
    Private Function ConvertedLine() As String
        Return "تم الإعتماد كـ  [ " & _convertedTargetSheetName & " ] رقم: [ " & Num(_convertedTargetFatora) & " ]"
    End Function

    Private Sub ApplyProformaConversionState()
        ' No stays an Object, so the comparisons below are late-bound numeric comparisons.
        Dim No As Object = OBJ.ToDec(Del.Text, Nothing)

        ' Saving as a final invoice is blocked both for deleted documents (Del 1) and for
        ' converted ones (Del 2), even when the rest of the conversion UI is hidden.
        BtnSaveAsFinalFatora.Enabled = Not (No = 1 OrElse No = 2)
        If Not IsProformaBook() OrElse OBJ.ToDec(FatoraID.Text, Nothing) <= 0 OrElse No <> 2 Then
            HideProformaConversionUi()
            Return
        End If

        ' Once a proforma is converted, its waiting and done actions are frozen until the
        ' conversion is released.
        BtnDocumentWait.Enabled = False
        BtnFatoraDon.Enabled = False
        Dim disposition As ProformaTarget = ResolveConvertedTarget(ReadProformaRow(), ConvertedNoteRegex)
        ' NoPointer means the note has no conversion marker at all, so there is nothing to show or
        ' undo.
        If disposition = ProformaTarget.NoPointer Then
            HideProformaConversionUi()
            Return
        End If

        Dim linkText As String
        If disposition = ProformaTarget.Found Then
            linkText = "رُحّلت إلى " & ConvertedTargetBookName() & " رقم " & _convertedTargetNumber & If(_convertedTargetDeleted, " (محذوفة)", "")
        Else
            ' When the target can't be resolved, the link falls back to the id stored in the note.
            ' It still shows the Undo button, and the undo handler then explains that the invoice
            ' must be found by hand.
            linkText = "رُحّلت إلى فاتورة" & If(_convertedNoteId > 0, " رقم " & Num(_convertedNoteId), "")
        End If

        BtnConvertedLink.Text = linkText
        ' The button is sized to the measured text plus TypeAheadBarcodeLimit pixels of padding,
        ' so long sheet names are not cut off.
        BtnConvertedLink.Width = TextRenderer.MeasureText(linkText, BtnConvertedLink.Appearance.Font).Width + TypeAheadBarcodeLimit
        ' The link is clickable only when it can actually open a live invoice.
        BtnConvertedLink.Enabled = disposition = ProformaTarget.Found AndAlso Not _convertedTargetDeleted
        BtnConvertedLink.Visible = True

        BtnUndoConversion.Visible = True
        BtnUndoConversion.Enabled = True
    End Sub

    Private Sub ShowProformaConvertedNote()
        Dim prefix As String = If(BtnConvertedLink.Visible, BtnConvertedLink.Text & ". ", String.Empty)
        DevExpress.XtraEditors.XtraMessageBox.Show(Me, prefix & "لتعديل هذا المستند اضغط «إلغاء الترحيل».", "رسـالة",
                                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Opens its own short-lived connection using OBJ.SQLconn's connection string. It returns the
    ''' affected-row count, which callers treat as 1 when every WHERE guard held and the row
    ''' changed, and 0 when another user or a stale form state made the update skip.
    ''' </summary>
    Private Function ExecuteProformaUpdate(sql As String, ParamArray parameters() As SqlParameter) As Integer
        Using conn As New SqlConnection(OBJ.SQLconn.ConnectionString)
            conn.Open()
            Using cmd As New SqlCommand(sql, conn)
                cmd.CommandTimeout = TypeAheadBarcodeLimit
                cmd.Parameters.AddRange(parameters)
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Maps Nothing to DBNull.Value so that a missing value is sent to SQL Server as NULL rather
    ''' than failing.
    ''' </summary>
    Private Shared Function Prm(name As String, value As Object) As SqlParameter
        Return New SqlParameter(name, If(value, DBNull.Value))
    End Function

    ''' <summary>
    ''' Reloads the form only when the database already shows the proforma as converted (Del 2), so
    ''' that the displayed document reflects the lock.
    ''' </summary>
    Private Sub ReloadAfterProformaConversion()
        If Not IsProformaBook() Then Return
        Dim row As ProformaRow = ReadProformaRow()
        If row Is Nothing OrElse row.Del <> 2 Then Return
        FatoraID_KeyDown(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns True when the request was dealt with here: by reloading an already converted
    ''' document, warning about several live invoices, or relinking to a returned invoice. Returns
    ''' False otherwise, including when the document is not a saved proforma, is not editable (Del
    ''' 0) in the database, or has no live invoice.
    ''' </summary>
    Private Function ProformaConvertGate() As Boolean
        If Not IsProformaBook() OrElse OBJ.ToDec(FatoraID.Text, Nothing) <= 0 Then Return False
        Dim row As ProformaRow = ReadProformaRow()
        If row Is Nothing OrElse row.Del <> 0 Then
            If row IsNot Nothing AndAlso row.Del = 2 Then
                FatoraID_KeyDown(Nothing, Nothing)
                Return True
            End If
            Return False
        End If

        Dim note As String = If(row.Note, String.Empty)
        Dim marker As Match = Nothing
        Dim target As ProformaTarget = FindLiveInvoiceOfProforma(row, marker)
        If target = ProformaTarget.Ambiguous Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                "لهذا المستند أكثر من فاتورة قائمة. راجع الفواتير وأبقِ واحدة فقط قبل الترحيل.",
                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return True
        End If
        If target <> ProformaTarget.Found Then Return False

        Dim newNote As String
        If marker IsNot Nothing Then
            ' Replaces the matched "released" marker in place with the "approved as" line, so the
            ' note keeps one marker per link. For example, "x [released …57] y" becomes "x
            ' [approved as …57] y".
            newNote = note.Substring(0, marker.Index) & ConvertedLine() & note.Substring(marker.Index + marker.Length)
        Else
            ' With no marker to replace, the line is appended after a newline. A blank or
            ' whitespace-only note is replaced by the line alone.
            newNote = If(note.Trim().Length = 0, String.Empty, note & Environment.NewLine) & ConvertedLine()
        End If
        ' The update is optimistic: it changes the row only if it is still editable (Del 0), its
        ' note is unchanged from what was just read, and the target invoice still exists and is
        ' not deleted. Otherwise it affects 0 rows and only the reload below happens.
        Dim released As Integer = ExecuteProformaUpdate(
            "UPDATE p SET Del=2, FatoraType=1, FatoraNote=@new " & _
            "FROM dbo.TblFatora p " & _
            "WHERE p.FatoraID=@id AND p.DocumentType=@sheet AND p.Del=0 " & _
            "AND ISNULL(CONVERT(nvarchar(max),p.FatoraNote),N'')=@old " & _
            "AND EXISTS(SELECT 1 FROM dbo.TblFatora t WHERE t.FatoraID=@tid AND t.DocumentType=@tsheet AND ISNULL(t.Del,0)<>1)",
            Prm("@new", newNote), Prm("@id", CLng(OBJ.ToDec(FatoraID.Text, Nothing))), Prm("@sheet", CLng(DocumentType_Sheet)),
            Prm("@old", If(row.Note, String.Empty)), Prm("@tid", _convertedTargetFatora), Prm("@tsheet", _convertedTargetSheet))

        ' The target details are copied before the reload, so the history entry and the opened
        ' document use the target found here, whatever the reload leaves in the _convertedTarget
        ' fields.
        Dim tgtBook As String = ConvertedTargetBookName()
        Dim tgtNo As String = _convertedTargetNumber
        Dim tgtFormType As Integer = _convertedTargetBook
        Dim tgtSheetName As String = _convertedTargetSheetName
        Dim tgtSheetId As Long = _convertedTargetSheet
        Dim tgtFtrId As Long = _convertedTargetFatora
        FatoraID_KeyDown(Nothing, Nothing)
        If released = 1 Then
            SetUserHistory(CLng(DocumentType_Sheet), CLng(OBJ.ToDec(FatoraID.Text, Nothing)), "إعادة ربط ترحيل",
                           "ربط [ " & LblTitel.Text & " ] بـ " & tgtBook & " رقم " & tgtNo & " بعد استرجاعها بدل إنشاء فاتورة ثانية")
            DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                "رُحّل هذا المستند من قبل إلى " & tgtBook & " رقم " & tgtNo & " وقد عادت الفاتورة، فلا تُنشأ فاتورة ثانية. فُتحت الفاتورة الموجودة.",
                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            OpenOrderWorkflowDocument(Me, tgtFormType, tgtSheetName, tgtSheetId, tgtFtrId)
        End If
        Return True
    End Function


    ''' <summary>
    ''' Clears and then fills the _convertedTarget fields. For Found results, marker returns the
    ''' "released" marker that points at the target, or Nothing if there is none.
    ''' </summary>
    Private Function FindLiveInvoiceOfProforma(ByVal row As ProformaRow, ByRef marker As Match) As ProformaTarget
        ClearConvertedTarget()
        marker = Nothing
        Dim selfId As Long = OBJ.ToDec(FatoraID.Text, Nothing)
        Dim selfSheet As Long = CLng(DocumentType_Sheet)
        Dim markers As MatchCollection = ReleasedNoteRegex.Matches(If(row.Note, String.Empty))

        ' Only for form types 5 and 17 with an order path: any live book-1 invoice on the same
        ' path counts as this proforma's invoice, excluding the proforma's own row. Zero rows fall
        ' through to the note-marker search below.
        If row.OrderPathID > 0 AndAlso (FormType_Number = 5 OrElse FormType_Number = 17) Then
            Dim found As DataTable = OBJ.GetDataTable(
                "SELECT f.DocumentType AS SheetID, s.DocumentType AS Book, s.SheetName, f.FatoraID, f.DocumentNo, f.Del" &
                " FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType" &
                " WHERE f.OrderPathID=" & Num(row.OrderPathID) & " AND s.DocumentType=1 AND ISNULL(f.Del,0)<>1" &
                " AND NOT (f.DocumentType=" & Num(selfSheet) & " AND f.FatoraID=" & Num(selfId) & ")")
            If Not IsNothing(found) Then
                If found.Rows.Count > 1 Then Return ProformaTarget.Ambiguous
                If found.Rows.Count = 1 Then
                    TakeConvertedTarget(found.Rows(0))
                    ' Scans from the last marker backwards and compares only the id group, so the
                    ' most recent marker for that invoice id is the one rewritten.
                    For i As Integer = markers.Count - 1 To 0 Step -1
                        If markers(i).Groups("id").Value = Num(_convertedTargetFatora) Then
                            marker = markers(i)
                            Exit For
                        End If
                    Next
                    Return ProformaTarget.Found
                End If
            End If
        End If

        ' Newest markers are tried first. For example, with markers for ids 40 and then 57,
        ' invoice 57 is checked before 40. Markers whose id does not parse as a Long are skipped.
        For i As Integer = markers.Count - 1 To 0 Step -1
            Dim candidate As Match = markers(i)
            Dim candidateId As Long
            If Not Long.TryParse(candidate.Groups("id").Value, Nothing, System.Globalization.CultureInfo.InvariantCulture, candidateId) Then Continue For
            Dim live As DataTable = OBJ.GetDataTable(
                "SELECT f.DocumentType AS SheetID, s.DocumentType AS Book, s.SheetName, f.FatoraID, f.DocumentNo, f.Del" &
                " FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType" &
                " WHERE f.FatoraID=" & Num(candidateId) & " AND s.DocumentType IN (1,2) AND ISNULL(f.Del,0)<>1")
            If IsNothing(live) Then Continue For
            ' The query matches only on FatoraID, which can repeat across sheets, so rows are
            ' narrowed to the sheet named in the marker's title.
            Dim matches() As DataRow = NamedRows(live, candidate.Groups("title").Value)
            If matches.Length > 1 Then Return ProformaTarget.Ambiguous
            If matches.Length = 1 Then
                TakeConvertedTarget(matches(0))
                marker = candidate
                Return ProformaTarget.Found
            End If
        Next

        Return ProformaTarget.NotFound
    End Function

    Private Sub BtnConvertedLink_Click(sender As Object, e As EventArgs) Handles BtnConvertedLink.Click
        ' The target is resolved again on click because it may have been deleted since the form
        ' was drawn. If so, the UI is refreshed instead of opening a dead document.
        If ResolveConvertedTarget(ReadProformaRow(), ConvertedNoteRegex) <> ProformaTarget.Found OrElse _convertedTargetDeleted Then
            ApplyProformaConversionState()
            Return
        End If
        OpenOrderWorkflowDocument(Me, _convertedTargetBook, _convertedTargetSheetName, _convertedTargetSheet, _convertedTargetFatora)
    End Sub

    Private Sub BtnUndoConversion_Click(sender As Object, e As EventArgs) Handles BtnUndoConversion.Click
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseAction(Me) Then Return
        ' The form's own state must show a saved proforma in the converted state (Del 2) before
        ' anything else is checked.
        If Not IsProformaBook() OrElse OBJ.ToDec(FatoraID.Text, Nothing) <= 0 OrElse OBJ.ToDec(Del.Text, Nothing) <> 2 Then Return
        If Not ProformaUndoAllowed() Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "لا تتوفر صلاحية تعديل هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim row As ProformaRow = ReadProformaRow()
        ' The database row is checked again, since another session may already have released or
        ' changed the document.
        If row Is Nothing OrElse row.Del <> 2 Then
            FatoraID_KeyDown(Nothing, Nothing)
            Return
        End If
        If ResolveConvertedTarget(row, ConvertedNoteRegex) <> ProformaTarget.Found Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                "تعذر معرفة الفاتورة التي رُحّل إليها هذا المستند. ابحث عنها في الفواتير واحذفها، ثم أعد فتح هذا المستند.",
                "إلغاء الترحيل", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' A live target cannot be released directly. The user is sent to delete it, and
        ' _convertedWatchReturn makes FrmFatora_ProformaActivated finish the release when they
        ' come back to this form.
        If Not _convertedTargetDeleted Then
            _convertedWatchReturn = True
            DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                "لإلغاء الترحيل: علّق " & ConvertedTargetBookName() & " رقم " & _convertedTargetNumber & " ثم احذفها من شاشتها." & Environment.NewLine &
                "بعد حذفها يعود هذا المستند قابلًا للتعديل.",
                "إلغاء الترحيل", MessageBoxButtons.OK, MessageBoxIcon.Information)
            OpenOrderWorkflowDocument(Me, _convertedTargetBook, _convertedTargetSheetName, _convertedTargetSheet, _convertedTargetFatora)
            Return
        End If

        ' The target is already deleted, which the release UPDATE also requires (t.Del=1).
        ReleaseProformaConversion(row)
    End Sub

    Private Function ProformaUndoAllowed() As Boolean
        ' Allowed for user 0, or when the form type grants either the "Cancel" action or the edit
        ' action returned by EditActionFor(False, 0L).
        Return CBool(OBJ.ToDec(User, Nothing) = 0 OrElse
                     SilaPermissionEvaluator.CanExecuteDocument(CLng(FormType_Number), "Cancel", False) OrElse
                     SilaPermissionEvaluator.CanExecuteDocument(CLng(FormType_Number),
                         VelratoDocumentStateAction.EditActionFor(False, 0L), False))
    End Function

    ''' <summary>
    ''' Completes an undo begun in BtnUndoConversion_Click. The watch is dropped once the document
    ''' is no longer converted or the target is gone. It stays set while the target is still live or
    ''' can't be resolved, so later activations check again.
    ''' </summary>
    Private Sub FrmFatora_ProformaActivated(sender As Object, e As EventArgs) Handles Me.Activated
        If Not _convertedWatchReturn OrElse IsDisposed OrElse Disposing OrElse IsLoadingInvoice Then Return
        If Not IsProformaBook() OrElse OBJ.ToDec(Del.Text, Nothing) <> 2 Then
            _convertedWatchReturn = False
            Return
        End If
        Dim row As ProformaRow = ReadProformaRow()
        If row Is Nothing OrElse row.Del <> 2 Then
            _convertedWatchReturn = False
            Return
        End If
        If ResolveConvertedTarget(row, ConvertedNoteRegex) = ProformaTarget.Found Then
            If _convertedTargetDeleted Then
                _convertedWatchReturn = False
                ReleaseProformaConversion(row)
            End If
        End If
    End Sub

    Private Sub ReleaseProformaConversion(ByVal row As ProformaRow)
        Dim pid As Long = OBJ.ToDec(FatoraID.Text, Nothing)
        Dim note0 As String = If(row.Note, String.Empty)

        Dim newNote As String
        Dim marker As Match = LastMatch(ConvertedNoteRegex, note0)
        ' The last "approved as" marker is turned into a "released" marker, which
        ' FindLiveInvoiceOfProforma and ConfirmRestoreOfSupersededInvoice read later. With no
        ' marker, the released text is appended.
        If marker.Success Then
            newNote = note0.Substring(0, marker.Index) & ReleasedMarker() & note0.Substring(marker.Index + marker.Length)
        Else
            newNote = If(note0.Trim().Length = 0, String.Empty, note0 & Environment.NewLine) & ReleasedMarker()
        End If

        Dim released As Integer
        Try
            ' The row is reopened (Del 0) only if it is still converted, its note is unchanged,
            ' the target row is deleted (Del 1), and no other live book-1 or book-2 invoice shares
            ' its order path. When OrderPathID is NULL, the path check passes on its own.
            released = ExecuteProformaUpdate(
                "UPDATE p SET Del=0, FatoraNote=@new " & _
                "FROM dbo.TblFatora p " & _
                "WHERE p.FatoraID=@id AND p.DocumentType=@sheet AND p.Del=2 " & _
                "AND ISNULL(CONVERT(nvarchar(max),p.FatoraNote),N'')=@old " & _
                "AND EXISTS(SELECT 1 FROM dbo.TblFatora t WHERE t.FatoraID=@tid AND t.DocumentType=@tsheet AND t.Del=1) " & _
                "AND NOT EXISTS(SELECT 1 FROM dbo.TblFatora x JOIN dbo.TblSheet xs ON xs.SheetID=x.DocumentType " & _
                "WHERE p.OrderPathID IS NOT NULL AND x.OrderPathID=p.OrderPathID " & _
                "AND xs.DocumentType IN (1,2) AND ISNULL(x.Del,0)<>1)",
                Prm("@new", newNote), Prm("@id", pid), Prm("@sheet", CLng(DocumentType_Sheet)), Prm("@old", note0),
                Prm("@tid", _convertedTargetFatora), Prm("@tsheet", _convertedTargetSheet))
        Catch unmove As Exception
            ' On failure the form is not reloaded, and the user is asked to reopen it, because it
            ' is unclear whether the UPDATE was applied.
            FrmVelratoErrorDetails.ShowFailure(
                "تعذر إلغاء الترحيل. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", unmove,
                "FrmFatora.ReleaseProformaConversion", Me, unmove.Message, "")
            Return
        End Try
        ' History is written only when the guarded update actually changed the row. The reload
        ' runs either way, so the form shows whatever the database now holds.
        If released = 1 Then
            SetUserHistory(CLng(DocumentType_Sheet), pid, "إلغاء ترحيل",
                           "إلغاء ترحيل [ " & LblTitel.Text & " ] رقم: [ " & pid & " ] عند الساعة: " & Now & " ")
        End If
        FatoraID_KeyDown(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns True as soon as any "released" marker in the note points to a live book-1 or book-2
    ''' invoice whose sheet name matches the marker title and which is not the given invoice.
    ''' Unparsable ids and empty query results are skipped.
    ''' </summary>
    Private Function AnotherLiveInvoiceOfFreeProforma(ByVal note As String, ByVal thisId As Long, ByVal thisName As String) As Boolean
        For Each marker As Match In ReleasedNoteRegex.Matches(note)
            Dim candidateId As Long
            If Not Long.TryParse(marker.Groups("id").Value, Nothing, System.Globalization.CultureInfo.InvariantCulture, candidateId) Then Continue For
            Dim live As DataTable = OBJ.GetDataTable(
                "SELECT f.DocumentType AS SheetID, s.DocumentType AS Book, s.SheetName, f.FatoraID, f.DocumentNo, f.Del" &
                " FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType" &
                " WHERE f.FatoraID=" & Num(candidateId) & " AND s.DocumentType IN (1,2) AND ISNULL(f.Del,0)<>1")
            If IsNothing(live) Then Continue For
            For Each row As DataRow In NamedRows(live, marker.Groups("title").Value)
                If CLng(OBJ.ToDec(row("FatoraID"), Nothing)) <> thisId OrElse
                   Not String.Equals(Convert.ToString(row("SheetName")), thisName, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function


    ''' <summary>
    ''' For invoices (form types 1 and 2), decides whether restoring this invoice may go ahead. It
    ''' returns True without asking unless a proforma earlier released from this invoice has since
    ''' moved on, in which case the user's Yes/No answer is returned.
    ''' </summary>
    Private Function ConfirmRestoreOfSupersededInvoice() As Boolean
        If FormType_Number <> 1 AndAlso FormType_Number <> 2 Then Return True
        Dim PID As Long = OBJ.ToDec(FatoraID.Text, Nothing)
        Dim selfSheet As Long = CLng(DocumentType_Sheet)
        Dim candidates As DataTable = OBJ.GetDataTable(
            "SELECT p.FatoraID, p.OrderPathID, p.FatoraNote, p.Del" &
            " FROM TblFatora p JOIN TblSheet s ON s.SheetID=p.DocumentType" &
            " WHERE s.DocumentType IN (5,13,17,18) AND p.Del IN (0,2) AND p.FatoraNote LIKE N'%أُلغي ترحيلها%'")
        If IsNothing(candidates) OrElse candidates.Rows.Count = 0 Then Return True

        Dim thisName As String = Convert.ToString(OBJ.GetValue(
            "SELECT SheetName FROM TblSheet WHERE SheetID=" & Num(selfSheet), "SheetName"))
        Dim thisPath As Long = CLng(OBJ.ToDec(OBJ.GetValue(
            "SELECT OrderPathID FROM TblFatora WHERE FatoraID=" & Num(PID) & " AND DocumentType=" & Num(selfSheet), "OrderPathID"), Nothing))

        For Each row As DataRow In candidates.Rows
            Dim note As String = Convert.ToString(row("FatoraNote"))
            Dim liveRow As Boolean = CLng(OBJ.ToDec(row("Del"), Nothing)) = 0
            Dim last As Match = LastMatch(ConvertedNoteRegex, note)
            ' A converted proforma (Del 2) without an "approved as" marker gives no link to
            ' compare, so it is skipped.
            If Not (liveRow OrElse last.Success) Then Continue For
            ' The proforma's current link already points at this invoice, so restoring it does not
            ' create a second invoice.
            If last.Success AndAlso last.Groups("id").Value = Num(PID) AndAlso
               String.Equals(last.Groups("title").Value, thisName, StringComparison.OrdinalIgnoreCase) Then Continue For

            For Each marker As Match In ReleasedNoteRegex.Matches(note)
                If marker.Groups("id").Value <> Num(PID) Then Continue For
                Dim sameForm As Boolean = String.Equals(marker.Groups("title").Value, thisName, StringComparison.OrdinalIgnoreCase)
                ' The order path is a second way to match, which covers a marker whose sheet title
                ' differs but whose id matches.
                Dim sameTraceRow As Boolean = thisPath > 0 AndAlso CLng(OBJ.ToDec(row("OrderPathID"), Nothing)) = thisPath
                If sameForm OrElse sameTraceRow Then
                    ' An editable proforma with no other live invoice would simply get this
                    ' invoice back. For example, a proforma at Del 0 whose only released marker
                    ' names this invoice is skipped without asking.
                    If liveRow AndAlso Not AnotherLiveInvoiceOfFreeProforma(note, PID, thisName) Then Continue For
                    Return DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                        "هذه الفاتورة كانت مرحّلة من المستند المبدئي رقم " & Num(CLng(OBJ.ToDec(row("FatoraID"), Nothing))) & "، ثم رُحّل المستند إلى فاتورة أخرى." & Environment.NewLine &
                        "باسترجاعها يصير لهذا المستند فاتورتان. هل تتابع؟", "استرجاع المستند",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes
                End If
            Next
        Next
        Return True
    End Function

    Private ReadOnly Property OrderWfBookType() As Integer
        Get
            ' Each of these properties converts the current form state on every read, so it always
            ' reflects the document now loaded.
            Return CInt(OBJ.ToDec(FormType_Number, Nothing))
        End Get
    End Property
    Private ReadOnly Property OrderWfSheet() As Long
        Get
            Return CLng(OBJ.ToDec(DocumentType_Sheet, Nothing))
        End Get
    End Property
    Private ReadOnly Property OrderWfDocument() As Long
        Get
            Return CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        End Get
    End Property
    Private Shared ReadOnly Property OrderWfActor() As Long
        Get
            Return CLng(OBJ.ToDec(User, Nothing))
        End Get
    End Property

    Private Function OrderWfActive() As Boolean
        ' The snapshot counts only when it is active and belongs to this form's sheet.
        Return _orderWfSnapshot IsNot Nothing AndAlso _orderWfSnapshot.Active AndAlso _orderWfSnapshot.SheetID = OrderWfSheet
    End Function

    Private Sub OrderWorkflowDocumentChanged() Handles Del.TextChanged, FatoraID.TextChanged, DocumentWait.TextChanged, Me.Shown
        If IsDisposed OrElse Not IsHandleCreated Then Return
        Dim documentKey As String = OrderWfSheet.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                                    ":" & OrderWfDocument.ToString(System.Globalization.CultureInfo.InvariantCulture)
        ' The document key is followed by ":" so that key "7:12" can't prefix-match state
        ' "7:120:…".
        Dim state As String = documentKey & ":" & DocumentWait.Text.Trim() & ":" & Del.Text.Trim()
        ' A sync is queued only when the same document's wait or Del value changes. For example,
        ' "7:120:0:0" to "7:120:0:2" syncs, but loading document 121 only records the new state.
        Dim statusChanged As Boolean = _orderWfLastState.StartsWith(documentKey & ":", StringComparison.Ordinal) AndAlso
                                       Not String.Equals(_orderWfLastState, state, StringComparison.Ordinal)
        _orderWfLastState = state
        If statusChanged AndAlso OrderWfActive() AndAlso OrderWfDocument > 0 Then
            QueueOrderWorkflowSync(Nothing)
        End If
        QueueOrderWorkflowRefresh()
    End Sub

    Private Sub QueueOrderWorkflowRefresh()
        ' While _orderWfRefreshQueued is set, further requests are dropped, so a burst of text
        ' changes leads to one queued run. BeginInvoke needs a window handle, hence the handle
        ' check.
        If InvoiceInitialLoadPending OrElse _orderWfRefreshQueued OrElse IsDisposed OrElse Not IsHandleCreated Then Return
        _orderWfRefreshQueued = True
        BeginInvoke(New MethodInvoker(AddressOf RunQueuedOrderWorkflowRefresh))
    End Sub
    Private Sub FrmFatora_OrderWorkflowActivated(sender As Object, e As EventArgs) Handles Me.Activated
        If _orderWfStripLoading Then Return
        ' On reactivation the strip is refreshed when workflow is active, or when the last read
        ' failed and should be retried. This applies only to saved documents not marked deleted
        ' (Del "1").
        If OrderWfActive() OrElse _orderWfReadFailed Then
            If OrderWfDocument > 0 AndAlso Del.Text.Trim() <> "1" Then QueueOrderWorkflowRefresh()
        End If
    End Sub

End Class
