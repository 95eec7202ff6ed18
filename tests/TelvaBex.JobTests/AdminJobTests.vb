Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' Administration jobs as a signed-in admin runs them, on a company made from the template on the SQL Server stand-in.
Public Class AdminJobTests
    ''' <summary>Runs act, closing and noting (caption: text) each window it opens, but the screens of the given types.</summary>
    Private Shared Function Boxes(act As Action, ParamArray screens As Type()) As List(Of String)
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        Dim target = TryCast(act.Target, Form)
        If target IsNot Nothing Then before.Add(target)
        Dim opened As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) Not before.Contains(o) AndAlso Not screens.Contains(o.GetType())).ToList()
                                            Dim text = String.Join(";", f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f))).Concat(Texts(f)))
                                            opened.Add(f.Text & ": " & CStr(text))
                                            f.Close()
                                        Next
                                    End Sub
            closer.Start()
            act()
            Application.DoEvents()
        End Using
        Return opened
    End Function

    Private Shared Function Texts(c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x.Text}.Concat(Texts(x)))
    End Function

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Dim found = form.Controls.Find(name, True)
        If found.Length <> 1 Then Throw New InvalidOperationException(form.Name & " has no " & name & (If(form.IsDisposed, " (closed)", "")))
        Return CType(found(0), T)
    End Function

    Private Shared Sub Click(form As Form, name As String)
        Find(Of Button)(form, name).PerformClick()
    End Sub

    <Fact>
    Public Sub SettingsSavedInTheSettingsScreenAreReadBack()
        SignedInCompany.Ensure()
        Dim setting As New FrmSetting()
        Dim shown = Boxes(AddressOf setting.Show)
        Assert.False(setting.IsDisposed, String.Join(" | ", shown))
        Dim year = Find(Of DevExpress.XtraEditors.DateEdit)(setting, "YearStartDate")
        Dim start = year.EditValue
        year.EditValue = Nothing
        Assert.Contains(Boxes(Sub() Click(setting, "btn_save")), Function(b) b.Contains("العام المالي"))
        year.EditValue = start
        Dim gift = Find(Of DevExpress.XtraEditors.ToggleSwitch)(setting, "AllowGift")
        Dim wanted = Not gift.IsOn
        gift.IsOn = wanted
        Dim saved = Boxes(Sub() Click(setting, "btn_save"))
        setting.Close()
        setting = New FrmSetting()
        Boxes(AddressOf setting.Show)
        Assert.True(wanted = Find(Of DevExpress.XtraEditors.ToggleSwitch)(setting, "AllowGift").IsOn, String.Join(" | ", saved))
        setting.Close()
    End Sub

    <Fact>
    Public Sub FreeQueryChangesAndShowsTheCompanysRows()
        SignedInCompany.Ensure()
        Dim query As New FrmQuery()
        Boxes(AddressOf query.Show)
        Assert.Contains(Boxes(Sub() Click(query, "btn_ok")), Function(b) b.StartsWith("Query"))
        Find(Of Control)(query, "QueryText").Text = "UPDATE TblProgSetting SET AdminNote = N'from the query screen'"
        Dim ran = Boxes(Sub() Click(query, "btn_ok"))
        Find(Of Control)(query, "QueryText").Text = "SELECT AdminNote FROM TblProgSetting"
        ran.AddRange(Boxes(Sub() Click(query, "btn_ok")))
        Dim view = CType(query.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(query), DevExpress.XtraGrid.Views.Grid.GridView)
        Assert.True(view.RowCount > 0, String.Join(" | ", ran))
        Assert.Equal("from the query screen", CStr(view.GetRowCellValue(0, "AdminNote")))
        query.Close()
    End Sub
End Class
