' Turns smart devices off through the home-automation server at HA_URL, choosing the path by the
' entity id prefix: switch entities get one service call, while media players get a command that
' is re-sent and checked against the device's reported state. Both paths share the form's client
' and HA_URL and report results in Arabic message boxes. Two small property classes at the end
' only hold data: a code-save decision and an item master selection.
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors
Imports System.Text
Imports System.Data.SqlClient
Imports System.Net.Http

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnOff_Click(sender As Object, e As EventArgs) Handles BtnSmartDeviceOFF.Click
        ' The entity id is read from SmartDeviceID, not from the selected item, and ids with any
        ' other prefix are silently ignored.
        If SmartDeviceName.SelectedItem Is Nothing Then Exit Sub

        Dim ENTITY_ID As String = SmartDeviceID.Text.ToString()

        If SmartDeviceID.Text.StartsWith("switch.") Then
            Await CallService("switch", "turn_off", ENTITY_ID)

        ElseIf SmartDeviceID.Text.StartsWith("media_player.") Then
            Await CallMediaPlayerService(ENTITY_ID, "turn_off")

        End If
    End Sub

    Public Async Function CallService(domain As String, service As String, entityId As String) As Task
        Dim url As String = $"{HA_URL}/api/services/{domain}/{service}"
        ' The JSON body holds only entity_id, which is all the service call sends.
        Dim body As String = $"{{ ""entity_id"": ""{entityId}"" }}"

        Dim content As StringContent = New StringContent(body, System.Text.Encoding.UTF8, "application/json")
        Dim result As String
        Dim response As HttpResponseMessage = Nothing
        Try
            response = Await client.PostAsync(url, content)
            result = Await response.Content.ReadAsStringAsync
        Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse TypeOf ex Is TaskCanceledException
            XtraMessageBox.Show($"خطأ في التنفيذ{vbNewLine}{ex.Message}", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try

        ' On a non-success status the body read above is shown with the status code.
        If response.IsSuccessStatusCode Then
            XtraMessageBox.Show("تم التنفيذ بنجاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            XtraMessageBox.Show($"خطأ في التنفيذ {response.StatusCode}{vbNewLine}{result}", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Function

    ''' <summary>
    ''' With the defaults there are 4 attempts and 3 waits between them, so about 19.5 s of waiting
    ''' before giving up, plus request time.
    ''' </summary>
    Public Async Function CallMediaPlayerService(entityId As String, action As String, Optional maxRetries As Integer = 4, Optional delayMs As Integer = 6500) As Task
        Dim url As String = $"{HA_URL}/api/services/media_player/{action}"
        Dim STATE_URL As String = $"{HA_URL}/api/states/{entityId}" 'fetch state from Home Assistant
        ' The item name is used only in message text; single quotes are doubled before it goes
        ' into the SQL.
        Dim smartName As String = OBJ.GetValue("SELECT ItemName FROM TblItem WHERE SmartDeviceID=N'" & entityId.Replace("'", "''") & "'", "ItemName") 'استرجاع اسم الجهاز المربوط بالصنف

        Dim actionName As String = ""
        Dim actionTXT As String = ""
        ' "turn_off" becomes "off", the value the entity's state must equal; other actions stay
        ' unchanged and leave actionTXT empty.
        actionName = action.Replace("turn_", "") 'on/off اسم الاجراء
        If actionName = "on" Then
            actionTXT = "تشغيل"
        ElseIf actionName = "off" Then
            actionTXT = "إيقـاف تشغيل"
        End If

        ' Each attempt re-sends the command before polling. The POST response itself is never
        ' checked; only the state request decides the outcome.
        For i As Integer = 1 To maxRetries
            Dim body As String = $"{{ ""entity_id"": ""{entityId}"" }}"
            Dim result As String = Nothing
            Dim state As HttpResponseMessage = Nothing
            Try
                Using content As New StringContent(body, System.Text.Encoding.UTF8, "application/json")
                    Await client.PostAsync(url, content) 'send the command (open/close/play/pause)
                End Using

                state = Await client.GetAsync(STATE_URL) 'fetch the current state from the server
                result = Await state.Content.ReadAsStringAsync
            Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse TypeOf ex Is TaskCanceledException
                XtraMessageBox.Show($"خطأ في التنفيذ{vbNewLine}{ex.Message}", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End Try

            ' A failed state request ends the loop at once without retrying, whereas a successful
            ' one with a different state falls through to the delay and the next attempt.
            If state.IsSuccessStatusCode Then
                Dim stateJson = Newtonsoft.Json.Linq.JObject.Parse(result) 'check the state of entity_id
                ' Exact string match, so a state of "off" satisfies "turn_off".
                If stateJson.Item("state").ToString() = actionName Then

                    Dim autoClosingMessageBoxArgs As New XtraMessageBoxArgs()
                    autoClosingMessageBoxArgs.AutoCloseOptions.Delay = 3000 'ميلي ثانية ستظهر 3 ثواني وبعد ذلك تخفي الرسالة
                    autoClosingMessageBoxArgs.AutoCloseOptions.ShowTimerOnDefaultButton = True 'ستظهر عداد توقيت على الزر
                    autoClosingMessageBoxArgs.Icon = DevExpress.Utils.Drawing.Helpers.StockIconHelper.GetWindows8AssociatedIcon(System.Drawing.SystemIcons.Information)
                    autoClosingMessageBoxArgs.DefaultButtonIndex = 0
                    autoClosingMessageBoxArgs.Caption = "رسـالة"
                    autoClosingMessageBoxArgs.Text = "تم " & actionTXT & " [ " & smartName & " ] بنجاح"
                    autoClosingMessageBoxArgs.Buttons = {DialogResult.OK}
                    XtraMessageBox.Show(autoClosingMessageBoxArgs) 'Success!

                    Exit Function
                End If
            Else
                Dim errorResult As String = Await state.Content.ReadAsStringAsync
                XtraMessageBox.Show($"خطأ في التنفيذ {state.StatusCode}{vbNewLine}{errorResult}", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Exit Function
            End If

            ' No wait after the last attempt.
            If i < maxRetries Then Await Task.Delay(delayMs)

        Next

        ' Reached only when every attempt got a successful state reply that never matched the
        ' action.
        Dim autoClosingMessageBoxArgs2 As New XtraMessageBoxArgs()
        autoClosingMessageBoxArgs2.AutoCloseOptions.Delay = 3000 'ميلي ثانية ستظهر 3 ثواني وبعد ذلك تخفي الرسالة
        autoClosingMessageBoxArgs2.AutoCloseOptions.ShowTimerOnDefaultButton = True 'ستظهر عداد توقيت على الزر
        autoClosingMessageBoxArgs2.Icon = DevExpress.Utils.Drawing.Helpers.StockIconHelper.GetWindows8AssociatedIcon(System.Drawing.SystemIcons.Error)
        autoClosingMessageBoxArgs2.DefaultButtonIndex = 0
        autoClosingMessageBoxArgs2.Caption = "رسـالة"
        autoClosingMessageBoxArgs2.Text = "تعذر " & actionTXT & " [ " & smartName & " ] الرجاء التأكد"
        autoClosingMessageBoxArgs2.Buttons = {DialogResult.OK}
        XtraMessageBox.Show(autoClosingMessageBoxArgs2)

    End Function

End Class

''' <summary>
''' Plain data holder; nothing here sets or checks its values.
''' </summary>
Public NotInheritable Class FrmItemCodeSaveDecision
    Public Property Status As FrmItemCodeSaveDecisionStatus
    Public Property NormalizedCode As String
    Public Property Message As String
End Class

Public NotInheritable Class FrmItemMasterSelectionState
    Public Property ItemCategoryID As Long?
    Public Property ItemCodeSeriesID As Long
    Public Property ItemCode As String
End Class
