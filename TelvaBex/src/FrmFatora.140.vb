' Loads a saved order into the current document and controls smart devices through a
' home-automation HTTP API. GetFatoraDetailsAsync fills PanelTop from the order header but keeps
' the document's own number, date and IDs. It then offers to copy the order's visible lines
' through SaveFatoraHarakaAsync, writes a history entry and clears the item entry fields.
' CallService posts one service call for an entity and reports only failures.
' CallMediaPlayerService posts a media_player action, then polls the entity's state until it
' matches, waiting between attempts. Both build their URLs from HA_URL and send through the shared
' client.
Imports System.Net.Http
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.Data.Linq.Helpers
Imports DevExpress.DataProcessing.ExcelDataReaderDataExtractor
Imports DevExpress.DataProcessing.InMemoryDataProcessor
Imports DevExpress.Docs
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing.Helpers
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraBars.Docking2010.Customization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraGrid
Imports DevExpress.XtraPrinting.Native.ExportOptionsPropertiesNames
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraTreeList.Demos
Imports Newtonsoft.Json
Imports Npgsql
Imports PrivaFen.Security

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' TempOldFatoraPayShraName is used only in the history text, as the link name before this
    ''' change.
    ''' </summary>
    Private Async Function GetFatoraDetailsAsync(ByVal TempFatoraID As Long, ByVal TempDocumentType As Long, ByVal TempOldFatoraPayShraName As String) As Task
        ' When this check returns True, the load stops before any query runs and the form is
        ' unchanged.
        If BlockMarbleLegacyCopyOrReplacement(Nothing) Then Exit Function
        ' Lookup names come from correlated subqueries, and every TblFatora column follows them.
        ' The same text is passed to GetDataRowByQuery below, so the grid check and PanelTop read
        ' the same row.
        Dim Sql As String = "SELECT  FatoraNote, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.FromTreeCostID) AS FromTreeCostName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.ToTreeCostID) AS ToTreeCostName, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_Mandob) AS TreeName_Mandob,  (SELECT StoreName FROM TblStore WHERE StoreID=a.StoreID) AS StoreName, (SELECT StoreName FROM TblStore WHERE StoreID=a.FromStoreID) AS FromStoreName, (SELECT StoreName FROM TblStore WHERE StoreID=a.ToStoreID) AS ToStoreName, (SELECT ShippingComName FROM TblShippingCompany WHERE ShippingComID=a.ShippingComID) AS ShippingComName, * , (SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) As CurrName FROM TblFatora a " & " WHERE FatoraID=" & OBJ.ToDec(TempFatoraID) & "  AND DocumentType=" & TempDocumentType
        Dim dt As DataTable = OBJ.GetDataTable(Sql)
        If IsNothing(dt) Then Exit Function
        ' A missing or empty result ends the load silently.
        If dt.Rows.Count = 0 Then Exit Function
        ' Snapshot the current document's own fields first, because GetDataRowByQuery fills
        ' PanelTop from the order row and would overwrite them.
        Dim TempBuyData_FatoraID As String = FatoraID.Text
        Dim TempBuyData_DocumentNo As String = DocumentNo.Text
        Dim TempBuyData_QaidID As String = QaidID.Text
        Dim TempBuyData_DocumentDate As Object = DocumentDate.EditValue
        Dim TempBuyData_SaveTime As String = SaveTime.Text
        Dim TempBuyData_StoreID As String = StoreID.Text
        Dim TempBuyData_StoreName As String = StoreName.Text
        ' The link fields come from the arguments, so after the restore they point at the loaded
        ' order. The pay type is the only link field taken from the form.
        Dim TempBuyData_FatoraPayShraID As Object = OBJ.ToDec(TempFatoraID)
        Dim TempBuyData_FatoraDocumentType As Long = TempDocumentType
        Dim TempBuyData_FatoraPayShraType As Object = OBJ.ToDec(FatoraPayShraType.SelectedIndex)
        Dim TempBuyData_HasMarbleDetails As String = HasMarbleDetails.Text
        '-----------------------------------------------------------
        ERR = OBJ.GetDataRowByQuery(Sql & " ", PanelTop)
        ' A failure is only reported; the restore below still runs, so the document keeps its own
        ' number, date and IDs.
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmFatora.GetFatoraDetailsAsync", Me, ERR, "")
        End If
        '-----------------------------------------------------------
        FatoraID.Text = TempBuyData_FatoraID
        DocumentNo.Text = TempBuyData_DocumentNo
        QaidID.Text = TempBuyData_QaidID
        DocumentDate.EditValue = TempBuyData_DocumentDate
        SaveTime.Text = TempBuyData_SaveTime
        ' The restore order matters only in that every field here overwrites what PanelTop just
        ' received from the order row.
        Me.FatoraPayShraType.SelectedIndex = OBJ.ToDec(TempBuyData_FatoraPayShraType)
        Me.FatoraPayShraID.Text = TempBuyData_FatoraPayShraID
        Me.FatoraDocumentType.Text = TempBuyData_FatoraDocumentType
        Me.HasMarbleDetails.Text = TempBuyData_HasMarbleDetails
        '-----------------------------------------------------------
        If OBJ.ToDec(TempBuyData_StoreID) <> 0 Then
            ' Reached only when a store was already chosen. With a zero store, the order's store
            ' loaded into PanelTop stays.
            Me.StoreID.Text = TempBuyData_StoreID
            StoreName.Text = TempBuyData_StoreName
        End If
        '----------------------------------------------------------------------------
        FatoraPayShraID.Text = TempFatoraID
        ' The display name is "ID - TreeName" from the first order row, e.g. order 15 gives "15 -
        ' 1201-Customer".
        FatoraPayShraName.Text = TempFatoraID & " - " & dt.Rows(0).Item("TreeName")
        '----------------------------------------------------------------------------
        Dim Sql2 As Object = "SELECT * FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(TempFatoraID) & "  AND  DocumentType=" & TempDocumentType & " AND (HideRow=0 OR HideRow IS NULL) "
        ' Lines must match both the order ID and the document type. Rows with HideRow set to a
        ' non-zero value are left out.
        Dim dt2 As DataTable = OBJ.GetDataTable(Sql2)
        If dt2 IsNot Nothing Then
            If dt2.Rows.Count > 0 Then
                'السؤال دا
                If Me.GridView1.RowCount > 0 Then
                    ' Order lines are never merged into a grid that already has rows. The user
                    ' must empty the grid and load the order again.
                    XtraMessageBox.Show("الإذن يحتوي أصنافًا بالفعل؛ احذفها أولًا لإدراج أصناف الفاتورة.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' Answering No ends the function here, so no history entry is written and
                    ' ClearItemDetails does not run.
                    If XtraMessageBox.Show("هـل تريد إدراج أصناف الفاتورة ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Function
                    ' The fetched line table is handed over whole and is tagged with this form's
                    ' type number and current document type.
                    Await SaveFatoraHarakaAsync(FormType_Number, dt2, DocumentType_Sheet)
                End If
            End If
        End If
        '---------------------------------------------------------------------
        Dim TempFatoraPayShraName As String = Me.FatoraPayShraName.Text.Trim
        ' This text names the order kind in the history message, for example "تعديل " followed by
        ' the kind.
        Dim strGarmetraPayShra As String = Me.FatoraGarmetraPayShraType.Text
        ' Falls back to a generic label when the order type text is empty.
        If strGarmetraPayShra = "" Then strGarmetraPayShra = "أمر بيع/ شراء"
        ' History is written only for a saved document, meaning one with a non-zero FatoraID.
        If OBJ.ToDec(Me.FatoraID.Text) <> 0 Then
            ' The message records the old and new link names. Loading order 15 over an empty link
            ' logs from "[  ]" to "[ 15 - 1201-Customer ]".
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(Me.FatoraID.Text), "تعديل " & strGarmetraPayShra, "تعديل " & strGarmetraPayShra & " في [ " & Me.LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(Me.FatoraID.Text) & " ]  من: [ " & TempOldFatoraPayShraName & " ] إلى: [ " & TempFatoraPayShraName & " ]  عند الساعة: " & Now & " ")
        End If
        ' Also runs when the order had no lines or the grid already had items.
        Call ClearItemDetails(False)
    End Function


    ''' <summary>
    ''' Only a failed status is shown, together with the response body; success is silent.
    ''' </summary>
    Async Function CallService(domain As String, service As String, entityId As String) As Task
        ' For domain "switch" and service "turn_on", the URL ends in /api/services/switch/turn_on.
        ' The body carries only entity_id.
        Dim url As String = $"{HA_URL}/api/services/{domain}/{service}"
        Dim data As String = $"{{ ""entity_id"": ""{entityId}"" }}"
        Dim content As New StringContent(data, Encoding.UTF8, "application/json")
        Dim response As HttpResponseMessage = Nothing
        Dim responseBody As String
        Try
            ' Only request failures and timeouts, which surface as TaskCanceledException, are
            ' caught. Any other exception reaches the caller.
            response = Await client.PostAsync(url, content)
            responseBody = Await response.Content.ReadAsStringAsync()
        Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse TypeOf ex Is TaskCanceledException
            XtraMessageBox.Show($"خطأ في التنفيذ{vbNewLine}{ex.Message}", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try
        ' The response is non-null here, because every caught exception exits above.
        If Not response.IsSuccessStatusCode Then
            XtraMessageBox.Show($"خطأ في التنفيذ {response.StatusCode}{vbNewLine}{responseBody}", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Function


    ''' <summary>
    ''' With the defaults, the action is tried up to 4 times with 3 waits of 6,500 ms between them,
    ''' so about 19.5 seconds plus request time pass before failure is reported.
    ''' </summary>
    Async Function CallMediaPlayerService(entityId As String, action As String,
                                      Optional maxRetries As Integer = 4,
                                      Optional delayMs As Integer = 6500) As Task

        Dim url As String = $"{HA_URL}/api/services/media_player/{action}"
        Dim stateUrl As String = $"{HA_URL}/api/states/{entityId}"
        ' Single quotes are doubled so the entity ID stays inside the SQL literal.
        Dim Name As String = OBJ.GetValue("SELECT ItemName FROM TblItem WHERE SmartDeviceID=N'" & Replace(entityId, "'", "''") & "'", "ItemName")
        '----------------------------------------------------------------------
        Dim Act As String = ""
        Dim Action_Type As String = ""
        ' "turn_on" becomes "on" and "turn_off" becomes "off", which are the state values compared
        ' below; for any other action Action_Type stays empty.
        Act = action.Replace("turn_", "")
        If Act = "on" Then
            Action_Type = "تشغيل"
        ElseIf Act = "off" Then
            Action_Type = "إيقـاف تشغيل"
        End If
        '----------------------------------------------------------------------

        For attempt As Integer = 1 To maxRetries
            ' The command is posted again on every attempt, not only on the first one.
            Dim data As String = $"{{ ""entity_id"": ""{entityId}"" }}"
            Dim response As HttpResponseMessage = Nothing
            Dim result As String = Nothing
            Try
                Using content As New StringContent(data, Encoding.UTF8, "application/json")
                    ' ✅ تنفيذ الأمر
                    Await client.PostAsync(url, content)
                End Using

                ' 🔍 استعلام عن حالة الميديا بلاير
                response = Await client.GetAsync(stateUrl)
                ' The POST response is never read. Only the state query decides success or retry.
                result = Await response.Content.ReadAsStringAsync()
            Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse TypeOf ex Is TaskCanceledException
                XtraMessageBox.Show($"خطأ في التنفيذ{vbNewLine}{ex.Message}", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End Try

            ' A failed state read ends the function at once, without retrying.
            If response.IsSuccessStatusCode Then
                ' Parsing and the "state" lookup sit outside the try, so a malformed body
                ' propagates to the caller.
                Dim json = Newtonsoft.Json.Linq.JObject.Parse(result)
                Dim currentState As String = json("state").ToString()

                ' ✅ إذا تحقق الشرط، تأكيد الحالة
                If currentState = Act Then
                    ' The success box closes itself after 3 seconds and shows the countdown on its
                    ' OK button.
                    Dim xmx As New DevExpress.XtraEditors.XtraMessageBoxArgs
                    xmx.AutoCloseOptions.Delay = 3000
                    xmx.AutoCloseOptions.ShowTimerOnDefaultButton = True
                    xmx.Icon = DevExpress.Utils.Drawing.Helpers.StockIconHelper.GetWindows8AssociatedIcon(System.Drawing.SystemIcons.Information)
                    xmx.DefaultButtonIndex = 0
                    xmx.Caption = "رسـالة"
                    xmx.Text = $"تم {Action_Type} [ {Name} ] بنجاح"
                    xmx.Buttons = {DialogResult.OK}
                    XtraMessageBox.Show(xmx)
                    Exit Function
                End If
            Else
                Dim errorDetails As String = Await response.Content.ReadAsStringAsync()
                XtraMessageBox.Show($"خطأ في التنفيذ {response.StatusCode}{vbNewLine}{errorDetails}", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If

            ' ⏳ إذا لم يتحقق الشرط، ننتظر ثم نعيد المحاولة
            If attempt < maxRetries Then
                ' No wait follows the last attempt, so the failure box appears right after it.
                Await Task.Delay(delayMs)
            End If
        Next
        ' Reached only when every attempt read a state other than the requested one.
        Dim xm As New DevExpress.XtraEditors.XtraMessageBoxArgs
        ' This is the same auto-closing box as on success, but with the error icon and the failure
        ' text.
        xm.AutoCloseOptions.Delay = 3000
        xm.AutoCloseOptions.ShowTimerOnDefaultButton = True
        xm.Icon = DevExpress.Utils.Drawing.Helpers.StockIconHelper.GetWindows8AssociatedIcon(System.Drawing.SystemIcons.Error)
        xm.DefaultButtonIndex = 0
        xm.Caption = "رسـالة"
        xm.Text = $"تعذر {Action_Type} [ {Name} ] الرجاء التأكد"
        xm.Buttons = {DialogResult.OK}
        XtraMessageBox.Show(xm)
    End Function
End Class
