''' <summary>
''' Hosts the doctor's clinical-form editor (UcPatientClinicalForm) in a
''' centered right-to-left window.
''' </summary>
Public Class FrmPatientClinicalForm

    ''' <summary>Bind the clinical-form host to the patient and the session doctor.</summary>
    Public Sub LoadPatient(ByVal connectionString As String, ByVal sickNo As Long, ByVal sessionDoctorNo As Long)
        FormsHost.SessionDoctorNo = sessionDoctorNo
        FormsHost.LoadPatient(connectionString, sickNo)
    End Sub

    ''' <summary>
    ''' ProcessCmdKey runs before the focused editor sees the key, so Esc closes the window even
    ''' from inside a form field; returning True stops further handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
