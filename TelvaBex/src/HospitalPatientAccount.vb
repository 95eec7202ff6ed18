' Finds or creates the ledger account tied to a patient in TblSick and returns its TreeID, or
' returns 0 with a reason left in message. A patient already linked to an account other than the
' configured outside default keeps it. Otherwise a new child account is inserted under the
' customer account taken from TreeDr and numbered after its siblings. Its ID is then written back
' to TblSick, so later calls take the early return.
Imports System.Collections.Generic
Imports System.Data

Public Module HospitalPatientAccount

    Public Function EnsurePatientAccount(ByVal sickNo As Long, ByRef message As String) As Long
        message = ""

        If sickNo <= 0 Then
            message = "لم يتم تحديد المريض."
            Return 0
        End If

        If TreeDr Is Nothing Then
            message = "إعدادات الحسابات الثابتة غير محملة."
            Return 0
        End If

        Dim patientTable As DataTable = OBJ.GetDataTable("SELECT SickName, TreeID FROM TblSick WHERE SickNo=" & sickNo)
        If IsNothing(patientTable) OrElse patientTable.Rows.Count = 0 Then
            message = "المريض غير موجود."
            Return 0
        End If

        Dim existingAccountID = OBJ.ToDec(patientTable.Rows(0)("TreeID"), Nothing)
        Dim defaultOutsideID = OBJ.ToDec(TreeDr("TreeID_HospitalOutsideEiada"), Nothing)
        ' A zero TreeID and the shared default account both count as unlinked, so patients in
        ' either state get their own account.
        If existingAccountID <> 0 AndAlso existingAccountID <> defaultOutsideID Then
            Return CLng(existingAccountID)
        End If

        Dim customerTable As DataTable = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeDr("TreeID_Customer"), Nothing))
        If IsNothing(customerTable) OrElse customerTable.Rows.Count = 0 Then
            message = "لا يـمـكن إنشاء حسـاب للحالة لأن حسـاب العملاء غير محدد في شجرة الحسابات"
            Return 0
        End If

        Dim customerRow As DataRow = customerTable.Rows(0)
        Dim parentID = customerRow("TreeID")
        Dim parentNum = customerRow("TreeNum")
        Dim parentLevel = customerRow("TreeLevel")
        Dim newLevel = OBJ.ToDec(parentLevel, Nothing) + 1
        Dim treeType = customerRow("TreeType")
        Dim TreeNum = ""
        Dim TreeName = patientTable.Rows(0)("SickName").ToString.Trim
        ' countN is only used when the parent has no children yet.
        Dim countN = OBJ.ToDec(OBJ.GetValue("SELECT COUNT(TreeNum) AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(parentID, Nothing), "TreeNum"), Nothing) + 1

        Dim sqlTree As String = "SELECT TOP(1) TreeNum AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(parentID, Nothing) & " ORDER BY CAST(TreeNum AS bigint) DESC "
        Dim firstTree = OBJ.GetValue(sqlTree, "TreeNum")
        ' Example: with parent number 12 and no children, countN is 1 and the new number is 12001.
        ' When children exist, the parent prefix is stripped from the highest numeric child number
        ' before GetNextSerial extends it.
        If firstTree.Trim = "" Then
            TreeNum = parentNum & "00" & countN
        Else
            Dim lastTree = If(firstTree.ToString.StartsWith(parentNum.ToString), firstTree.ToString.Substring(parentNum.ToString.Length), firstTree.ToString)
            ' A child numbered exactly like its parent leaves an empty suffix, so the parent
            ' number is passed instead.
            If lastTree = "" Then lastTree = parentNum

            TreeNum = parentNum & GetNextSerial(lastTree)
        End If


        Dim data As New Dictionary(Of String, Object) From {
                {"TreeParentID", parentID},
                {"TreeLevel", newLevel},
                {"TreeNum", TreeNum},
                {"TreeName", TreeName},
                {"TreeType", treeType},
                {"MelsavelFirstMa", 0},
                {"MelsavelFirstDa", 0},
                {"HideTree", 0},
                {"TreeCurrID", SysCurrID},
                {"TreeCostID", 0},
                {"SaveUser", User},
                {"SaveDate", Format(Now, "yyyy-MM-dd")},
                {"SaveTime", Format(Now, "HH:mm:ss")}
            }

        Dim result As String = OBJ.AddFieldRow("TblTree", data)
        If result <> "" Then
            message = result
            Return 0
        End If

        ' The new ID is taken as the largest TreeID under this parent, which holds only if the
        ' inserted row received the highest ID among its siblings.
        Dim newAccountID = OBJ.ToDec(OBJ.GetMaxID("TblTree", "TreeID", " WHERE TreeParentID=" & OBJ.ToDec(parentID, Nothing)), Nothing)
        If newAccountID = 0 Then
            message = "تعذر قراءة رقم حساب المريض الجديد."
            Return 0
        End If

        ' Linking the patient here makes the next call return this account at the early exit
        ' instead of creating another one.
        OBJ.SqlCommand("UPDATE TblSick SET TreeID=" & newAccountID & " WHERE SickNo=" & sickNo, False)
        Return CLng(newAccountID)
    End Function

End Module
