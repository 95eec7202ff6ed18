Imports System.ComponentModel
Imports System.Globalization
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Net.Security
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Data.SqlClient
Imports DevExpress.XtraReports
Imports DevExpress.XtraEditors
Imports ExcelDataReader
Imports ExcelDataReader.Log
Imports Bunifu.Framework
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    '--- Note shown when some marble details could not be copied.

    '--- Neutral note for books that have no marble pricing/measurement data.

    '--- Note shown when copied lines are returned and marble wages reversed.


    '--- Remembered size and placement policy for the invoice window (views only).
    '--- True while the open rule says "POS book" (small window); used to spot a toggle.
    '--- Window state the form currently shows (echo filter for the user-resize log).

    '--- Optional preference hooks; Nothing keeps the stored preferences.
    Friend Property WindowPrefsReader As Func(Of String)
    Friend Property WindowPrefsWriter As Action(Of String)


    '============================================================================
    '--- Invoice-window remembering (views only; never the database).
    '============================================================================

    Private Sub InitializeInvoiceWindowSize()
        '--- Keep the designed bounds the controls were laid out against.
        _windowDesignSize = Me.Size
        '--- Opening policy: each slot remembers its own last size, so every
        '--- order opens the way it was left.
        SizeInvoiceWindowForOpen()
    End Sub

    Friend Sub SizeInvoiceWindowForOpen()
        '--- Size the window by the remembered policy on the opener's monitor.
        Dim maximized As Boolean
        Try
            ' Only the size is taken here; the maximized state is applied later in
            ' PlaceInvoiceWindow.
            Me.Size = DecideInvoiceWindow(InvoiceOpenerWorkingArea(), maximized).Size
            _windowAutoSize = Me.Size
        Catch
            '--- Fall through; the generic placement still runs.
        End Try
    End Sub

    Private Shared Function InvoiceOpenerWorkingArea() As Rectangle
        '--- The invoice opens on the monitor of the window that opened it.
        Try
            ' Used while the invoice is not yet shown, when the active form is the one opening it.
            Dim opener As Form = Form.ActiveForm
            If opener IsNot Nothing AndAlso Not opener.IsDisposed Then
                Return Screen.FromControl(opener).WorkingArea
            End If
        Catch
            '--- Fall through to the primary screen.
        End Try
        Return Screen.PrimaryScreen.WorkingArea
    End Function

    Private Function ReadWindowPrefs() As String
        Try
            If WindowPrefsReader IsNot Nothing Then Return WindowPrefsReader.Invoke()
            Return VelratoInvoiceWindowPreferences.ReadStored()
        Catch
            ' Failures return an empty string instead of throwing.
            Return ""
        End Try
    End Function
    Private Sub UpdateWindowPrefs(transform As Func(Of String, String))
        Try
            If WindowPrefsWriter IsNot Nothing Then
                ' With hooks, the read-transform-write runs through them; otherwise the store
                ' applies the transform itself.
                WindowPrefsWriter.Invoke(transform(ReadWindowPrefs()))
            Else
                VelratoInvoiceWindowPreferences.UpdateStored(transform)
            End If
        Catch
            '--- A failed remember must never break opening an invoice.
        End Try
    End Sub

    Private Function WindowBookKey() As String
        Try
            ' An empty key means no per-book flag can be read or written: no connection, or sheet
            ' 0.
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)) = 0 Then Return ""
            ' The key combines connection string, user and sheet, so each database, user and book
            ' has its own flag.
            Return VelratoInvoiceSidePanelPreferences.CreateKey(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(User, Nothing)), CLng(DocumentType_Sheet))
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Picks the slot on every call, so after a POS/other toggle the window takes that slot's
    ''' remembered size and the other slot is never overwritten. Nothing here writes preferences; a
    ''' stored result is only read.
    ''' </summary>
    Private Function DecideInvoiceWindow(work As Rectangle, ByRef maximized As Boolean) As Rectangle
        '--- Evaluate the per-book slot every time the window is sized, so a toggle
        '--- between POS and other books switches the slot and brings its remembered
        '--- size without ever overwriting the other slot.
        Dim prefs As String = ReadWindowPrefs()
        Dim book As String = WindowBookKey()
        ' The POS slot applies when the sheet flag is 1 or the stored per-book flag marks this
        ' book as POS.
        Dim pos As Boolean = Sheet_Fatora_POS = 1 OrElse VelratoInvoiceWindowPreferences.IsPosBook(prefs, book)
        _windowSlotPos = pos
        Dim stored As SilaInvoiceWindowChoice
        Dim remembered As Boolean =
            VelratoInvoiceWindowPreferences.TryRead(prefs, pos, stored)
        Return VelratoInvoiceWindowPreferences.Resolve(
            _windowDesignSize, work, remembered, stored, maximized)
    End Function

    Private Sub CurrentWindowChoice(ByRef normalSize As Size, ByRef maximized As Boolean)
        ' RestoreBounds gives the normal size while the window is maximized.
        normalSize = If(Me.WindowState = FormWindowState.Normal, Me.Size, Me.RestoreBounds.Size)
        maximized = Me.WindowState = FormWindowState.Maximized
    End Sub

    Private Sub RememberAppliedWindow()
        Dim appliedSize As Size
        Dim maximized As Boolean
        CurrentWindowChoice(appliedSize, maximized)
        _windowAppliedSize = appliedSize
        _windowAppliedMax = maximized
    End Sub

    Private Sub ReapplyInvoiceWindowForBook()
        '--- Called when the per-book flag crosses to its opposite, so a toggle
        '--- flips the size and leaves the other slot's untouched. It defers to
        '--- the user once they have resized the window.
        Dim maximized As Boolean
        If _windowTracking AndAlso Not _windowUserChanged AndAlso Me.MdiParent Is Nothing AndAlso Me.TopLevel AndAlso Not Me.IsDisposed Then
            Dim pos As Boolean = Sheet_Fatora_POS = 1
            ' A minimized window is skipped because its bounds cannot be set meaningfully.
            If pos <> _windowSlotPos AndAlso Not Me.WindowState = FormWindowState.Minimized Then
                Dim book As String = WindowBookKey()
                ' The book flag is written before deciding, so the slot it reads agrees with the
                ' new sheet flag; otherwise a book stored as POS would keep the POS slot.
                UpdateWindowPrefs(Function(prefs) VelratoInvoiceWindowPreferences.WithBook(prefs, book, pos))
                Try
                    _windowPlacing = True
                    Dim work As Rectangle =
                        Screen.FromControl(Me).WorkingArea
                    Dim normal As Rectangle =
                        DecideInvoiceWindow(work, maximized)
                    '--- Turning this flag on from a maximized window restores it; then
                    '--- size the normal bounds while that can still take effect (a
                    '--- maximized window ignores a Bounds change).
                    If Not maximized AndAlso Me.WindowState = FormWindowState.Maximized Then
                        Me.WindowState = FormWindowState.Normal
                    End If
                    ' Normal bounds are set before maximizing, so a later restore returns to the
                    ' remembered size.
                    If Me.WindowState = FormWindowState.Normal Then Me.Bounds = normal
                    If maximized Then Me.WindowState = FormWindowState.Maximized
                    ' Records the result as applied, so the echo of this change is not taken as a
                    ' user resize.
                    RememberAppliedWindow()
                Catch
                Finally
                    _windowPlacing = False
                End Try
            End If
        End If
    End Sub

    Private Sub PlaceInvoiceWindow()
        '--- Places a loose window (not an MDI child, not pinned inside a form) on
        '--- the opener's monitor with the size the remembered policy decides.
        Dim maximized As Boolean
        If Me.WindowState = FormWindowState.Normal AndAlso Me.MdiParent Is Nothing AndAlso Me.TopLevel Then
            '--- The live owner's monitor; without one, the active window's or the primary screen.
            Dim opener As Form = If(Me.Owner IsNot Nothing AndAlso Not Me.Owner.IsDisposed AndAlso Not Me.Owner.WindowState = FormWindowState.Minimized, Me.Owner, Nothing)
            Dim work As Rectangle =
                If(opener Is Nothing,
                   InvoiceOpenerWorkingArea(),
                   Screen.FromControl(opener).WorkingArea)
            If Me.StartPosition = FormStartPosition.Manual Then
                '--- A manual placement is replaced only while the window still has the
                '--- automatic size and sits centred on the working area (within two
                '--- pixels); any other manual placement is kept.
                Dim defaultPlace As Boolean =
                    Math.Abs(Me.Left - work.Left - (work.Right - Me.Right)) <= 2 AndAlso
                    Math.Abs(Me.Top - work.Top - (work.Bottom - Me.Bottom)) <= 2
                If Me.Size <> _windowAutoSize OrElse Not defaultPlace Then
                    ' This early return leaves tracking off, so user resizes in this open are
                    ' neither saved nor reapplied over.
                    Return
                End If
            End If
            _windowPlacing = True
            Try
                Me.StartPosition = FormStartPosition.Manual
                Me.Bounds = DecideInvoiceWindow(work, maximized)
                If maximized Then
                    Me.WindowState = FormWindowState.Maximized
                End If
                RememberAppliedWindow()
            Finally
                _windowPlacing = False
                ' Tracking starts even if placement throws, so user changes from here on are
                ' recorded.
                _windowTracking = True
            End Try
        End If
    End Sub
    Protected Overrides Sub OnResizeEnd(e As EventArgs)
        '--- A real user drag.
        MyBase.OnResizeEnd(e)
        NoteUserWindowChange()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)
        '--- Button restore/maximize arrive as SC_RESTORE/SC_MAXIMIZE WM_SYSCOMMANDs.
        If m.Msg = 274 Then
            Select Case m.WParam.ToInt64() And &HFFF0
                Case &HF030, &HF120
                    NoteUserWindowChange()
            End Select
        End If
    End Sub

    Private Sub InvoiceWindowClosedSave(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        '--- A refused reference tears the window down; that disposal never
        '--- speaks for the user.
        If Not _referenceRefused Then NoteUserWindowChange()
    End Sub

    Private Sub NoteUserWindowChange()
        '--- Remember a user resize/restore/maximize and lock out reapply for THIS
        '--- open. Transitions performed by this form run inside the placing flag
        '--- and stay unrecorded.
        Dim normal As Size
        Dim maximized As Boolean
        If _windowTracking AndAlso Not _windowPlacing AndAlso Me.MdiParent Is Nothing AndAlso Me.TopLevel AndAlso
           Not Me.WindowState = FormWindowState.Minimized Then
            Try
                CurrentWindowChoice(normal, maximized)
                ' Matches the state this form applied itself, so there is nothing new to save.
                If normal = _windowAppliedSize AndAlso maximized = _windowAppliedMax Then Return
                _windowUserChanged = True
                _windowAppliedSize = normal
                _windowAppliedMax = maximized
                '--- The size the user chose is saved for the slot it was chosen in,
                '--- so it outlives the session yet never crosses between the two
                '--- windows.
                Dim pos As Boolean = Sheet_Fatora_POS = 1
                Dim choice As New SilaInvoiceWindowChoice
                choice.Width = normal.Width
                choice.Height = normal.Height
                choice.Maximized = maximized
                Dim book As String = WindowBookKey()
                UpdateWindowPrefs(Function(prefs) VelratoInvoiceWindowPreferences.WithBook(VelratoInvoiceWindowPreferences.WithChoice(prefs, pos, choice), book, pos))
            Catch
            End Try
        End If
    End Sub

    Private Function AskWagesTechnician(technicians As DataTable) As Long?
        '--- With one technician or none there is nothing to choose.
        If technicians.Rows.Count <= 1 Then Return 0L
        Dim choices As New DataTable
        choices.Columns.Add("Id", GetType(Long))
        choices.Columns.Add("Name", GetType(String))
        choices.Rows.Add(0L, "كل الفنيين")
        For Each row As DataRow In technicians.Rows
            choices.Rows.Add(CLng(row("WorkerTreeID")), Convert.ToString(row("WorkerName")))
        Next
        Using editor As New LookUpEdit
            editor.Properties.DataSource = choices
            editor.Properties.ValueMember = "Id"
            editor.Properties.DisplayMember = "Name"
            editor.Properties.Columns.Add(New LookUpColumnInfo("Name"))
            editor.Properties.ShowHeader = False
            editor.Properties.ShowFooter = False
            editor.Properties.NullText = String.Empty
            editor.EditValue = 0L
            editor.RightToLeft = RightToLeft.Yes
            Dim args As New XtraInputBoxArgs
            args.Caption = RptMarbleWagesSheet.ModeCaption(VelratoMarbleWagesSheetMode.Internal)
            args.Prompt = "اختر الفني"
            args.Editor = editor
            args.DefaultResponse = 0L
            args.Owner = Me
            Dim value As Object = XtraInputBox.Show(args)
            ' A cancelled box returns Nothing, which is distinct from 0 (all technicians).
            If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
            Return Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    Public Shared Function CopyKeepsSourceQuantity(hasMarbleGroup As Boolean, altol As Decimal, alard As Decimal, alertefa As Decimal, aladad As Decimal) As Boolean
        '--- A copied line keeps its source quantity only when it should be sold
        '--- in full: marble lines and unmeasured lines. Lines whose measurements
        '--- were actually entered come back empty for re-entry.
        Return hasMarbleGroup OrElse (altol = 0D AndAlso alard = 0D AndAlso alertefa = 0D AndAlso aladad = 0D)
    End Function

    Private Function BuildCopyLineMap(sourceLines As List(Of Long), sourceItems As List(Of Long), newInvoice As Long, newSheet As Long) As Dictionary(Of Long, Long)
        If sourceLines Is Nothing OrElse sourceLines.Count = 0 OrElse newInvoice <= 0 Then Return Nothing
        Dim copied As DataTable = OBJ.GetDataTable("SELECT IDNumber, ItemID FROM TblFatoraHaraka WHERE FatoraID=" & newInvoice.ToString(Globalization.CultureInfo.InvariantCulture) & " AND DocumentType=" & newSheet.ToString(Globalization.CultureInfo.InvariantCulture) & " ORDER BY IDNumber")
        ' Any difference in line count or item order gives Nothing rather than a partial or
        ' misaligned map.
        If copied Is Nothing OrElse copied.Rows.Count <> sourceLines.Count Then Return Nothing
        Dim mapping As New Dictionary(Of Long, Long)
        For index As Integer = 0 To copied.Rows.Count - 1
            If CLng(OBJ.ToDec(copied.Rows(index)("ItemID"), Nothing)) <> sourceItems(index) Then Return Nothing
            mapping(sourceLines(index)) = CLng(OBJ.ToDec(copied.Rows(index)("IDNumber"), Nothing))
        Next
        Return mapping
    End Function

    Private Function CopyMarbleAfterInvoiceCopy(map As Dictionary(Of Long, Long), newInvoice As Long, newSheet As Long, targetFormType As Long) As String
        Dim notices As New List(Of String)
        Dim sourceInvoice As Long = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim sourceSheet As Long = CLng(DocumentType_Sheet)
        ' Without a line map neither marble details, percentages nor gifts are copied; only the
        ' partial notice is returned.
        If map Is Nothing Then
            notices.Add(MarbleCopyPartialNotice)
            Return String.Join(vbCrLf, notices)
        End If
        Dim connectionString As String = OBJ.SQLconn.ConnectionString
        Try
            Dim userNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            Dim scopeIdentity As String = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
            Dim marbleService As New SilaMarbleFactoryService(connectionString, userNumber, MarbleCompanyGuard(connectionString, userNumber, scopeIdentity))
            Dim result As SilaMarbleCloneResult = marbleService.CloneInvoiceDetails(sourceInvoice, sourceSheet, newInvoice, newSheet, map, Nothing)
            If Not result.TargetSupportsMarble Then
                notices.Add(MarbleCopyNotSupportedNotice)
            ElseIf result.GroupsSkipped > 0 Then
                notices.Add(MarbleCopyPartialNotice)
            End If
            ' The return notice is added only for target form type 3, and only when marble groups
            ' were actually cloned.
            If result.TargetSupportsMarble AndAlso result.GroupsCloned > 0 AndAlso targetFormType = 3 Then
                notices.Add(MarbleCopyReturnNotice)
            End If
        Catch ex As Exception
            '--- The invoice lines are already copied; marble is an enhancement and
            '--- must never surface as a failed copy.
            notices.Add(MarbleCopyPartialNotice)
        End Try
        If Not CopyInvoicePercentages(map, sourceInvoice, sourceSheet, newInvoice, newSheet) Then
            notices.Add(MarbleCopyPartialNotice)
        End If
        RepointCopiedGifts(map, sourceInvoice, sourceSheet, newInvoice, newSheet)
        ' Several steps can add the same partial notice; Distinct shows it once.
        Return String.Join(vbCrLf, notices.Distinct())
    End Function

    Private Function CopyInvoicePercentages(map As Dictionary(Of Long, Long),
                                            srcInvoice As Long, srcSheet As Long,
                                            newInvoice As Long, newSheet As Long) As Boolean
        '--- Line-linked measurement percentages carry the old header line id;
        '--- FatoraHarakaID is remapped to the target header line. Group/system
        '--- percentages (NULL line) pass through unchanged.
        If map.Count > 900 Then Return False
        Dim numberText As Func(Of Long, String) = Function(value As Long) value.ToString(Globalization.CultureInfo.InvariantCulture)
        ' An empty map still needs one row so the VALUES list stays valid SQL.
        Dim valueRows As String = If(map.Count = 0,
                                     "(CONVERT(bigint,0),CONVERT(bigint,0))",
                                     String.Join(",", map.Select(Function(pair) "(" & numberText(pair.Key) & "," & numberText(pair.Value) & ")")))
        '--- Older databases without the line-link columns copy the basic columns only.
        Dim copyCommand As String = "INSERT dbo.TblFatoraNisba(FatoraID,DocumentType,TreeID,NisbaQema,NisbaNote,ItemID,ItemNisbaID,FatoraHarakaID) " &
                                    "SELECT " & numberText(newInvoice) & "," & numberText(newSheet) & ",r.TreeID,r.NisbaQema,r.NisbaNote,r.ItemID,r.ItemNisbaID,m.NewID " &
                                    "FROM dbo.TblFatoraNisba r LEFT JOIN (VALUES " & valueRows & ") m(OldID,NewID) ON m.OldID=r.FatoraHarakaID " &
                                    "WHERE r.FatoraID=" & numberText(srcInvoice) & " AND r.DocumentType=" & numberText(srcSheet) &
                                    " AND (r.FatoraHarakaID IS NULL OR m.NewID IS NOT NULL)"
        Dim pre20260818 As String = "INSERT dbo.TblFatoraNisba(FatoraID,DocumentType,TreeID,NisbaQema,NisbaNote) " &
                                    "SELECT " & numberText(newInvoice) & "," & numberText(newSheet) & ",r.TreeID,r.NisbaQema,r.NisbaNote FROM dbo.TblFatoraNisba r " &
                                    "WHERE r.FatoraID=" & numberText(srcInvoice) & " AND r.DocumentType=" & numberText(srcSheet)
        ' Each INSERT runs through sp_executesql so SQL Server compiles it only on the branch
        ' taken; a statement naming columns the table lacks would otherwise fail the whole batch.
        ' Quotes are doubled to survive the N'...' literal.
        Dim command As String = "IF OBJECT_ID(N'dbo.TblFatoraNisba') IS NOT NULL " &
                                "BEGIN IF COL_LENGTH(N'dbo.TblFatoraNisba',N'ItemNisbaID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraNisba',N'FatoraHarakaID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraNisba',N'ItemID') IS NOT NULL " &
                                "EXEC sys.sp_executesql N'" & copyCommand.Replace("'", "''") & "' " &
                                "ELSE EXEC sys.sp_executesql N'" & pre20260818.Replace("'", "''") & "' END"
        ' Success is read as a blank reply from SqlCommand.
        Return String.IsNullOrWhiteSpace(OBJ.SqlCommand(command, False))
    End Function

    Private Sub RepointCopiedGifts(map As Dictionary(Of Long, Long),
                                   srcInvoice As Long, srcSheet As Long,
                                   newInvoice As Long, newSheet As Long)
        Dim numberText As Func(Of Long, String) = Function(value As Long) value.ToString(Globalization.CultureInfo.InvariantCulture)

        '--- A gift references its original line by that original's id. The copied
        '--- lines carry the old reference over; point each copied gift at its copy
        '--- so the original's marking cannot leak into the copied invoice.
        '--- Lines whose original sits outside the copied selection are skipped.
        Dim gifts As DataTable = OBJ.GetDataTable("IF COL_LENGTH(N'dbo.TblFatoraHaraka',N'GiftOfIDNumber') IS NOT NULL " &
            "EXEC sys.sp_executesql N'SELECT IDNumber,GiftOfIDNumber FROM dbo.TblFatoraHaraka WHERE FatoraID=" & numberText(srcInvoice) &
            " AND DocumentType=" & numberText(srcSheet) & " AND GiftOfIDNumber IS NOT NULL AND GiftOfIDNumber<>0' " &
            "ELSE SELECT CAST(NULL AS bigint) AS IDNumber,CAST(NULL AS bigint) AS GiftOfIDNumber WHERE 1=0")
        If gifts Is Nothing OrElse gifts.Rows.Count = 0 Then Return
        Dim batch As New StringBuilder
        For Each row As DataRow In gifts.Rows
            Dim oldLine As Long = CLng(OBJ.ToDec(row("IDNumber"), Nothing))
            Dim oldGift As Long = CLng(OBJ.ToDec(row("GiftOfIDNumber"), Nothing))
            Dim newLine As Long
            Dim newGift As Long
            ' Both the gift line and the line it points to must have been copied; otherwise the
            ' gift keeps its old reference.
            If map.TryGetValue(oldLine, newLine) AndAlso map.TryGetValue(oldGift, newGift) Then
                ' Every update is limited to the new invoice and sheet, so the source invoice is
                ' never touched.
                batch.Append("UPDATE dbo.TblFatoraHaraka SET GiftOfIDNumber=").Append(numberText(newGift)) _
                    .Append(" WHERE IDNumber=").Append(numberText(newLine)) _
                    .Append(" AND FatoraID=").Append(numberText(newInvoice)) _
                    .Append(" AND DocumentType=").Append(numberText(newSheet)).Append(";")
            End If
        Next
        If batch.Length > 0 Then OBJ.SqlCommand(batch.ToString(), False)
    End Sub

    Private Function CopyInvoiceExpenses(map As Dictionary(Of Long, Long),
                                         srcInvoice As Long, srcSheet As Long,
                                         newInvoice As Long, newSheet As Long) As Boolean
        Try
            Dim connectionString As String = OBJ.SQLconn.ConnectionString
            Dim sourceExpenseLines As List(Of VelratoInvoiceExpenseLine) =
                VelratoInvoiceExpenseService.LoadLines(connectionString, srcInvoice, srcSheet)
            If sourceExpenseLines.Count > 0 Then
                ' Only tree, notes and value are carried over, so the target's lines are saved as
                ' new lines of their own.
                Dim targetExpenseLines As List(Of VelratoInvoiceExpenseLine) =
                    sourceExpenseLines.Select(
                        Function(line) New VelratoInvoiceExpenseLine() With {.TreeID = line.TreeID, .Note = line.Note, .CurrCredit = line.CurrCredit}).
                    ToList()
                VelratoInvoiceExpenseService.SaveLines(
                    connectionString, newInvoice, newSheet, targetExpenseLines,
                    VelratoInvoiceExpenseService.LoadAllocationMode(connectionString, srcInvoice, srcSheet), Nothing)
            End If

            '--- Manual allocation plus the root percentage reproduces the source
            '--- distribution only when applied beside the target's expenses,
            '--- i.e. after the expense lines above are saved.
            Dim lines As DataTable = OBJ.GetDataTable(
                "SELECT IDNumber,CostAllocationPercent,ManualExpenseAllocation FROM TblFatoraHaraka " &
                "WHERE FatoraID=" & srcInvoice.ToString(Globalization.CultureInfo.InvariantCulture) & " AND DocumentType=" & srcSheet.ToString(Globalization.CultureInfo.InvariantCulture))
            If lines IsNot Nothing Then
                Dim inputs As New Dictionary(Of Long, VelratoInvoiceExpenseAllocationInput)
                For Each row As DataRow In lines.Rows
                    Dim newId As Long
                    If map.TryGetValue(CLng(OBJ.ToDec(row("IDNumber"), Nothing)), newId) Then
                        ' Lines with a zero percent and no manual amount are skipped; a manual
                        ' amount of zero is still copied because only NULL counts as absent.
                        If OBJ.ToDec(row("CostAllocationPercent"), Nothing) <> 0D OrElse Not IsDBNull(row("ManualExpenseAllocation")) Then
                            inputs(newId) = New VelratoInvoiceExpenseAllocationInput() With {
                                .Percent = CDec(OBJ.ToDec(row("CostAllocationPercent"), Nothing)),
                                .ManualAmount = If(IsDBNull(row("ManualExpenseAllocation")), CType(Nothing, Decimal?), CDec(OBJ.ToDec(row("ManualExpenseAllocation"), Nothing)))}
                        End If
                    End If
                Next
                If inputs.Count > 0 Then
                    VelratoInvoiceExpenseService.SaveAllocationInputs(connectionString, newInvoice, newSheet, inputs)
                End If
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Function FinishInvoiceCopy(sourceLines As List(Of Long), sourceItems As List(Of Long), newInvoice As Long, newSheet As Long, targetFormType As Long) As String
        Dim sourceHasMarble As Boolean = HasSavedMarbleDetails()
        ' Expense copying needs both source and target form types to be 2 or 4, plus marble
        ' enabled for the connection.
        Dim wagesCapable As Boolean = (FormType_Number = 2 OrElse FormType_Number = 4) AndAlso
                                      (targetFormType = 2 OrElse targetFormType = 4) AndAlso
                                      SilaMarbleRuntime.IsEnabled(OBJ.SQLconn.ConnectionString)
        If Not sourceHasMarble AndAlso Not wagesCapable Then Return String.Empty
        Dim map As Dictionary(Of Long, Long) = BuildCopyLineMap(sourceLines, sourceItems, newInvoice, newSheet)
        Dim notice As String = String.Empty
        If sourceHasMarble Then
            notice = CopyMarbleAfterInvoiceCopy(map, newInvoice, newSheet, targetFormType)
        End If
        ' Expenses are copied only when a line map could be built, since allocations are keyed by
        ' the new line ids.
        If wagesCapable AndAlso map IsNot Nothing AndAlso Not CopyInvoiceExpenses(map, CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet), newInvoice, newSheet) Then
            ' Trim drops the leading line break when there is no earlier notice.
            notice = (notice & vbCrLf & "نُسخت البنود، وتعذر نسخ مصاريف المستند؛ أدخلها قبل الاعتماد.").Trim()
        End If
        Return notice
    End Function


End Class
