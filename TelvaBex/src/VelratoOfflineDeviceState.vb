Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>The device-level frozen switch: {stopped:bool}.
''' Absent / unreadable => false (running) — fail safe.</summary>
Public NotInheritable Class VelratoOfflineDeviceState

    Public Const FileName As String = "login/device-state.vrf"
    ''' <summary>
    ''' Throws on invalid bytes, so a damaged or wrongly decrypted payload fails to decode and
    ''' is read as running.
    ''' </summary>
    Private Shared ReadOnly StrictUtf8 As New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False, throwOnInvalidBytes:=True)
    Private Sub New()
    End Sub

    ''' <summary>Frozen? Absent file / any read or decrypt failure => false (running).</summary>
    Public Shared Function IsStopped(ByVal store As VelratoOfflineStore) As Boolean
        If store Is Nothing Then Return False
        Try
            Dim bytes = store.ReadProtected(FileName)
            If bytes Is Nothing Then Return False
            Dim token = VelratoOfflinePolicyFile.ParseObject(StrictUtf8.GetString(bytes))("stopped")
            ' Only a JSON boolean true means stopped; "true" as a string, or 1, reads as
            ' running.
            Return token IsNot Nothing AndAlso token.Type = JTokenType.Boolean AndAlso token.ToObject(Of Boolean)()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    ''' <summary>Write the flag only when it changes, and never create a missing file when the device
    ''' is running (absent == running).</summary>
    Public Shared Sub SetStopped(ByVal store As VelratoOfflineStore, ByVal stopped As Boolean)
        If store Is Nothing Then Return
        ' Same value and the file exists: skip the write so updated_utc is left unchanged.
        If IsStopped(store) = stopped AndAlso store.ReadProtected(FileName) IsNot Nothing Then Return
        If (Not stopped) AndAlso store.ReadProtected(FileName) Is Nothing Then Return  ' nothing to clear
        Dim obj As New JObject
        obj("v") = New JValue(1L)                                      '# schema
        obj("stopped") = New JValue(stopped)
        obj("updated_utc") = New JValue(SilaOfflineLogin.FormatUtc(DateTime.UtcNow))
        ' GetBytes emits no BOM, so the strict reader decodes this.
        store.WriteProtected(FileName, Encoding.UTF8.GetBytes(obj.ToString(Newtonsoft.Json.Formatting.None)))
    End Sub

End Class
