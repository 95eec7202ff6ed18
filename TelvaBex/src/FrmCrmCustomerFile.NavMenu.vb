' Builds a navigation context menu whose three items open the customer's account transactions, the
' client index and the sales invoice list, each through that form's ShowSingleton with the shared
' service and fields read from CrmClient. Each item's drop-down is sized and styled to match the
' menu, and the menu disposes itself after it closes.
Imports System.Threading.Tasks
Imports DevExpress.Printing.Core
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraLayout
Partial Public Class FrmCrmCustomerFile
    Private Sub ShowNavMenu(sender As Object, location As Point)
        Dim menu As New ContextMenuStrip()
        Dim mi As SilaMenuItem
        menu.ImageScalingSize = New Size(24, 24)
        menu.Font = New Font("Tajawal", 11)

        ' The lambdas read CrmClient when an item is clicked, not when the menu is built, so they
        ' see its values at that moment.
        mi = menu.AddItem("الانتقال إلى حساب العميل", My.Resources.money_bag, Sub()
                                                                                  FrmArTransactions.ShowSingleton(service,
                                                                                      CrmClient.AccWalAct,
                                                                                      CrmClient.AccWalFin)
                                                                              End Sub)
        ' mi is reassigned after each AddItem, so these two lines style only the item just added
        ' and must follow it.
        mi.DropDown.ImageScalingSize = New Size(32, 32)
        mi.DropDown.Font = menu.Font

        mi = menu.AddItem("الانتقال إلى  فهرس العملاء", My.Resources.client_list, Sub()
                                                                                      FrmCrmClients.ShowSingleton(service, CrmClient.PartyCode)
                                                                                  End Sub)

        mi.DropDown.ImageScalingSize = New Size(32, 32)
        mi.DropDown.Font = menu.Font
        mi = menu.AddItem("الانتقال إلى جدول الانتاج", My.Resources.list, Sub()
                                                                              FrmCrmSalesInvoices.ShowSingleton(service, CrmClient.PartyCode)
                                                                          End Sub)

        mi.DropDown.ImageScalingSize = New Size(32, 32)
        mi.DropDown.Font = menu.Font
        ' Disposal is posted rather than done inside Closed, so the menu is not torn down while
        ' its own event is still running.
        AddHandler menu.Closed, Sub(s, e) BeginInvoke(Sub() menu.Dispose())
        ' The menu appears 60 pixels right of the sender's top-left corner.
        menu.Show(sender, 60, 0)
    End Sub
End Class
