' Renames a company entry in the COMPANY table of the configured company database. Saving rejects
' an empty name, builds a connection string from settings, updates the row whose databasename
' equals txt_database to the new name and database name, then closes the form; any failure goes to
' the error details form and the form stays open.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Public Class Frm_UpdateNameCompany
    Private Sub Frm_UpdateNameCompany_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        COMPANY.Select()

    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try


            ' Whitespace-only text passes this check and is saved trimmed to empty.
            If COMPANY.Text = "" Then
                XtraMessageBox.Show("عذراً... يجب إختيار اسـم الشركة أولا", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim connectionString As String
            ' A non-empty name_sa selects SQL login with pas_sa; otherwise Windows integrated
            ' security is used.
            If My.Settings.name_sa <> "" Then
                connectionString = "Data Source=" & My.Settings.server_name & ";Initial Catalog=" & My.Settings.Company_db & ";User ID=" & My.Settings.name_sa & ";password=" & My.Settings.pas_sa & ";Integrated Security=false"
            Else
                connectionString = " Data Source=" & My.Settings.server_name & ";Initial Catalog=" & My.Settings.Company_db & ";Integrated Security=True"
            End If

            Using cnn2 As New SqlConnection(connectionString)

            If (cnn2.State = ConnectionState.Open) Then
                cnn2.Close()
            End If
            cnn2.Open()

            Dim sql1 As String
            sql1 = "update COMPANY set COMPANY=@COMPANY, databasename=@databasename where  databasename=@old_databasename "
            Using cmd1 As SqlCommand = New SqlCommand(sql1, cnn2)
            cmd1.Parameters.AddWithValue("@COMPANY", COMPANY.Text.Trim())
            cmd1.Parameters.AddWithValue("@databasename", databasename.Text.Trim())
            ' Untrimmed, so it must match the stored value exactly; with no match nothing changes
            ' yet the form still closes.
            cmd1.Parameters.AddWithValue("@old_databasename", txt_database.Text)
            cmd1.ExecuteNonQuery()
            End Using
            cnn2.Close()
            End Using
            Me.Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "Frm_UpdateNameCompany.SimpleButton1_Click", Me, ex.Message, MessageBoxIcon.Error, "")

        End Try




    End Sub

End Class
