' Shows a modal patient picker dialog through one shared call and returns its SelectedSickNo
' value, or 0 when the dialog closes with any result other than OK.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports System.Data.SqlClient

Public NotInheritable Class HospitalPatientPickerUi
    Private Sub New()
    End Sub

    Public Shared Function Pick(owner As IWin32Window, Optional initialText As String = "", Optional allowCreate As Boolean = True) As Long
        Using dlg As New FrmPatientPicker()
            ' A Nothing initialText becomes an empty string before trimming, so the dialog never
            ' receives Nothing.
            dlg.InitialText = If(initialText, "").Trim()
            dlg.AllowCreate = allowCreate

            If dlg.ShowDialog(owner) <> DialogResult.OK Then
                Return 0L
            End If

            Return dlg.SelectedSickNo
        End Using
    End Function
End Class
