Imports System.Windows.Forms
Imports TelvaBex

' The forms of these tests share one message loop under Xvfb, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ChooseBranchTests
    <Fact>
    Public Sub EnterChoosesTheBranchTheFormFocusedFirst()
        Dim branches As New DataTable()
        branches.Columns.Add("BranchID", GetType(Long))
        branches.Columns.Add("BranchName", GetType(String))
        branches.Rows.Add(1L, "Main")
        branches.Rows.Add(7L, "North")
        Using form As New FrmChooseBranch(branches, 7L, False)
            form.Show()
            Application.DoEvents()
            CType(form.Controls.Find("BtnEnter", True).Single(), Button).PerformClick()
            Assert.Equal(7L, form.SelectedBranchID)
            Assert.Equal(DialogResult.OK, form.DialogResult)
        End Using
    End Sub
End Class
