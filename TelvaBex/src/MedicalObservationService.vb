''' <summary>
''' Stores encounter form values as text rows keyed by field, one active row per key after a save.
''' LoadEncounterFields reads non-deleted rows ordered by RepeatIndex and IDNumber and keeps the
''' first value seen for each key. SaveEncounterFields refuses finalized encounters, then for each
''' supplied key soft-deletes that key's existing rows and inserts the new value unless it is blank.
''' A blank or Nothing value therefore clears the field, while keys not passed in stay as they were.
''' Inserted rows share one save stamp and use RepeatIndex 0, FormID 0, FormVersionNo 1 and
''' ValueType Text.
''' </summary>
Public Class MedicalObservationService
    Public Shared Function LoadEncounterFields(ByVal encounterId As Long) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)()
        If encounterId = 0 Then Return result
        If Not MedicalClinicalSql.TableExists("TblDoctorEncounterFieldValue") Then Return result

        Dim dt As DataTable = MedicalClinicalSql.GetDataTable("SELECT FieldKey, ValueText FROM TblDoctorEncounterFieldValue WHERE ISNULL(Del,0)<>1 AND EncounterID=" & encounterId & " ORDER BY RepeatIndex, IDNumber")
        If dt Is Nothing Then Return result
        For Each r As DataRow In dt.Rows
            Dim key As String = r("FieldKey").ToString()
            If Not result.ContainsKey(key) Then result.Add(key, r("ValueText").ToString())
        Next
        Return result
    End Function

    Public Shared Sub SaveEncounterFields(ByVal encounterId As Long, ByVal values As Dictionary(Of String, String), Optional ByVal formKey As String = "DailyEncounter")
        If encounterId = 0 OrElse values Is Nothing Then Exit Sub
        If Not MedicalClinicalSql.TableExists("TblDoctorEncounterFieldValue") Then Exit Sub
        If MedicalEncounterService.IsFinalized(encounterId) Then Throw New Exception("This encounter is finalized. Use amendment before editing.")

        Dim dateSql As String = MedicalClinicalSql.NowDateSql()
        Dim timeSql As String = MedicalClinicalSql.NowTimeSql()
        For Each kvp As KeyValuePair(Of String, String) In values
            Dim key As String = MedicalClinicalSql.SafeSql(kvp.Key)
            Dim value As String = MedicalClinicalSql.SafeSql(If(kvp.Value, ""))
            MedicalClinicalSql.SoftDelete("TblDoctorEncounterFieldValue", "EncounterID=" & encounterId & " AND FieldKey=N'" & key & "'")
            If value.Trim() = "" Then Continue For
            MedicalClinicalSql.Exec("INSERT INTO TblDoctorEncounterFieldValue (EncounterID,FormID,FormVersionNo,FieldKey,RepeatIndex,ValueType,ValueText,SaveUser,SaveDate,SaveTime,Del) VALUES (" & _
                encounterId & ",0,1,N'" & key & "',0,N'Text',N'" & value & "'," & MedicalClinicalSql.UserNo() & ",'" & dateSql & "','" & timeSql & "',0)")
        Next
    End Sub
End Class
