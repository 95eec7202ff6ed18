' Shows saved invoices and receipts as read-only previews while SilaReferenceMode is active. Open
' validates the request and claims the shared _busy flag with a compare-exchange. It then runs
' BuildPreview on a background STA thread. The result is posted to the owner control's UI thread,
' where ShowPreview shows a dialog or a notice, disposes the report and clears the flag.
' BuildPreview maps the sheet's form type to a family, loads the printing user through
' LoadPrintUser, checks the document's classification against the reader's clearance, and renders
' the report. The worker thread clears the flag itself whenever ShowPreview cannot be queued.
Imports System.Data.SqlClient
Imports System.Threading
Imports DevExpress.XtraReports.UI

''' <summary>
''' عرض مرجعي للقراءة فقط لمستندات الفواتير والإيصالات المحفوظة.
''' </summary>
Public NotInheritable Class SilaReferenceDocuments
    ''' <summary>
    ''' رسالة المنع المعتمدة عند عدم تحقق الصلاحيات.
    ''' </summary>
    Public Const NotAllowedLine As String = "طباعة هذا المستند غير متاحة لهذا المستخدم."

    ''' <summary>
    ''' رسالة عرض آمنة عندما تتعذر قراءة المستند في العرض المرجعي.
    ''' </summary>
    Public Const FailedLine As String = "لا يمكن عرض هذا المستند الآن."

    ''' <summary>
    ''' عرض واحد في كل مرة؛ العلم يتحرر بعد انتهاء العرض أو تعذره.
    ''' </summary>
    Private Shared _busy As Integer

    ''' <summary>
    ''' Private constructor, because all members are shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' يخبر واجهة المستخدم بوجود عرض قيد العمل لمنع تكراره.
    ''' </summary>
    Public Shared ReadOnly Property Busy As Boolean
        Get
            ' VolatileRead lets the UI thread see the latest value written by the worker or by
            ' ShowPreview.
            Return Thread.VolatileRead(_busy) <> 0
        End Get
    End Property

    ''' <summary>
    ''' يحدد عائلة التقرير الموقع المكافئة لنوع الشاشة الحالية؛
    ''' وإذا لم يكن للنوع مستند موقع فلا يعاد اسم عائلة مخترع.
    ''' </summary>
    Public Shared Function Family(formType As Integer) As String
        ' For example, form type 3 gives "invoice" and 9 gives "receipt". Form type 5 gives an
        ' empty string, which BuildPreview reports as NoBuilder.
        Select Case formType
            Case 1, 2, 3, 4 : Return "invoice"
            Case 8, 9 : Return "receipt"
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' يطلب عرض مستند مرجعي، ويرجع فورًا بينما يجري توليد المعاينة
    ''' في خيط ثانٍ لعدم تثبيت النافذة الرئيسية.
    ''' </summary>
    Public Shared Function Open(formType As Integer, sheetId As Long, documentId As Long,
                                owner As IWin32Window) As Boolean
        ' False means the request was not handled here. Every later path returns True, even when
        ' nothing is displayed.
        If Not SilaReferenceMode.Active Then Return False
        Dim ownerControl As Control = TryCast(owner, Control)

        ' Non-positive ids or an unusable owner only show the notice, and return before the flag
        ' is taken.
        If sheetId <= 0 OrElse documentId <= 0 OrElse ownerControl Is Nothing OrElse ownerControl.IsDisposed Then
            ShowLine("فتح هذا المستند متاح عند الاتصال.")
            Return True
        End If
        ' Atomically changes _busy from 0 to 1. If it is already 1, the request is dropped and
        ' True is returned.
        If Interlocked.CompareExchange(_busy, 1, 0) <> 0 Then Return True

        ' The server and user number are captured on the calling thread, before the worker starts,
        ' and the worker only reads these copies.
        Dim server As String = VelratoReadOnlyDataLoader.CaptureCompanySource()
        Dim userNo As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()

        Dim oThread As New Thread(Sub()
                                      Dim result As SilaReferencePreview
                                      ' Any exception from BuildPreview becomes a Failed result
                                      ' carrying the exception type name, so the code below always
                                      ' has a result to hand on.
                                      Try
                                          result = BuildPreview(server, userNo, sheetId, documentId)
                                      Catch ex As Exception
                                          result = New SilaReferencePreview With {
                                              .Status = SilaReferencePreviewStatus.Failed,
                                              .Reason = ex.GetType().Name
                                          }
                                      End Try

                                      Try
                                          ' Without a live handle BeginInvoke cannot deliver the
                                          ' result. ShowPreview will not run, so the report is
                                          ' disposed and the flag is cleared here.
                                          If ownerControl.IsDisposed OrElse Not ownerControl.IsHandleCreated Then
                                              If result.Report IsNot Nothing Then
                                                  result.Report.Dispose()
                                              End If

                                              Interlocked.Exchange(_busy, 0)
                                          Else
                                              ' Once queued, ShowPreview owns result.Report and is
                                              ' responsible for clearing _busy.
                                              ownerControl.BeginInvoke(
                                                  New Action(Sub() ShowPreview(result, ownerControl)))
                                          End If
                                      Catch
                                          If result.Report IsNot Nothing Then
                                              result.Report.Dispose()
                                          End If

                                          Interlocked.Exchange(_busy, 0)
                                      End Try
                                  End Sub) With {
            .IsBackground = True
        }
        ' The apartment state must be set before Start, because it cannot be changed once the
        ' thread is running.
        oThread.SetApartmentState(ApartmentState.STA)
        oThread.Start()
        Return True
    End Function

    ''' <summary>
    ''' يعرض المستند على خيط الواجهة بعد اكتمال التوليد خارجه.
    ''' </summary>
    Private Shared Sub ShowPreview(result As SilaReferencePreview, owner As Control)
        ' Runs on the UI thread, where the dialog can be shown modally.
        Try
            Select Case result.Status
                Case SilaReferencePreviewStatus.Shown
                    ' The form is disposed after its modal loop ends. The report is disposed
                    ' separately in Finally.
                    Using frm As New FrmReport
                        frm.docViewer.DocumentSource = result.Report
                        frm.DocumentTitel = result.Title
                        frm.DocumentNo = ""
                        frm.HesabNum = ""
                        frm.reciver_number = ""

                        ' If the owner was disposed after the worker's check, the dialog is shown
                        ' without a parent form.
                        If owner.IsDisposed Then
                            frm.ShowDialog()
                        Else
                            frm.ShowDialog(owner.FindForm())
                        End If
                    End Using

                Case SilaReferencePreviewStatus.NotAllowed
                    ShowLine(NotAllowedLine)

                Case SilaReferencePreviewStatus.NoBuilder
                    ShowLine("فتح هذا المستند متاح عند الاتصال.")

                ' Failed, NotFound and any other status all show FailedLine.
                Case Else
                    ShowLine(FailedLine)
            End Select
        Finally
            ' Finally runs only after the dialog closes, so the report stays alive while it is
            ' displayed.
            If result.Report IsNot Nothing Then
                result.Report.Dispose()
            End If

            ' Clearing the flag last lets the next Open claim it only after all cleanup is done.
            Interlocked.Exchange(_busy, 0)
        End Try
    End Sub

    Private Shared Sub ShowLine(line As String)
        ' The delegate is copied into a local before the null check and the call. When no notice
        ' handler is set, the line is dropped.
        Dim notice As Action(Of String) = SilaReferenceMode.Notice
        If notice IsNot Nothing Then
            notice(line)
        End If
    End Sub

    ''' <summary>
    ''' يولّد المعاينة ويعيد حالتها بعد التحقق من صلاحية الطباعة وتصنيف المستند.
    ''' </summary>
    Public Shared Function BuildPreview(cs As String, userNo As Long, sheetId As Long,
                                        documentId As Long) As SilaReferencePreview
        Dim result As New SilaReferencePreview()
        Dim formType As Integer = 0
        Dim title As String = String.Empty

        ' This connection is closed before LoadPrintUser opens its own connection.
        Using connection As New SqlConnection(cs)
            connection.Open()
            Dim identity As DataTable =
                VelratoStoreRepository.Table(connection, Nothing,
                    "SELECT TOP(1) ISNULL(DocumentType,0) AS FormType, ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet WHERE SheetID=@s",
                    "@s", sheetId)
            ' An unknown sheet leaves formType at 0, which Family maps to empty, giving NoBuilder.
            If identity.Rows.Count = 1 Then
                formType = Convert.ToInt32(identity.Rows(0)("FormType"), Globalization.CultureInfo.InvariantCulture)
                title = Convert.ToString(identity.Rows(0)("SheetName"), Globalization.CultureInfo.InvariantCulture)
            End If
        End Using

        result.FormType = formType
        Dim docFamily As String = SilaReferenceDocuments.Family(formType)
        If docFamily.Length = 0 Then
            result.Status = SilaReferencePreviewStatus.NoBuilder
            Return result
        End If

        Dim printingUser As SilaWebPrints.PrintUser = Nothing
        Try
            printingUser = LoadPrintUser(cs, userNo)
        Catch rejected As SilaWebRejection
            result.Status = SilaReferencePreviewStatus.NotAllowed
            result.Reason = rejected.Code
            Return result
        End Try

        If printingUser Is Nothing Then
            result.Status = SilaReferencePreviewStatus.NotAllowed
            Return result
        End If

        ' A restricted session uses the session's clearance, and otherwise a per-user level is
        ' read. A negative clearance skips the classification query entirely.
        Dim clearance As Integer = If(SilaDocumentClassification.IsRestrictedSession(),
            CInt(SilaDocumentClassification.CurrentClearance()),
            SilaDocumentReaderClearance.RestrictedLevel(cs, userNo))
        If clearance >= 0 Then
            Using connection As New SqlConnection(cs)
                connection.Open()
                ' The chosen text ends in the WHERE clause, and the query appends " AND
                ' DocumentType=@s". For an invoice this reads "FROM dbo.TblFatora WHERE
                ' FatoraID=@d AND DocumentType=@s", so the document must belong to this sheet.
                Dim table As String = If(docFamily = "invoice", "TblFatora WHERE FatoraID=@d", "TblEsal WHERE EsalID=@d")
                Dim classification As Object = VelratoStoreRepository.Scalar(connection, Nothing,
                    "SELECT ISNULL(DocumentClassification,0) FROM dbo." & table & " AND DocumentType=@s",
                    "@d", documentId, "@s", sheetId)
                ' A missing row, a NULL, or a classification above the clearance all give
                ' NotFound, so a hidden document looks the same as an absent one. For example,
                ' classification 2 with clearance 1 gives NotFound, while 1 with clearance 1
                ' passes.
                If classification Is Nothing OrElse IsDBNull(classification) OrElse
                   Convert.ToInt32(classification, Globalization.CultureInfo.InvariantCulture) > clearance Then
                    result.Status = SilaReferencePreviewStatus.NotFound
                    Return result
                End If
            End Using
        End If

        ' The render call hands its report back only through the lambda that assigns generated.
        Dim generated As DevExpress.XtraReports.UI.XtraReport = Nothing
        Dim kind As String = "A4"
        Try
            If docFamily = "invoice" Then
                SilaWebPrints.RenderInvoice(cs, printingUser, sheetId, documentId, kind, False, Sub(r) generated = r)
            Else
                SilaWebPrints.RenderReceipt(cs, printingUser, sheetId, documentId, kind, Sub(r) generated = r)
            End If
        Catch rejected As SilaWebRejection
            ' Disposes any report the callback delivered before the rejection was thrown.
            If generated IsNot Nothing Then generated.Dispose()
            ' Only the code WEB_PERMISSION_DENIED maps to NotAllowed; every other rejection code
            ' maps to Failed.
            result.Status = If(rejected.Code = "WEB_PERMISSION_DENIED",
                SilaReferencePreviewStatus.NotAllowed, SilaReferencePreviewStatus.Failed)
            result.Reason = rejected.Code
            Return result
        End Try

        ' A render that returns without invoking the callback counts as Failed.
        If generated Is Nothing Then
            result.Status = SilaReferencePreviewStatus.Failed
            Return result
        End If

        ' Ownership of the report passes to the caller through result.
        result.Report = generated
        result.Title = title
        result.Status = SilaReferencePreviewStatus.Shown
        Return result
    End Function

    ''' <summary>
    ''' يحمّل المستخدم وصلاحيات مجموعته وإعدادات الطباعة؛
    ''' غياب أي منها يعني عدم السماح.
    ''' </summary>
    Private Shared Function LoadPrintUser(cs As String, userNo As Long) As SilaWebPrints.PrintUser
        ' All of the lookups below share this one connection.
        Using connection As New SqlConnection(cs)
            connection.Open()
            Dim user As New SilaWebPrints.PrintUser() With {
                .Web = SilaWebRequests.LoadUser(connection, Nothing, userNo, cs, False)
            }

            Dim account As DataTable
            ' For an administrator, the TOP(0) query returns only TblSecurity's columns and no
            ' rows. A synthetic row is then built with the name "Administrator" and an empty
            ' signature path.
            If SilaOfflineActor.IsSilaAdministrator(userNo) Then
                account = VelratoStoreRepository.Table(connection, Nothing,
                    "SELECT TOP(0) g.*,CONVERT(nvarchar(200),N'') AS PrintUserName,CONVERT(nvarchar(500),N'') AS PrintUserSingPath FROM dbo.TblSecurity g")
                Dim row As DataRow = account.NewRow()
                row("PrintUserName") = "Administrator"
                row("PrintUserSingPath") = String.Empty
                If account.Columns.Contains("AllowPrintFatora") Then
                    ' A Boolean column gets True, and any other column type gets 1 converted to
                    ' that type. For example, an int column receives 1.
                    row("AllowPrintFatora") = If(account.Columns("AllowPrintFatora").DataType Is GetType(Boolean),
                        CObj(True), Convert.ChangeType(1, account.Columns("AllowPrintFatora").DataType,
                                                      Globalization.CultureInfo.InvariantCulture))
                End If
                account.Rows.Add(row)
            Else
                ' The LEFT JOIN keeps a user who has no matching group, in which case the g.*
                ' columns come back as NULL.
                account = VelratoStoreRepository.Table(connection, Nothing,
                    "SELECT g.*,u.UserName AS PrintUserName,ISNULL(u.UserSingPath,N'') AS PrintUserSingPath " &
                    "FROM dbo.TblUser u LEFT JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@u",
                    "@u", userNo)
            End If

            ' Zero rows, or more than one, return Nothing, which BuildPreview treats as
            ' NotAllowed.
            If account.Rows.Count <> 1 Then Return Nothing
            user.Security = account.Rows(0)
            user.Name = SilaWebPrints.Txt(user.Security, "PrintUserName").Trim()
            user.SignPath = SilaWebPrints.Txt(user.Security, "PrintUserSingPath")

            ' A row for the user's group sorts ahead of global rows, which have ProgGroupNo 0 or
            ' NULL; ties go to the lowest IDNumber. For example, with group 5 and rows for groups
            ' 5 and 0, the group 5 row wins. With group 0 only global rows qualify.
            Dim prog As DataTable = VelratoStoreRepository.Table(connection, Nothing,
                "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0) IN(@g,0) " &
                "ORDER BY CASE WHEN ISNULL(ProgGroupNo,0)=@g AND @g<>0 THEN 0 ELSE 1 END,IDNumber", "@g", user.Web.GroupNo)
            If prog.Rows.Count = 0 Then Return Nothing
            user.Prog = prog.Rows(0)
            Dim baseProg As DataTable = VelratoStoreRepository.Table(connection, Nothing,
                "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
            ' The global settings row is required as well; without one the user is rejected.
            If baseProg.Rows.Count <> 1 Then Return Nothing
            SilaDocumentClassification.ApplyCompanySetting(user.Prog, baseProg.Rows(0))

            ' The currency lookup is optional. A NULL CurrID becomes 1, and if no row is found the
            ' SysCurr fields keep their defaults.
            Dim company As DataTable = VelratoStoreRepository.Table(connection, Nothing,
                "SELECT TOP(1) ISNULL(ps.CurrID,1) CurrID,ISNULL(cu.CurrName,N'') CurrName " &
                "FROM dbo.TblProgSetting ps LEFT JOIN dbo.TblCurrency cu ON cu.CurrID=ps.CurrID " &
                "WHERE ISNULL(ps.ProgGroupNo,0)=0 ORDER BY ps.IDNumber")
            If company.Rows.Count = 1 Then
                user.SysCurrID = Convert.ToInt64(SilaWebPrints.Num(company.Rows(0), "CurrID"))
                user.SysCurrName = SilaWebPrints.Txt(company.Rows(0), "CurrName")
            End If
            Return user
        End Using
    End Function
End Class
