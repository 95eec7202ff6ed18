' Works out which document sheets this receipt-movement report covers and applies that scope to
' the form's filters and grid. When WorkspaceLoadAllSheets is set and WorkspaceDocumentTypes holds
' at least one positive value, filters become SQL subqueries over non-deleted TblSheet rows,
' narrowed to the current user's group sheets through TblGroupAndSheet. Otherwise they compare
' directly against the number typed in SheetID. Each SheetID text change re-applies the user scope
' to EsalSaarchType. Command keys go first to a shell binder that is created lazily, and the first
' Shown event attaches number formatting to GridView1.
Imports System.Globalization

Partial Public Class FrmEsalHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' GetWorkspaceDocumentTypes drops values that are zero or negative and any repeats, so {5, 0,
    ''' 5, -1, 7} is used as {5, 7}.
    ''' </summary>
    Public Property WorkspaceDocumentTypes As Integer()
    Public Property WorkspaceReportTitle As String
    Public Property WorkspaceLoadAllSheets As Boolean
    ''' <summary>
    ''' When true, a positive SheetID is only honoured after IsWorkspaceSelectedSheetValid confirms
    ''' it against the allowed types and groups.
    ''' </summary>
    Public Property WorkspaceAllowSheetSelection As Boolean

    ''' <summary>
    ''' The binder is built on the first call and reused after that, so ProcessCmdKey can call this
    ''' on every key press.
    ''' </summary>
    Private Sub EnsureReportShell()
        If _shell IsNot Nothing Then Return

        _shell = New SilaReportShellBinder(
            Me,
            ReportFilterRoot,
            ReportDrawerRoot,
            ReportAdvancedSummary,
            ReportFilterDrawer,
            BtnReportFilters,
            BtnPinReportFilters,
            ReportDrawerLayout,
            ReportFilterLayout,
            BtnSearch,
            PanelControl1,
            Nothing,
            Nothing,
            Nothing,
            Nothing)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        EnsureReportShell()

        ' A key the shell handles returns True, which keeps the base form from processing it a
        ' second time.
        If (_shell.HandleCommandKey(keyData, ActiveControl)) Then
            Return True
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub RefreshReceiptUserScope()
        ' TextChanged can fire before the window handle exists; no scope is applied until it does.
        If Not Me.IsHandleCreated Then Return

        Dim scopedTypes As New List(Of Integer)

        If Not UsesWorkspaceSheetFilter() Then
            ' لا تحتاج الاستدعاءات القديمة رقم متغير فى الاستدعاء،
            ' لذا النافذة العامة تبقى على مجموعة الأنواع الثابتة القديمة 
            scopedTypes.AddRange({8, 9, 12, 19, 20, 21, 22})
        Else
            ' With WorkspaceLoadAllSheets set and types {3, 14}, the scope is {3, 14} instead of
            ' the fixed list.
            scopedTypes = GetWorkspaceDocumentTypes()
        End If

        SilaInventoryReportQueryPolicy.ApplyReportUserScope(
            EsalSaarchType,
            scopedTypes,
            True,
            CLng(OBJ.ToDec(SheetID.Text, Nothing)))
    End Sub

    Private Sub ReceiptUserScopeChanged(sender As Object, e As EventArgs) Handles SheetID.TextChanged
        RefreshReceiptUserScope()
    End Sub

    Private Function UsesWorkspaceSheetFilter() As Boolean
        ' Both conditions are required: the flag with an empty or all-nonpositive type array still
        ' uses the fixed legacy path.
        Return WorkspaceLoadAllSheets AndAlso GetWorkspaceDocumentTypes().Count > 0
    End Function

    Private Function GetWorkspaceDocumentTypes() As List(Of Integer)
        Dim resultTypes As New List(Of Integer)

        If WorkspaceDocumentTypes Is Nothing Then
            Return resultTypes
        End If

        For Each value As Integer In WorkspaceDocumentTypes
            If value > 0 AndAlso Not resultTypes.Contains(value) Then
                resultTypes.Add(value)
            End If
        Next

        Return resultTypes
    End Function

    Private Function GetWorkspaceDocumentTypeCsv() As String
        ' Invariant culture keeps the digits and separators SQL-safe, so {3, 14} becomes "3,14".
        Return String.Join(",", GetWorkspaceDocumentTypes().Select(Function(value) value.ToString(CultureInfo.InvariantCulture)))
    End Function

    Private Function BuildWorkspaceSheetFilter(sheetExpression As String) As String
        Dim groupScope As String = String.Empty

        ' ربط نوع الدفتر السماح فى شاشة الحركة عبر TblGroupAndSheet
        ' وتقييد الأنواع المتشابهة بمسموح كل مستخدم، بدلاً من تمرير الأنواع للاستدعاء

        If OBJ.ToDec(User, Nothing) <> 0 Then
            ' The alias s matches the outer subquery in the return line. A user value of zero adds
            ' no group restriction.
            groupScope = " AND s.SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo IN (" &
                         VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(CLng(OBJ.ToDec(User, Nothing))) &
                         "))"
        End If

        ' For "a.DocumentType", types {3, 14} and user 0, this yields "a.DocumentType IN (SELECT
        ' s.SheetID FROM TblSheet s WHERE ISNULL(s.Del,0)<>1 AND s.DocumentType IN (3,14))".
        Return sheetExpression & " IN (SELECT s.SheetID FROM TblSheet s WHERE ISNULL(s.Del,0)<>1 AND s.DocumentType IN (" & GetWorkspaceDocumentTypeCsv() & ")" & groupScope & ")"
    End Function

    Private Function IsWorkspaceSelectedSheetValid(sheetIDValue As Long) As Boolean
        ' Returns False for a nonpositive id, or when the workspace filter is off, without
        ' querying.
        If sheetIDValue <= 0 OrElse Not UsesWorkspaceSheetFilter() Then Return False

        Dim groupScope As String = String.Empty
        If OBJ.ToDec(User, Nothing) <> 0 Then
            groupScope = " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo IN (" & VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(CLng(OBJ.ToDec(User, Nothing))) & "))"
        End If

        ' This checks the same deletion, type and group conditions as BuildWorkspaceSheetFilter,
        ' but for a single sheet id.
        Return OBJ.CheckRecordExsist("SELECT TOP(1) SheetID FROM TblSheet WHERE ISNULL(Del,0)<>1 AND SheetID=" & sheetIDValue.ToString(CultureInfo.InvariantCulture) & " AND DocumentType IN (" & GetWorkspaceDocumentTypeCsv() & ")" & groupScope)
    End Function

    Private Function BuildEffectiveDocumentFilter() As String
        ' Legacy path: equality with whatever number is typed in SheetID.
        If Not UsesWorkspaceSheetFilter() Then Return CStr("a.DocumentType=" & OBJ.ToDec(SheetID.Text, Nothing))

        Dim sheetIDValue As Long = CLng(OBJ.ToDec(SheetID.Text, Nothing))
        If WorkspaceAllowSheetSelection AndAlso sheetIDValue > 0 Then
            'التحقق من الاذن على رقم الدفتر المختار
            If IsWorkspaceSelectedSheetValid(sheetIDValue) Then
                Return "a.DocumentType=" & sheetIDValue.ToString(CultureInfo.InvariantCulture)
            End If

            ' Clearing SheetID raises TextChanged, so RefreshReceiptUserScope runs again with no
            ' selected sheet.
            SheetID.Text = String.Empty
            SheetName.Text = "كل الدفاتر المسموحة"
        End If

        ' Reached when no sheet is selected, selection is disallowed, or the chosen sheet failed
        ' validation.
        Return BuildWorkspaceSheetFilter("a.DocumentType")
    End Function

    Private Function GetEffectiveReportTitle() As String
        ' A null or whitespace-only title falls back to the default.
        If Not String.IsNullOrWhiteSpace(WorkspaceReportTitle) Then
            Return WorkspaceReportTitle.Trim()
        End If

        Return "تقرير حركة الإيصالات"
    End Function

    Private Sub ReceiptNumbers_Shown(
        sender As Object,
        e As EventArgs) Handles Me.Shown

        ' The grid hooks are attached once, so later Shown events do nothing.
        If _receiptNumberGrid IsNot Nothing Then Exit Sub

        Dim connString As String = OBJ.SQLconn.ConnectionString

        ' The snapshot is taken once with the current connection string, while the lambda passed
        ' below reads the connection string each time it is called.
        Dim snap As VelratoNumberFormat.Snapshot = VelratoNumberFormat.Capture(connString)

        _receiptNumberGrid = VelratoNumberDisplayHooks.AttachGridCaptured(
            Me,
            GridView1,
            connString,
            Function() OBJ.SQLconn.ConnectionString,
            New Dictionary(Of String, VelratoNumberKind)(StringComparer.Ordinal) From {
                {"EsalAlQema", VelratoNumberKind.Amount},
                {"EsalAlkhasm", VelratoNumberKind.Amount},
                {"WelvezoNaqlQema", VelratoNumberKind.Amount},
                {"WelvezoHajezKmia", VelratoNumberKind.Quantity}
            },
            snap,
            Nothing,
            Function(args As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) As Object
                If args.Column.FieldName = "EsalAlQema" OrElse args.Column.FieldName = "EsalAlkhasm" Then
                    ' نحن نقرأ القيمة الرقمية الخام من العمود المخفي "__Number_" وليس من الخلية نفسها،
                    ' لأن هذا العمود مخزّن فيه رقم خام غير منسّق، وبالتالي يوفر قيمة دقيقة يمكن تنسيقها لاحقًا.
                    Dim srcIndex As Integer = args.ListSourceRowIndex
                    ' A negative list-source index has no underlying row, so no value is shown.
                    If srcIndex < 0 Then Return Nothing
                    Return GridView1.GetListSourceRowCellValue(srcIndex, "__Number_" & args.Column.FieldName)
                End If
                ' Every other column keeps its own cell value.
                Return args.Value
            End Function
            )

    End Sub

End Class
