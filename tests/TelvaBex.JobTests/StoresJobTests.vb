Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The stores jobs as a user runs them: signed in on a company made from the template (SignedInCompany), each screen
' opened from FrmMain's ribbon item, on the SQL Server stand-in. The licence check (which refuses here) stays in the
' program; the tests begin behind it, with the licence's answer for the inventory module.
Public Class StoresJobTests

    Private Shared Function SignedInMain() As FrmMain
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "المخزون", True, CType(Nothing, Boolean?)))
        Return New FrmMain()
    End Function

    Private Shared Sub Licence(answer As Func(Of String, Boolean?))
        GetType(FrmMain).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer").SetValue(Nothing, answer)
    End Sub

    ''' <summary>Runs act; answers each box it opens (Yes/OK; an input box gets typed first) and returns their texts.</summary>
    Private Shared Function Boxes(act As Action, Optional typed As String = "") As String
        Dim seen As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            Dim input = All(box).OfType(Of TextBox)().FirstOrDefault()
                                            If input IsNot Nothing Then input.Text = typed
                                            seen.Add(String.Join(" ", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box)).Concat(All(box).Select(Function(c) c.Text))))
                                            box.DialogResult = If(box.AcceptButton IsNot Nothing OrElse input IsNot Nothing, DialogResult.OK, DialogResult.Yes)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            act()
            Application.DoEvents()
        End Using
        Return String.Join(" | ", seen)
    End Function

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        Return {c}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf All))
    End Function

    Private Shared Function Open(Of T As Form)(main As FrmMain, bar As String) As T
        Dim item = CType(GetType(FrmMain).GetProperty(bar, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
        Dim shown = Boxes(AddressOf item.PerformClick)
        Dim form = Application.OpenForms.OfType(Of T)().FirstOrDefault()
        If form Is Nothing Then Throw New InvalidOperationException(bar & ": " & shown)
        Return form
    End Function

    Private Shared Function Field(form As Control, name As String) As Control
        Return form.Controls.Find(name, True).First()
    End Function

    Private Shared Function Click(form As Control, button As String, Optional typed As String = "") As String
        Return Boxes(AddressOf CType(Field(form, button), Button).PerformClick, typed)
    End Function

    <Fact>
    Public Sub ItemCardSavesTwoItemsWithUnitBarcodeAndPriceAndFindsThemAgain()
        Dim main = SignedInMain()
        Try
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(card, "BtnSave"))
            For Each item In {({"Cement bag 50kg", "كيس", "12.5", "6221000000011"}), ({"Steel rod 12mm", "قطعة", "80", "6221000000028"})}
                Click(card, "BtnNew") : Click(card, "BtnNew")
                Field(card, "ItemName").Text = item(0) : Field(card, "DefultUnitName").Text = item(1)
                Field(card, "ItemSar").Text = item(2) : Field(card, "ItemBarcode").Text = item(3)
                Assert.Equal("", Click(card, "BtnSave"))
            Next
            ' The list shows both; the barcode search brings the first back onto the card with its price.
            Dim list = CType(card.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(card), DevExpress.XtraGrid.Views.Grid.GridView)
            Dim until = Now.AddSeconds(20)
            While list.RowCount < 2 AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(50) : End While
            Assert.Equal({"Cement bag 50kg", "Steel rod 12mm"}, Enumerable.Range(0, list.RowCount).Select(Function(r) CStr(list.GetRowCellValue(r, "ItemName"))).OrderBy(Function(n) n))
            Click(card, "BtnNew") : Click(card, "BtnNew")
            Boxes(Sub() Field(card, "TxtItemBarcode").GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Field(card, "TxtItemBarcode"), {EventArgs.Empty}), "6221000000011")
            Assert.Equal("Cement bag 50kg", Field(card, "ItemName").Text)
            Assert.Equal(12.5D, CDec(Field(card, "ItemSar").Text))
        Finally
            Licence(Nothing)
        End Try
    End Sub
End Class
