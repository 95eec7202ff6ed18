Imports PrivaFen.MainLibalary

Public Class ListTests

    <Fact>
    Public Sub RemoveDuplicateRowsKeepsTheFirstOfEachKey()
        Dim table As New DataTable()
        table.Columns.Add("K")
        table.Columns.Add("V")
        table.Rows.Add("a", "1")
        table.Rows.Add("b", "2")
        table.Rows.Add("a", "3")
        Dim result = New EvnolorLibalary().RemoveDuplicateRows(table, "K")
        Assert.Equal({"1", "2"}, result.Rows.Cast(Of DataRow).Select(Function(row) CStr(row("V"))))
    End Sub

    <Fact>
    Public Sub GetIndexOfItemFindsAnItemByItsDisplayText()
        Dim combo As New DevExpress.XtraEditors.ComboBoxEdit()
        combo.Properties.Items.Add(New EvnolorLibalary.MyList1("one", "1"))
        combo.Properties.Items.Add(New EvnolorLibalary.MyList1("two", "2"))
        Dim library As New EvnolorLibalary()
        Assert.Equal(1, library.GetIndexOfItem(combo, "two"))
        Assert.Equal(-1, library.GetIndexOfItem(combo, "three"))
    End Sub

    <Fact>
    Public Sub LegacyFieldTextBecomesNamedValues()
        Dim values = EvnolorLibalary.ParseLegacyFieldValues("Name = Ali, Qty=3,")
        Assert.Equal({"Name", "Qty"}, values.Select(Function(item) item.Key))
        Assert.Equal({"Ali", "3"}, values.Select(Function(item) CStr(item.Value)))
    End Sub

    <Fact>
    Public Sub RepeatedOrBadFieldNamesAreRefused()
        Assert.Throws(Of ArgumentException)(Function() EvnolorLibalary.ParseLegacyFieldValues("A=1,a=2"))
        Assert.Throws(Of FormatException)(Function() EvnolorLibalary.ParseLegacyFieldValues("A B=1"))
    End Sub

    <Fact>
    Public Sub ApplyFieldValuesFillsTheRowAndRefusesAReadOnlyColumn()
        Dim table As New DataTable()
        table.Columns.Add("Qty", GetType(Integer))
        table.Columns.Add("Code").ReadOnly = True
        Dim row = table.NewRow()
        EvnolorLibalary.ApplyFieldValues(row, {New KeyValuePair(Of String, Object)("Qty", 3)})
        Assert.Equal(3, row("Qty"))
        Assert.Throws(Of ArgumentException)(Sub() EvnolorLibalary.ApplyFieldValues(row, {New KeyValuePair(Of String, Object)("Code", "x")}))
    End Sub

    <Fact>
    Public Sub ClearControlsEmptiesOnlyTheTaggedControls()
        Dim panel As New Panel()
        Dim tagged As New TextBox With {.Tag = "CLEAR", .Text = "x"}
        Dim kept As New TextBox With {.Text = "y"}
        panel.Controls.Add(tagged)
        Using form As New Form()
            form.Controls.AddRange({panel, kept})
            Call New EvnolorLibalary().ClearControls(form, "CLEAR")
        End Using
        Assert.Equal("", tagged.Text)
        Assert.Equal("y", kept.Text)
    End Sub

End Class
