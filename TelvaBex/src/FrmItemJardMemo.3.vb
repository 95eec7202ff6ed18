' Opens the inventory memo form, and turns the screen away entirely when reference mode refuses
' it. It decides which memo session opens, either by invoice number or by the latest draft, and
' chooses the book (sheet) the form works in: the given one, the only one available, or one the
' user picks in a search dialog. When the user has no book, it records that and whether they may
' create one, and supplies the message and button set for that state. Read-only counters expose
' load, save and bind timings and the save backlog.
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Helpers
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
Imports DevExpress.XtraPdfViewer
Imports DevExpress.XtraPrinting
Imports ZaldaTor.Core

Imports System.Drawing.Drawing2D

Imports DevExpress.XtraEditors
Imports System.Threading

Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' When reference mode refuses this screen, the form closes before base OnLoad runs, so Load
    ''' handlers never fire; the flag set here makes the other lifecycle overrides skip their base
    ''' calls too.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        If SilaReferenceMode.Active AndAlso SilaReferenceMode.RefuseScreen(Me) Then
            _referenceRefused = True
            Close()
            Return
        End If
        MyBase.OnLoad(e)
    End Sub
    ''' <summary>
    ''' Skipped when refused, so Shown, Activated and closing handlers never run on a form that
    ''' closed during load.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        If Not _referenceRefused Then MyBase.OnShown(e)
    End Sub
    Protected Overrides Sub OnActivated(e As EventArgs)
        If Not _referenceRefused Then MyBase.OnActivated(e)
    End Sub
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If Not _referenceRefused Then MyBase.OnFormClosing(e)
    End Sub
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If Not _referenceRefused Then MyBase.OnFormClosed(e)
    End Sub

    ReadOnly Property LastLoadMilliseconds As Long
        Get
            Return _lastLoadMilliseconds
        End Get
    End Property

    ReadOnly Property LastSaveMilliseconds As Long
        Get
            Return _lastSaveMilliseconds
        End Get
    End Property

    ReadOnly Property LastBindMilliseconds As Long
        Get
            Return _lastBindMilliseconds
        End Get
    End Property

    ReadOnly Property IsLoadingRows As Boolean
        Get
            Return _loadingRows
        End Get
    End Property

    ''' <summary>
    ''' Queued saves plus one for a save in progress, e.g. two queued and one running gives 3.
    ''' </summary>
    ReadOnly Property PendingSaveCount As Integer
        Get
            Return _saveQueue.Count + If(_saveRunning, 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' An invoice number takes precedence and yields NotFound when no session matches it.
    ''' Otherwise, unless skipDraft is set, a nonzero draft sheet looks up the latest draft for that
    ''' sheet and store. With neither, the result has no header and is not NotFound.
    ''' </summary>
    Private Shared Function ResolveOpening(fatoraNo As Long, fatoraSheet As Long, draftSheet As Long, draftStore As Long, skipDraft As Boolean) As OpeningResult
        Dim result As New OpeningResult()
        SilaItemJardMemoService.EnsureSchema()
        Dim sessionId As Long = 0
        If fatoraNo <> 0 Then
            sessionId = SilaItemJardMemoService.FindSessionByFatoraForScreen(fatoraNo, fatoraSheet)
            If sessionId = 0 Then
                result.NotFound = True
                Return result
            End If
        ElseIf Not skipDraft AndAlso draftSheet <> 0 Then
            sessionId = SilaItemJardMemoService.FindLatestDraft(draftSheet, draftStore)
        End If
        If sessionId > 0 Then result.Header = SilaItemJardMemoService.ReadSessionHeaderForScreen(sessionId)
        Return result
    End Function

    ''' <summary>
    ''' Returns False only when the user closes the book chooser with no selection. The no-book case
    ''' returns True so the form still opens, with _noBook set.
    ''' </summary>
    Private Function LoadInitialSheet() As Boolean
        If DocumentType_Sheet <> 0 Then Return LoadSheetIntoFields(DocumentType_Sheet, True)
        Dim tblSheet As DataTable = VelratoInvoiceStartupCache.GetSheetsByFormType(FormType_Number, VelratoInvoiceStartupCache.BuildSheetUserFilter())
        If tblSheet Is Nothing OrElse tblSheet.Rows.Count = 0 Then
            _noBook = True
            Try
                ' Creation is allowed when User converts to zero or the legacy BarSheet permission
                ' passes; any exception counts as not allowed.
                _canCreateBook = OBJ.ToDec(User, Nothing) = 0 OrElse SilaPermissionEvaluator.CanExecuteLegacyField("BarSheet", False)
            Catch
                _canCreateBook = False
            End Try
            Return True
        End If
        Dim sheetNo As Long
        ' A single book is used directly; with several the user must pick, and a zero result
        ' aborts.
        If tblSheet.Rows.Count = 1 Then
            sheetNo = OBJ.ToDec(tblSheet.Rows(0)("SheetID"), Nothing)
        Else
            sheetNo = SelectMemoSheet()
            If sheetNo = 0 Then Return False
        End If
        Return LoadSheetIntoFields(sheetNo, True)
    End Function

    ''' <summary>
    ''' Ten action buttons grouped for the no-book state.
    ''' </summary>
    Private Function NoBookHiddenButtons() As System.Windows.Forms.Control()
        Return {BtnNew, BtnOpenSession, BtnPrint, BtnPasteExcel, BtnAutoFill, BtnDeleteLine, BtnValueAudit, BtnCancelSession, BtnRestoreSession, BtnApprove}
    End Function

    ''' <summary>
    ''' The create-book hint is appended only when _canCreateBook is set.
    ''' </summary>
    Private Function NoBookSentence() As String
        Return "لا يوجد لك دفتر «مذكرة جرد». اطلب من المدير إنشاء دفتر من نوع «مذكرة جرد» من شاشة «الدفـاتـر» وإعطاءك صلاحية عليه" & If(_canCreateBook, "، أو اضغط «إنشاء دفتر».", ".")
    End Function

    Private Function SelectMemoSheet() As Long
        Dim Qry As String
        ' Applies the same user filter string as the cache lookup in LoadInitialSheet; the aliases
        ' i, no, name and Col5 match the search form's grid columns.
        Qry = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=24" & VelratoInvoiceStartupCache.BuildSheetUserFilter() & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")
        Using Srch As New FrmSearch
        Srch.Query = Qry
        Srch.GridView1.Columns.ColumnByName("colName").Caption = "اسم الدفتر"
        Srch.GridView1.Columns.ColumnByName("colCol5").Visible = True
        Srch.GridView1.Columns.ColumnByName("colCol5").Caption = "جدول الأرقام"
        Srch.Height = 400
        Srch.Text = "الرجاء اختيار دفتر مذكرة الجرد"
        Srch.ShowDialog()
        Return OBJ.ToDec(Srch.ReturnedNo, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Does nothing for books of the user's own branch. The warning is posted with BeginInvoke so
    ''' it shows after the current handler finishes; an exception from posting is swallowed.
    ''' </summary>
    Private Sub ShowBookBranchNoticeOnce(sheetId As Long, sheetBranchId As Long)
        If Not VelratoBranchScope.IsOtherBranchBook(sheetBranchId) Then Return
        Try
            BeginInvoke(Sub() XtraMessageBox.Show(Me, "أنت تعمل في دفتر مذكرة جرد لفرع آخر (" & VelratoBranchScope.BookBranchLabel(sheetBranchId, Nothing) & ").", "دفتر فرع آخر", MessageBoxButtons.OK, MessageBoxIcon.Warning))
        Catch
        End Try
    End Sub

#Region "Creating Controls"

#End Region
End Class
