' Item form code that debounces item-name searches, loads an item's ratio (nisba) and gift rows
' into grids, and lists smart devices from a REST endpoint at HA_URL so they can be switched on.
' FillItemNisba and FillItemGift both key their queries on the number in ItemID and append the
' caller's Query text to the WHERE clause. LoadDevicesAsync fills SmartDeviceName and DevicesDict.
' The ON button works from SmartDeviceID instead, and its prefix decides which service is called.
Imports System.Net.Http
Imports DevExpress.Utils
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.ComponentModel
Imports System.Threading
Imports DevExpress.XtraBars.Docking2010.Customization
Imports System.Drawing.Imaging
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraSpreadsheet.Forms
Imports DevExpress.XtraSpreadsheet.Mouse
Imports DevExpress.XtraSplashScreen
Imports MessagingToolkit
Imports TelvaBex.CTablesSystem
Imports TelvaBex.VelratoSharedPrinterDatagridview
Imports System.Drawing.Text
Imports DevExpress.XtraBars.Docking2010.Views
Imports DevExpress.XtraEditors.TextEdit
Imports DevExpress.XtraPrinting.Caching

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub ItemName_EditValueChanged(sender As Object, e As EventArgs) Handles ItemName.EditValueChanged
        ' Debounce searching while the user is still typing.
        If Not ItemName.Focused Then
            Return
        End If

        ' Each change bumps a shared counter and keeps its own copy; for example, three keystrokes
        ' within 250 ms get versions 1, 2 and 3, and only the call holding 3 reaches SearchItem.
        Dim typingVersion = Interlocked.Increment(_itemNameTypingVersion)
        Await Task.Delay(250)
        ' It also stops if the form was closed or is closing during the delay.
        If typingVersion <> Volatile.Read(_itemNameTypingVersion) OrElse IsDisposed OrElse Disposing Then
            Return
        End If

        SearchItem()
    End Sub

    ''' <summary>
    ''' This handler is bound to ChReportWithBigUnity and reloads the grid with no extra filter.
    ''' </summary>
    Private Async Sub ChSelectAllItem_CheckedChanged(sender As Object, e As EventArgs) Handles ChReportWithBigUnity.CheckedChanged
        Await FillGrid("")

    End Sub

    Private Async Function FillItemNisba(Optional Query As String = "") As Task
        Try
            ' The schema is checked first because the SELECT below includes NisbaKind only when
            ' that column is available.
            EnsureItemNisbaSchema()
            Dim hasNisbaKind = ApplyItemNisbaKindColumn()
            Dim Curr = OBJ.ToDec(ItemID.Text)

            ' An ItemID of zero, as for an unsaved item or text that does not parse, shows an
            ' empty table and runs no query.
            If Curr = 0 Then
                GridControlItemNisba.DataSource = GetEmptyItemNisbaTable()
                Exit Function
            End If
            ' Query is placed right after the ItemID condition and before ORDER BY, so it must
            ' continue the WHERE clause; an empty string leaves only the item filter. Null CutUnit
            ' reads as 1 and null CutEdges as 0.
            Dim nisba = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
                "SELECT a.IDNumber, a.ItemID, a.ItemNisbaQema, a.TreeID, " &
                If(hasNisbaKind, "ISNULL(a.NisbaKind,0) AS NisbaKind, ", "") &
                If(ItemNisbaCutColumnsEnabled(), "ISNULL(a.CutUnit,1) AS CutUnit, CASE WHEN a.CutEdges IS NULL THEN 0 ELSE a.CutEdges END AS CutEdges, ", "") &
                "(SELECT TOP(1) TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName " &
                "FROM TblItemNisba a WHERE a.ItemID=" & Curr & Query & " ORDER BY a.IDNumber ASC")
            GridControlItemNisba.DataSource = CreateEditableItemNisbaTable(nisba)

        Catch ex As Exception
            ' After a failure the grid is reset, so rows from the previously shown item do not
            ' remain.
            GridControlItemNisba.DataSource = GetEmptyItemNisbaTable()
            FrmVelratoErrorDetails.ShowFailure("خطأ أثناء تحميل نسبة الصنف.", ex, "FrmItem.FillItemNisba", Me, "خطأ أثناء تحميل نسبة الصنف: " & ex.Message)
        End Try
    End Function

    Private Async Function FillItemGift(Optional Query As String = "") As Task
        Try
            ' Gifts are loaded only when the AllowGift setting is non-zero.
            If ProgDr("AllowGift") = 0 Then Exit Function
            Dim Curr = OBJ.ToDec(ItemID.Text)
            Dim Gift = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
                "SELECT b.ItemIDGift, (SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=b.ItemIDGift) AS ItemNameGift, b.ItemKmiaToGift, ItemKmiaGift, b.IDNumber FROM TblItem a JOIN TblItemGift b ON a.ItemID=b.ItemID WHERE b.ItemID=" & Curr & Query)
            GridControl7.DataSource = Gift
            ' Tag keeps the first stored threshold quantity for this item, which is 0 when the
            ' item has no gift rows.
            ItemKmiaToGift.Tag = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) ItemKmiaToGift FROM TblItemGift WHERE ItemID=" & Curr, "ItemKmiaToGift"))
            IDNumberGift.Text = ""
            ItemKmiaToGift.Text = ""
            ItemIDGift.Text = ""
            ItemNameGift.Text = ""
            ItemKmiaGift.Text = ""

            ' With no stored threshold the user may type one; otherwise the field is locked to the
            ' stored value, so new rows reuse it.
            If OBJ.ToDec(ItemKmiaToGift.Tag) = 0 Then
                ItemKmiaToGift.ReadOnly = False
                ItemKmiaToGift.Text = ""

                If ItemNameGift.Text.Trim = "" Then
                    ItemNameGift.Select()
                Else
                    ItemKmiaToGift.Select()
                End If
            Else
                ItemKmiaToGift.ReadOnly = True
                ItemKmiaToGift.Text = ItemKmiaToGift.Tag

                If ItemNameGift.Text.Trim = "" Then
                    ItemNameGift.Select()
                Else
                    ItemKmiaGift.Select()
                End If
            End If
        Catch ex As Exception

            FrmVelratoErrorDetails.ShowFailure("خطأ أثناء تحميل بيانات الهدايا.", ex, "FrmItem.FillItemGift", Me, "خطأ أثناء تحميل بيانات الهدايا: " & ex.Message)
        End Try
    End Function


    ' ================== التحكم في الأجهزة ==================

    ' تحميل الأجهزة
    Public Async Function LoadDevicesAsync() As Task
        ' Loading is skipped when the URL is missing, blank or "0".
        If IsNothing(HA_URL) = True OrElse HA_URL.ToString.Trim = "" OrElse HA_URL = "0" Then
            Exit Function
        End If
        Try
            Dim url As String = $"{HA_URL}/api/states"
            ' The request goes to the states endpoint through the shared client, and the body is
            ' read before the status is checked.
            Dim response As HttpResponseMessage = Await client.GetAsync(url)
            Dim content As String = Await response.Content.ReadAsStringAsync()

            If response.IsSuccessStatusCode Then
                Dim jsonArray As JArray = JArray.Parse(content)

                ' نحفظ اختيار المستخدم السابق إن كان موجود
                Dim previousSelection As String = If(SmartDeviceName.SelectedItem?.ToString(), "")

                ' The list and both dictionaries are cleared before rebuilding, so entities that
                ' have disappeared are dropped.
                SmartDeviceName.Properties.Items.Clear()
                DevicesDict.Clear()
                DeviceStates.Clear()
                For Each item As JToken In jsonArray
                    Dim entityId As String = item("entity_id").ToString()
                    Dim friendlyName As String = item("attributes")("friendly_name").ToString()

                    ' نضيف أجهزة الويتش أو التلفزيون حسب اختيارك
                    If entityId.StartsWith("switch.") Or entityId.StartsWith("media_player.") Then
                        ' نص المفتاح باسم الجهاز + entity_id
                        Dim key As String = $"{friendlyName} ({entityId})"
                        SmartDeviceName.Properties.Items.Add(key)
                        ' This maps the displayed text back to its entity id.
                        DevicesDict(key) = entityId

                    End If
                Next

                ' The earlier choice is restored only if that exact entry is still present.
                If DevicesDict.ContainsKey(previousSelection) Then
                    SmartDeviceName.SelectedItem = previousSelection
                ElseIf SmartDeviceName.Properties.Items.Count > 0 Then
                    ' لو ما فيه تحديد سابق -> عرض كل القيم بدون اختيار افتراضي
                End If
            Else
                ' A non-success response shows its status code, and the list stays cleared.
                XtraMessageBox.Show($"خطأ في جلب الأجهزة: {response.StatusCode}", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ في جلب الأجهزة.", ex, "FrmItem.LoadDevicesAsync", Me, "خطأ في جلب الأجهزة: " & ex.Message, MessageBoxIcon.Error)
        End Try
    End Function

    ' ================== زر التشغيل ==================
    Private Async Sub BtnOn_Click(sender As Object, e As EventArgs) Handles BtnSmartDeviceON.Click
        ' A device must be selected, but the entity id comes from SmartDeviceID's text and not
        ' from the selected item.
        If SmartDeviceName.SelectedItem Is Nothing Then Exit Sub

        Dim entityId As String = SmartDeviceID.Text.ToString()

        ' Ids with neither prefix do nothing.
        If SmartDeviceID.Text.StartsWith("switch.") Then
            ' Relay / Switch
            Await CallService("switch", "turn_on", entityId)
        ElseIf SmartDeviceID.Text.StartsWith("media_player.") Then
            ' Smart TV / Media Player - نجرب turn_on و نعطيه وقت أطول
            Await CallMediaPlayerService(entityId, "turn_on", 4, 6500)

        End If
    End Sub
End Class
