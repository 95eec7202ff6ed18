' Loads the single company-info row from TblInfo into the form's editors, lets the user pick a
' logo that is copied into an rsc folder under the startup path, and saves by rewriting TblInfo
' from the form. Two flags set during load, _infoHasRow and _infoLoadFailed, drive the SaveStatus
' callbacks and block saving after a failed read. Saving reports through a token from
' SaveStatus.BeginOperation and clears the session cache on success.
Imports System.IO
Imports DevExpress.XtraEditors

Public Class FrmInfo
    Private _infoHasRow As Boolean
    Private _infoLoadFailed As Boolean
    Public Sub New()
        InitializeComponent()
        ' These lambdas are evaluated whenever SaveStatus asks, so they reflect the flags at that
        ' moment; the identity is empty until a row has been loaded or saved.
        SaveStatus.RecordIdentity = Function() If(_infoHasRow, "company-info", "")
        SaveStatus.RecordState = Function() If(_infoLoadFailed, "تعذر القراءة", "")
    End Sub
    Private Sub Frm_Info_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Only when User is 0 can the client name be edited; any other value disables that editor.
        If User = 0 Then
            ClientName.Enabled = True
        Else
            ClientName.Enabled = False
        End If

        ' Set before reading so that any exception leaves it True; only the two success paths
        ' below clear it, and btn_save_Click refuses to save while it stays True.
        _infoLoadFailed = True
        Using SaveStatus.BeginLoading()
            Try

                Dim DT As DataTable = OBJ.GetDataTable("SELECT * FROM TblInfo")
                ' An empty table is a valid state, not a failure; Exit Sub leaves the Using block
                ' first, so the loading scope is disposed before the sub returns.
                If DT.Rows.Count = 0 Then
                    _infoHasRow = False
                    _infoLoadFailed = False
                    SaveStatus.ReportLoaded()
                    Exit Sub
                End If
                ' Only the first row is read; any further rows are ignored.
                With DT.Rows(0)
                    If Not IsDBNull(.Item("Titel")) Then Titel.Text = .Item("Titel")
                    If Not IsDBNull(.Item("SubTitel")) Then SubTitel.Text = .Item("SubTitel")
                    If Not IsDBNull(.Item("Adress")) Then Adress.Text = .Item("Adress")

                    If Not IsDBNull(.Item("Titel_2")) Then Titel_2.Text = .Item("Titel_2")
                    If Not IsDBNull(.Item("SubTitel_2")) Then SubTitel_2.Text = .Item("SubTitel_2")
                    If Not IsDBNull(.Item("Adress_2")) Then Adress_2.Text = .Item("Adress_2")
                    If Not IsDBNull(.Item("ImagePath")) Then ImagePath.Text = .Item("ImagePath")
                    If Not IsDBNull(.Item("ClientName")) Then ClientName.Text = .Item("ClientName")
                    If Not IsDBNull(.Item("Note")) Then Note.Text = .Item("Note")

                    If Not IsDBNull(.Item("LogoSetting")) Then
                        Dim LogoSettingValue As Object = OBJ.ToDec(.Item("LogoSetting"), Nothing)
                        ' Out-of-range values leave the selection unchanged, e.g. with three items
                        ' a stored 3 or -1 is skipped.
                        If LogoSettingValue >= 0 AndAlso LogoSettingValue < LogoSetting.Properties.Items.Count Then
                            LogoSetting.SelectedIndex = LogoSettingValue
                        End If
                    End If

                    _infoHasRow = True
                    _infoLoadFailed = False
                End With
            Catch ex As Exception
                Call FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmInfo.Frm_Info_Load", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End Try
        End Using

        ' Reported after the Using block ends, so the loading scope is already closed.
        If Not _infoLoadFailed Then
            SaveStatus.ReportLoaded()
        End If
    End Sub

    Private Sub btn_save_Click(sender As Object, e As EventArgs) Handles btn_save.Click
        If _infoLoadFailed Then
            XtraMessageBox.Show(Me, "تعذر قراءة بيانات الشركة. أعد فتح الشاشة قبل الحفظ.", "بيانات الشركة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim saveToken = SaveStatus.BeginOperation()
        Try
            ' The "1=1" condition matches every row of TblInfo; a non-empty returned string
            ' signals failure.
            ERR = OBJ.AddNewRowByDelete("TblInfo", "1=1", Me, False, Nothing)
        Catch ex As Exception
            ' An exception here leaves the database outcome unknown, so the save is reported as
            ' unknown rather than failed.
            SaveStatus.ReportSaveUnknown(saveToken)
            Call FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تأكيد الحفظ. أعد قراءة البيانات قبل المحاولة.", ex, "FrmInfo.btn_save_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Exit Sub
        End Try

        If ERR.Trim <> "" Then
            SaveStatus.ReportSaveUnknown(saveToken)
            Call FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmInfo.btn_save_Click", Me, MessageBoxIcon.Exclamation)
        Else
            _infoHasRow = True
            SaveStatus.ReportSaved(saveToken, "تم حفظ بيانات الشركة")
            Call VelratoReadOnlyDataLoader.ClearSessionCache()
            XtraMessageBox.Show("تم حفظ البيانات بنجـاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
        ' Reached after both a successful and an error-string save; the exception path exits
        ' earlier and writes no history.
        Call SetUserHistory(0, 0, "بيانات النشاط", "تعديل بيانات النشاط عند الساعة: " & Now & " ")
    End Sub

    Private Sub BtnSelectImage_Click(sender As Object, e As EventArgs) Handles BtnSelectImage.Click
        Try
            Dim file As New OpenFileDialog
            file.Filter = "ملفات الصور (*.jpj, *.jpeg, *.jpe, *.jfif, *.png)|*.jpj; *.jpeg; *.jpe; *.jfif; *.png; *.JPG"
            file.Title = "إخـتيـار الصـورة"
            If file.ShowDialog = DialogResult.Cancel Then Exit Sub
            Dim oldImagePath = file.FileName
            Dim previousImagePath = ImagePath.Text
            ' Only the file name is kept, e.g. C:\pics\logo.png becomes logo.png, and the file is
            ' copied to rsc\logo.png under the startup path.
            Dim ImagePathName() As String = oldImagePath.Split("\")
            ImagePath.Text = ImagePathName(ImagePathName.Length - 1)
            If ImagePath.Text <> previousImagePath Then SaveStatus.ReportEdited()
            Dim img As String = Application.StartupPath & "\rsc\" & ImagePath.Text
            If Not Directory.Exists(Application.StartupPath & "\rsc") Then
                Directory.CreateDirectory(Application.StartupPath & "\rsc")
            End If
            ' Avoids copying a file onto itself when the chosen image already sits in the rsc
            ' folder.
            If Not String.Equals(Path.GetFullPath(oldImagePath), Path.GetFullPath(img), StringComparison.OrdinalIgnoreCase) Then
                My.Computer.FileSystem.CopyFile(oldImagePath, img, True)
            End If
        Catch ex As Exception
            ' ReportEdited may already have run before a failure, so the status can show an edit
            ' even though the path is cleared.
            ImagePath.Text = ""
            Call FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmInfo.BtnSelectImage_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
End Class
