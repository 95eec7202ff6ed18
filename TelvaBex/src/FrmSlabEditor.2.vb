' Shows the slab editor as a modal dialog for one item: Open builds the form and calls Initialize
' to store the id and trimmed name and set the header, then disposes the form when the dialog
' closes.
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmSlabEditor
    Inherits DevExpress.XtraEditors.XtraForm

    Friend Property ConfirmDeletes As Boolean = True
    ''' <summary>
    ''' Reads the resource entry as a string, encodes it as UTF-8 bytes and parses those bytes as an
    ''' SVG image.
    ''' </summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Public Sub New()
        InitializeComponent()
    End Sub

    Private _itemName As String = String.Empty
    Private _itemCode As String = String.Empty
    Private _defaultUnitName As String = String.Empty
    Private _companyTitle As String = String.Empty
    Private _companyAddress As String = String.Empty

    Public Shared Sub Open(owner As Form, itemId As Long, itemName As String)
        ' An id of zero or below returns without creating the form.
        If itemId <= 0 Then Exit Sub
        Using frm As New FrmSlabEditor()
            frm.Initialize(itemId, itemName)
            ' A null owner shows the dialog without a parent window.
            If owner Is Nothing Then
                frm.ShowDialog()
            Else
                frm.ShowDialog(owner)
            End If
        End Using
    End Sub

    Friend Sub Initialize(itemId As Long, itemName As String)
        _itemId = itemId
        ' A null name becomes an empty string before trimming, so the header text is still built.
        _itemName = If(itemName, String.Empty).Trim()
        HeaderLabel.Text = "ألواح الصنف — " & _itemName
    End Sub
End Class
