' Guards this DevExpress form's lifecycle and wires its keyboard and item-picker behaviour. When
' SilaReferenceMode is active and refuses the screen, OnLoad closes the form and sets
' _referenceRefused, which makes the other lifecycle overrides skip their base handlers. The item
' picker on ItemName searches only while BtnSearchItem is enabled, and its clear action blanks the
' item fields.
Imports DevExpress.XtraEditors

Partial Public Class FrmItemJard
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' The flag is set before Close so the overrides below see it, and MyBase.OnLoad is
        ' skipped, so Load handlers never run.
        If SilaReferenceMode.Active AndAlso SilaReferenceMode.RefuseScreen(Me) Then
            _referenceRefused = True
            Me.Close()
            Exit Sub
        End If
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        ' Once refused, no Shown, Activated, FormClosing or FormClosed handlers run.
        If _referenceRefused Then Exit Sub
        MyBase.OnShown(e)
    End Sub

    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        If _referenceRefused Then Exit Sub
        MyBase.OnActivated(e)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If _referenceRefused Then Exit Sub
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If _referenceRefused Then Exit Sub
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub FrmItemJard_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F1, F10 and F12 map to BtnNew, BtnSave and BtnPrint.
        VelratoDocumentKeys.Press(
            e,
            New Dictionary(Of Keys, SimpleButton) From
            {
                {Keys.F1, BtnNew},
                {Keys.F10, BtnSave},
                {Keys.F12, BtnPrint}
            })
    End Sub
    Private Sub EnsureItemPickerEditors()
        VelratoItemPickerEditorSupport.Attach(
            ItemName,
            Sub()
                If Not BtnSearchItem.Enabled Then Exit Sub
                BtnSearchItem_Click(BtnSearchItem, EventArgs.Empty)
            End Sub,
            AddressOf ClearJardItemPicker)
    End Sub

    Private Sub ClearJardItemPicker()
        ' While searching is disabled, clearing is ignored too, so the picked item stays.
        If Not BtnSearchItem.Enabled Then Exit Sub
        ' The list includes derived fields such as Ajez, Zyada, AljardQema and the StoreMelsavel
        ' balances, so no figure from the previous item carries over.
        Dim VisibleEditors = New DevExpress.XtraEditors.BaseEdit() {ItemID, SearchedItemID, ItemName, TxtItemBarcode, UnitID, UnitName, UnitKmia, ItemCost, JardCost, StoreMelsavel, StoreMelsavelHajez, FatoraKmia, Kmia, Ajez, Zyada, AljardQema, KmiaType, SlahiaDate}
        For Each EditorItem In VisibleEditors
            EditorItem.EditValue = Nothing
        Next
        CurrentItemHasSlahia = False
        GroupSlahiaDate.Visible = False
        ' Focus returns to ItemName for picking the next item.
        ItemName.Select()
    End Sub
End Class
