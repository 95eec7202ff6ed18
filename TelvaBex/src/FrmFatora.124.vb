' Handles the save-item button click by passing SaveItemFromUserAsync to
' RunTrackedUserItemEntryAsync and awaiting it.
Imports System.Text.Json
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Async Sub lets the form keep handling input while the save is awaited.
    ''' </summary>
    Private Async Sub BtnSaveItemButton_Click(sender As Object, e As EventArgs) Handles BtnSaveItem.Click
        Await RunTrackedUserItemEntryAsync(AddressOf SaveItemFromUserAsync)
    End Sub

End Class
