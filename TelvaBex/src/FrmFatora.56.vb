' Handles the shipping and device-repair parts of the invoice form: saving and printing shipping
' details, mirroring them into the invoice note, and Enter-key navigation through the device
' fields. Printing first runs the save handler, then fills a shipping-label report from the
' invoice row and the shared header settings and shows it modally. Saving and printing each write
' a user-history entry listing the seven shipping fields separated by " | ". The text-change
' handler rewrites FatoraNote whenever any shipping field changes, but only while the device
' customer name is filled.
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports DevExpress.Utils
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Security.Policy
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnPrintShippingData_Click(sender As Object, e As EventArgs) Handles BtnPrintShippingData.Click

        Try


            ' The save handler is called directly, so its guards apply: if the draft tool is
            ' unavailable, the ID is zero or the save fails, nothing is saved, yet printing still
            ' goes on with what the database already holds.
            BtnSaveShippingData_Click(Nothing, Nothing)


            Dim Rpt As New RptShippingLable()

            ' Binds the report to this invoice's row, limited to the sheet document type and
            ' excluding rows whose Del flag is 1; a non-numeric ID becomes whatever ToDec returns
            ' for it.
            Dim TblFatora As DataTable = OBJ.GetDataTable("SELECT * FROM TblFatora WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing) & " AND DocumentType=" & DocumentType_Sheet & " AND Del<>1")
            Rpt.DataSource = TblFatora

            Dim SheetFatoraTitel As String = ""
            Dim SheetFatoraSubTitel As String = ""
            Dim SheetFatoraAdress As String = ""
            Dim SheetFatoraTitel_2 As String = ""
            Dim SheetFatoraSubTitel_2 As String = ""
            Dim SheetFatoraAdress_2 As String = ""
            Dim SheetFatoraNote As String = ""
            Dim FatoraLogoSetting As String = ""
            Dim FatoraImagePath As String = ""
            ' Header texts come only from the first row of the info table; with no table or no
            ' rows every value stays an empty string and the logo alignment is left alone.
            Dim TblFatoraInfo As DataTable = GetFatoraInfoTable(Nothing)
            If Not IsNothing(TblFatoraInfo) AndAlso TblFatoraInfo.Rows.Count > 0 Then

                SheetFatoraTitel = TblFatoraInfo.Rows(0)("Titel").ToString
                SheetFatoraSubTitel = TblFatoraInfo.Rows(0)("SubTitel").ToString
                SheetFatoraAdress = TblFatoraInfo.Rows(0)("Adress").ToString

                SheetFatoraTitel_2 = TblFatoraInfo.Rows(0)("Titel_2").ToString
                SheetFatoraSubTitel_2 = TblFatoraInfo.Rows(0)("SubTitel_2").ToString
                SheetFatoraAdress_2 = TblFatoraInfo.Rows(0)("Adress_2").ToString
                If Sheet_FatoraBottomNote <> "" Then
                    SheetFatoraNote = Sheet_FatoraBottomNote
                Else
                    SheetFatoraNote = TblFatoraInfo.Rows(0)("Note").ToString
                End If
                ' The numeric setting is stored in a String, so the later checks compare against
                ' "" and against the numbers 0, 1 and 2.
                FatoraLogoSetting = OBJ.ToDec(TblFatoraInfo.Rows(0)("LogoSetting"), Nothing)
                FatoraImagePath = TblFatoraInfo.Rows(0)("ImagePath").ToString
            End If
            ' The logo path is always built under the startup folder's rsc subfolder, even when no
            ' image name was read.
            Rpt.Logo.ImageUrl = Application.StartupPath & "\rsc\" & FatoraImagePath
            Rpt.Parameters("FatoraTitel").Value = SheetFatoraTitel
            Rpt.Parameters("FatoraSubTitel").Value = SheetFatoraSubTitel
            Rpt.Parameters("Adress").Value = SheetFatoraAdress
            Rpt.Parameters("FatoraTitel_2").Value = SheetFatoraTitel_2
            Rpt.Parameters("FatoraSubTitel_2").Value = SheetFatoraSubTitel_2
            Rpt.Parameters("Adress_2").Value = SheetFatoraAdress_2

            ' Example: a stored LogoSetting of 1 aligns the logo middle-right; any value other
            ' than 0, 1 or 2 keeps the report's designed alignment.
            If FatoraLogoSetting = "" Then
                ' No stored setting, so the report keeps its own alignment.
            ElseIf FatoraLogoSetting = 0 Then
                Rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
            ElseIf FatoraLogoSetting = 1 Then
                Rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleRight
            ElseIf FatoraLogoSetting = 2 Then
                Rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
            End If

            Rpt.Parameters("UserName").Value = UserCaption
            Rpt.Parameters("ReportTitel").Value = "بـيــانـات التـــوصـيــــــل - " & LblTitel.Text & " رقـم : " & FatoraID.Text


            ' The document is generated before it is handed to the viewer; ShowDialog blocks, so
            ' the history entry below is written only after the preview window closes.
            Rpt.CreateDocument()
            FrmReport.docViewer.DocumentSource = Rpt
            FrmReport.docViewer.Refresh()
            FrmReport.ShowDialog()

            Dim ActionDetails As String = "طباعة بيانات التوصيل  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ] " &
                " كالتالي: [ " & ShippingCustomerName.Text.Trim & " | " & ShippingCustomerMobile.Text.Trim & " | " & ShippingAdress.Text.Trim & " | " & ShippingItemDetails.Text.Trim & " | " & ShippingKmia.Text.Trim & " | " & ShippingRajaa.Text.Trim & " | " &
                ShippingNote.Text.Trim & " ] " &
            " عند الساعة:  " & Now & "  "

            ' A print is logged even when the earlier save did not happen; the entry records the
            ' field values on screen, not what was stored.
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "طباعة بيانات التوصيل", ActionDetails)
        Catch ex As Exception
            ' Any exception from loading, building or showing the report ends here, so no history
            ' entry is written for a failed print.
            FrmVelratoErrorDetails.ShowFailure("تعذر تجهيز الطباعة. راجع المستند وإعدادات الطابعة ثم أعد المحاولة.", ex, "FrmFatora.BtnPrintShippingData_Click", Me, "", "")
        End Try
    End Sub

    Private Sub BtnSaveShippingData_Click(sender As Object, e As EventArgs) Handles BtnSaveShippingData.Click
        ' AndAlso short-circuits, so SaveInvoiceDraftWithoutPosting runs only when the draft tool
        ' opens and the invoice ID is non-zero, and history is logged only when that save reports
        ' success.
        If OpenInvoiceDraftTool() IsNot Nothing AndAlso OBJ.ToDec(FatoraID.Text, Nothing) <> 0 AndAlso SaveInvoiceDraftWithoutPosting() Then
            Dim ActionDetails As String = "تعديل بيانات التوصيل  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ] " &
                " إلى: [ " & ShippingCustomerName.Text.Trim & " | " & ShippingCustomerMobile.Text.Trim & " | " & ShippingAdress.Text.Trim & " | " & ShippingItemDetails.Text.Trim & " | " & ShippingKmia.Text.Trim & " | " & ShippingRajaa.Text.Trim & " | " & ShippingNote.Text.Trim & " ] " &
            " عند الساعة:  " & Now & "  "

            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "تعديل بيانات التوصيل", ActionDetails)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all seven shipping fields, so every keystroke in any of them rebuilds the
    ''' note.
    ''' </summary>
    Private Sub ShippingCustomerName_TextChanged(sender As Object, e As EventArgs) Handles ShippingCustomerName.TextChanged, ShippingCustomerMobile.TextChanged, ShippingItemDetails.TextChanged, ShippingKmia.TextChanged, ShippingRajaa.TextChanged, ShippingAdress.TextChanged, ShippingNote.TextChanged
        ' The check is on the device customer name, not the shipping one; when it is blank the
        ' note is left untouched. When filled, the whole note text is replaced, discarding any
        ' manual edits.
        If DeviceCustomerName.Text.Trim <> "" Then
            Dim SheetFatoraNote As String = "بيانات الصيانة: [ " & ShippingCustomerName.Text.Trim & "  " & ShippingCustomerMobile.Text.Trim & "  " & ShippingAdress.Text.Trim & "  " & ShippingItemDetails.Text.Trim & "  " & ShippingKmia.Text.Trim & "  " & ShippingRajaa.Text.Trim & "  " & ShippingNote.Text.Trim & "] "
            FatoraNote.Text = SheetFatoraNote
        End If
    End Sub


    ''' <summary>
    ''' Enter moves focus through a fixed chain: customer name, mobile, fix type, fixer name, note,
    ''' then the save-item button.
    ''' </summary>
    Private Sub DeviceData_KeyDown(sender As Object, e As KeyEventArgs) Handles DeviceCustomerName.KeyDown, DeviceCustomerMobile.KeyDown, DeviceFixType.KeyDown, DeviceFixerName.KeyDown, DeviceNote.KeyDown
        If e.KeyCode = Keys.Enter Then


            ' Only TextEdit senders are handled; anything else leaves the method without moving
            ' focus.
            Dim TextEditest As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
            If IsNothing(TextEditest) Then Exit Sub

            ' Senders are matched by control Name; SelectAll on each next field lets new typing
            ' replace its current text.
            If TextEditest.Name = DeviceCustomerName.Name Then
                DeviceCustomerMobile.Select()
                DeviceCustomerMobile.SelectAll()
            ElseIf TextEditest.Name = DeviceCustomerMobile.Name Then
                DeviceFixType.Select()
                DeviceFixType.SelectAll()
            ElseIf TextEditest.Name = DeviceFixType.Name Then
                DeviceFixerName.Select()
                DeviceFixerName.SelectAll()
            ElseIf TextEditest.Name = DeviceFixerName.Name Then
                DeviceNote.Select()
                DeviceNote.SelectAll()
            ElseIf TextEditest.Name = DeviceNote.Name Then
                BtnSaveItem.Select()
            End If
        End If

    End Sub
End Class
