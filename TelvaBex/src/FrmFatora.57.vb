' Handles the invoice form's add-party button. It picks a customer or supplier card for the
' invoice, fills the party fields from TblTree and then applies that party's customer-group
' defaults. FormType_Number sets three things: which tree root is used as a fallback, which
' permission field is checked, and which branch runs. Every branch repeats the same fill sequence:
' read the name and mobile, show the balance, move focus, then copy the name into the restaurant
' note, the device-repair fields and the shipping fields when those modes are active. The
' group-defaults step at the end runs whenever TreeID holds a party, whether it was just filled or
' was already set.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Data.SqlClient
Imports ZaldaTor.Core
Imports TelvaBex.VelratoTelegram
Imports System.Linq
Imports System.Data.OleDb
Imports DevExpress.XtraCharts
Imports DevExpress.XtraCharts.Designer
Imports System.ServiceProcess
Imports DevExpress.XtraSpreadsheet.Commands
Imports TelvaBex.FrmSMS
Imports TelvaBex.FrmFatoraPayments
Imports TelvaBex.VelratoAnimatorModule
Imports TelvaBex.VelratoConstantsModule
Imports TelvaBex.FrmSetting

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Runs the party pick for the current invoice kind. The existing TreeID text decides the path:
    ''' when it is zero the fields are filled here, and otherwise the work is handed to
    ''' TreeName_ButtonClick.
    ''' </summary>
    Private Sub BtnAddTreeName_Click(sender As Object, e As EventArgs) Handles BtnAddTreeName.Click

        ' With no invoice-specific tree root set, the customer or supplier root is used. The
        ' choice is written back to Sheet_TreeID_FatoraTree, so it persists for later clicks.
        If Sheet_TreeID_FatoraTree = 0 Then

            ' Type 15 counts as customer-side here and so gets the customer root. The branches
            ' below have no case for 15, so for that type only the group-defaults step at the end
            ' can run.
            Dim ShowCustomer As Boolean = FormType_Number = 1 Or FormType_Number = 3 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 15
            Dim ShowSopplier As Boolean = FormType_Number = 2 Or FormType_Number = 4 Or FormType_Number = 6 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 14 Or FormType_Number = 16

            If ShowCustomer Then
                Sheet_TreeID_FatoraTree = Sheet_TreeID_Customer
            ElseIf ShowSopplier Then
                Sheet_TreeID_FatoraTree = Sheet_TreeID_Supplier
            End If


        End If

        ' This is an SQL prefix; the TreeID is appended as text at each use. It drops one leading
        ' zero from the stored mobile and prefixes the country code, so ContCode "+99" with
        ' MobileNo "0123" gives "+99123".
        Dim FromMobileNO As String = "SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID="

        ' Types 1, 3, 5 and 17 open the card under "BarCustomer". Types 2, 4, 13, 14, 16 and 18
        ' use "BarSupplier".
        If FormType_Number = 1 Then

            ' The permission check only runs when a user row is loaded. With UserDr Nothing the
            ' check is skipped and the card opens.
            If IsNothing(UserDr) = False Then
                If SilaPermissionEvaluator.EvaluateLegacyField("BarCustomer", True) = False Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            ' Returns the TreeID chosen on the card or party screen, rooted at
            ' Sheet_TreeID_FatoraTree. A value of 0 means nothing was chosen.
            Dim CustomerID As Long = SilaPartyCardRouting.OpenCardOrParty(Me, "BarCustomer", OBJ.ToDec(Sheet_TreeID_FatoraTree), "")

            ' Leaving here also skips the group-defaults step at the end, so a cancelled pick
            ' changes nothing on the form.
            If CustomerID = 0 Then Return

            ' Fields are only filled when the invoice has no party yet. When one is set, the
            ' returned CustomerID is not used and TreeName_ButtonClick takes over.
            If OBJ.ToDec(TreeID.Text) = 0 Then
                TreeID.Text = CustomerID
                ' The name is shown as "TreeNum-TreeName". The note and repair steps take
                ' Split("-")(1), the text between the first and second dash, so "105-North-Shop"
                ' gives "North"; the shipping name keeps all after the first dash, "North-Shop".
                TreeName.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeName")
                ' Reuses the FromMobileNO prefix, so the mobile arrives already carrying its
                ' country code.
                MobileNo.Text = OBJ.GetValue(FromMobileNO & OBJ.ToDec(TreeID.Text), "MobileNo")
                ' Both arms call InvoiceBranchBalanceText, so the balance text shown does not
                ' depend on CurrID here.
                If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                Else
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                End If
                ' Focus goes to the store field when no store is chosen. Otherwise the barcode box
                ' is cleared and focused, ready for item entry.
                If OBJ.ToDec(StoreID.Text) = 0 Then
                    StoreName.Select()
                Else
                    ItemBarcode.Text = ""
                    ItemBarcode.Select()
                End If
                ' An existing note is never overwritten; restaurant mode only fills an empty note.
                If FatoraNote.Text.Trim = "" Then
                    If Sheet_Fatora_Resturant = 1 Then
                        If TreeName.Text.Contains("-") = True Then
                            FatoraNote.Text = TreeName.Text.Trim.Split("-")(1)
                            ' Two spaces separate the name from the mobile. The "+218" prefix is
                            ' swapped for "0", so a mobile stored as "+218123" appears as "0123".
                            FatoraNote.Text &= "  " & MobileNo.Text.Trim.Replace("+218", "0")
                        End If
                    End If
                End If

                ' In device-repair mode the customer name and mobile are replaced only when
                ' DeviceCustomerName already contains a dash. Otherwise both fields keep what was
                ' typed.
                If Sheet_Fatora_DeviceFix = 1 Then
                    If DeviceCustomerName.Text.Contains("-") Then
                        DeviceCustomerName.Text = TreeName.Text.Trim.Split("-")(1)
                        DeviceCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                End If

                ' Shipping details are filled only when a shipping company is set. The shipping
                ' tab is then made visible.
                If OBJ.ToDec(ShippingComID.Text) <> 0 Then
                    ' A split count of 2 keeps everything after the first dash, so names
                    ' containing dashes survive whole. Index 1 depends on the dash that the
                    ' TreeNum + '-' + TreeName query puts in.
                    ShippingCustomerName.Text = TreeName.Text.Trim.Split(New Char() {"-"c}, 2)(1)

                    ' A mobile that IsNumeric rejects leaves the shipping mobile empty rather than
                    ' copying it.
                    If Not IsNumeric(MobileNo.Text.Trim) Then
                        ShippingCustomerMobile.Text = ""
                    Else
                        ShippingCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                    ' Reads the address directly by TreeID, separately from the name and mobile
                    ' queries.
                    ShippingAdress.Text = OBJ.GetValue("SELECT TreeAddress FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeAddress")
                    XtraTabPageShipping.PageVisible = True
                End If

            Else
                ' Called with Nothing for sender and args, so that handler must not depend on
                ' either.
                TreeName_ButtonClick(Nothing, Nothing)
            End If
        ElseIf FormType_Number = 2 Or FormType_Number = 14 Or FormType_Number = 16 Then

            If IsNothing(UserDr) = False Then
                If SilaPermissionEvaluator.EvaluateLegacyField("BarSupplier", True) = False Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            ' A 0 result returns at the next line, before any field changes.
            Dim CustomerID As Long = SilaPartyCardRouting.OpenCardOrParty(Me, "BarSupplier", OBJ.ToDec(Sheet_TreeID_FatoraTree), "")

            If CustomerID = 0 Then Return

            ' Same guard as the customer branch: an invoice that already has a party goes to
            ' TreeName_ButtonClick.
            If OBJ.ToDec(TreeID.Text) = 0 Then
                TreeID.Text = CustomerID
                TreeName.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeName")
                MobileNo.Text = OBJ.GetValue(FromMobileNO & OBJ.ToDec(TreeID.Text), "MobileNo")
                If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                Else
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                End If
                If OBJ.ToDec(StoreID.Text) = 0 Then
                    StoreName.Select()
                Else
                    ItemBarcode.Text = ""
                    ItemBarcode.Select()
                End If
                ' The note is only filled when empty and in restaurant mode, as in the first
                ' branch.
                If FatoraNote.Text.Trim = "" Then
                    If Sheet_Fatora_Resturant = 1 Then
                        If TreeName.Text.Contains("-") = True Then
                            FatoraNote.Text = TreeName.Text.Trim.Split("-")(1)
                            FatoraNote.Text &= "  " & MobileNo.Text.Trim.Replace("+218", "0")
                        End If
                    End If
                End If
                If Sheet_Fatora_DeviceFix = 1 Then
                    If DeviceCustomerName.Text.Contains("-") Then
                        DeviceCustomerName.Text = TreeName.Text.Trim.Split("-")(1)
                        DeviceCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                End If

                ' Shipping fields fill only when a shipping company is set, matching the customer
                ' branch.
                If OBJ.ToDec(ShippingComID.Text) <> 0 Then

                    ShippingCustomerName.Text = TreeName.Text.Trim.Split(New Char() {"-"c}, 2)(1)

                    If Not IsNumeric(MobileNo.Text.Trim) Then
                        ShippingCustomerMobile.Text = ""
                    Else
                        ShippingCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                    ShippingAdress.Text = OBJ.GetValue("SELECT TreeAddress FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeAddress")
                    XtraTabPageShipping.PageVisible = True
                End If
            Else
                TreeName_ButtonClick(Nothing, Nothing)
            End If
        ElseIf FormType_Number = 3 Then
            If IsNothing(UserDr) = False Then
                If SilaPermissionEvaluator.EvaluateLegacyField("BarCustomer", True) = False Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            ' Uses the same tree root chosen at the top of the method.
            Dim CustomerID As Long = SilaPartyCardRouting.OpenCardOrParty(Me, "BarCustomer", OBJ.ToDec(Sheet_TreeID_FatoraTree), "")

            If CustomerID = 0 Then Return

            ' Only an invoice with no party is filled here.
            If OBJ.ToDec(TreeID.Text) = 0 Then
                TreeID.Text = CustomerID
                TreeName.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeName")
                MobileNo.Text = OBJ.GetValue(FromMobileNO & OBJ.ToDec(TreeID.Text), "MobileNo")
                If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                Else
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                End If
                If OBJ.ToDec(StoreID.Text) = 0 Then
                    StoreName.Select()
                Else
                    ItemBarcode.Text = ""
                    ItemBarcode.Select()
                End If
                ' The restaurant note is only written when it is empty.
                If FatoraNote.Text.Trim = "" Then
                    If Sheet_Fatora_Resturant = 1 Then
                        If TreeName.Text.Contains("-") = True Then
                            FatoraNote.Text = TreeName.Text.Trim.Split("-")(1)
                            FatoraNote.Text &= "  " & MobileNo.Text.Trim.Replace("+218", "0")
                        End If
                    End If
                End If
                If Sheet_Fatora_DeviceFix = 1 Then
                    If DeviceCustomerName.Text.Contains("-") Then
                        DeviceCustomerName.Text = TreeName.Text.Trim.Split("-")(1)
                        DeviceCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                End If

                ' Shipping fields fill only when a shipping company is set.
                If OBJ.ToDec(ShippingComID.Text) <> 0 Then

                    ShippingCustomerName.Text = TreeName.Text.Trim.Split(New Char() {"-"c}, 2)(1)

                    If Not IsNumeric(MobileNo.Text.Trim) Then
                        ShippingCustomerMobile.Text = ""
                    Else
                        ShippingCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                    ShippingAdress.Text = OBJ.GetValue("SELECT TreeAddress FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeAddress")
                    XtraTabPageShipping.PageVisible = True
                End If
            Else
                TreeName_ButtonClick(Nothing, Nothing)
            End If
        ElseIf FormType_Number = 4 Then
            If IsNothing(UserDr) = False Then
                If SilaPermissionEvaluator.EvaluateLegacyField("BarSupplier", True) = False Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            ' A 0 return from the card screen leaves the form untouched.
            Dim CustomerID As Long = SilaPartyCardRouting.OpenCardOrParty(Me, "BarSupplier", OBJ.ToDec(Sheet_TreeID_FatoraTree), "")

            If CustomerID = 0 Then Return

            ' Only an invoice with no party is filled here.
            If OBJ.ToDec(TreeID.Text) = 0 Then
                TreeID.Text = CustomerID
                TreeName.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeName")
                MobileNo.Text = OBJ.GetValue(FromMobileNO & OBJ.ToDec(TreeID.Text), "MobileNo")
                If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                Else
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                End If
                If OBJ.ToDec(StoreID.Text) = 0 Then
                    StoreName.Select()
                Else
                    ItemBarcode.Text = ""
                    ItemBarcode.Select()
                End If
                ' The restaurant note is only written when it is empty.
                If FatoraNote.Text.Trim = "" Then
                    If Sheet_Fatora_Resturant = 1 Then
                        If TreeName.Text.Contains("-") = True Then
                            FatoraNote.Text = TreeName.Text.Trim.Split("-")(1)
                            FatoraNote.Text &= "  " & MobileNo.Text.Trim.Replace("+218", "0")
                        End If
                    End If
                End If
                If Sheet_Fatora_DeviceFix = 1 Then
                    If DeviceCustomerName.Text.Contains("-") Then
                        DeviceCustomerName.Text = TreeName.Text.Trim.Split("-")(1)
                        DeviceCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                End If

                ' Shipping fields fill only when a shipping company is set.
                If OBJ.ToDec(ShippingComID.Text) <> 0 Then

                    ShippingCustomerName.Text = TreeName.Text.Trim.Split(New Char() {"-"c}, 2)(1)

                    If Not IsNumeric(MobileNo.Text.Trim) Then
                        ShippingCustomerMobile.Text = ""
                    Else
                        ShippingCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                    ShippingAdress.Text = OBJ.GetValue("SELECT TreeAddress FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeAddress")
                    XtraTabPageShipping.PageVisible = True
                End If
            Else
                TreeName_ButtonClick(Nothing, Nothing)
            End If
        ElseIf FormType_Number = 5 Or FormType_Number = 17 Then
            If IsNothing(UserDr) = False Then
                If SilaPermissionEvaluator.EvaluateLegacyField("BarCustomer", True) = False Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            Dim CustomerID As Long = SilaPartyCardRouting.OpenCardOrParty(Me, "BarCustomer", OBJ.ToDec(Sheet_TreeID_FatoraTree), "")

            If CustomerID = 0 Then Return

            If OBJ.ToDec(TreeID.Text) = 0 Then
                TreeID.Text = CustomerID
                ' Reads the name through a parameterised query, not a concatenated string.
                ' FirstOrDefault yields Nothing when no row matches, which leaves TreeName empty
                ' and skips the dash-dependent steps guarded by Contains("-").
                TreeName.Text = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=@TreeID", {New SqlParameter("@TreeID", OBJ.ToDec(TreeID.Text))}).Rows.Cast(Of DataRow)().Select(Function(r) Convert.ToString(r("TreeName"))).FirstOrDefault()
                ' The mobile still uses the concatenated FromMobileNO prefix.
                MobileNo.Text = OBJ.GetValue(FromMobileNO & OBJ.ToDec(TreeID.Text), "MobileNo")
                If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                Else
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                End If
                If OBJ.ToDec(StoreID.Text) = 0 Then
                    StoreName.Select()
                Else
                    ItemBarcode.Text = ""
                    ItemBarcode.Select()
                End If
                ' The restaurant note is only written when it is empty.
                If FatoraNote.Text.Trim = "" Then
                    If Sheet_Fatora_Resturant = 1 Then
                        If TreeName.Text.Contains("-") = True Then
                            FatoraNote.Text = TreeName.Text.Trim.Split("-")(1)
                            FatoraNote.Text &= "  " & MobileNo.Text.Trim.Replace("+218", "0")
                        End If
                    End If
                End If
                If Sheet_Fatora_DeviceFix = 1 Then
                    If DeviceCustomerName.Text.Contains("-") Then
                        DeviceCustomerName.Text = TreeName.Text.Trim.Split("-")(1)
                        DeviceCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                End If

                ' Shipping fields fill only when a shipping company is set.
                If OBJ.ToDec(ShippingComID.Text) <> 0 Then

                    ShippingCustomerName.Text = TreeName.Text.Trim.Split(New Char() {"-"c}, 2)(1)

                    If Not IsNumeric(MobileNo.Text.Trim) Then
                        ShippingCustomerMobile.Text = ""
                    Else
                        ShippingCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                    ShippingAdress.Text = OBJ.GetValue("SELECT TreeAddress FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeAddress")
                    XtraTabPageShipping.PageVisible = True
                End If

            Else
                TreeName_ButtonClick(Nothing, Nothing)
            End If
        ElseIf FormType_Number = 13 Or FormType_Number = 18 Then
            If IsNothing(UserDr) = False Then
                If SilaPermissionEvaluator.EvaluateLegacyField("BarSupplier", True) = False Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            ' A 0 return from the card screen leaves the form untouched.
            Dim CustomerID As Long = SilaPartyCardRouting.OpenCardOrParty(Me, "BarSupplier", OBJ.ToDec(Sheet_TreeID_FatoraTree), "")

            If CustomerID = 0 Then Return

            ' Only an invoice with no party is filled here.
            If OBJ.ToDec(TreeID.Text) = 0 Then
                TreeID.Text = CustomerID
                TreeName.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeName")
                MobileNo.Text = OBJ.GetValue(FromMobileNO & OBJ.ToDec(TreeID.Text), "MobileNo")
                If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                Else
                    TreeMelsavel.Text = InvoiceBranchBalanceText()
                End If
                If OBJ.ToDec(StoreID.Text) = 0 Then
                    StoreName.Select()
                Else
                    ItemBarcode.Text = ""
                    ItemBarcode.Select()
                End If
                ' The restaurant note is only written when it is empty.
                If FatoraNote.Text.Trim = "" Then
                    If Sheet_Fatora_Resturant = 1 Then
                        If TreeName.Text.Contains("-") = True Then
                            FatoraNote.Text = TreeName.Text.Trim.Split("-")(1)
                            FatoraNote.Text &= "  " & MobileNo.Text.Trim.Replace("+218", "0")
                        End If
                    End If
                End If
                If Sheet_Fatora_DeviceFix = 1 Then
                    If DeviceCustomerName.Text.Contains("-") Then
                        DeviceCustomerName.Text = TreeName.Text.Trim.Split("-")(1)
                        DeviceCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                End If

                ' Shipping fields fill only when a shipping company is set.
                If OBJ.ToDec(ShippingComID.Text) <> 0 Then
                    ShippingCustomerName.Text = TreeName.Text.Trim.Split(New Char() {"-"c}, 2)(1)

                    If Not IsNumeric(MobileNo.Text.Trim) Then
                        ShippingCustomerMobile.Text = ""
                    Else
                        ShippingCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                    ShippingAdress.Text = OBJ.GetValue("SELECT TreeAddress FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeAddress")
                    XtraTabPageShipping.PageVisible = True
                End If
            Else
                TreeName_ButtonClick(Nothing, Nothing)
            End If
        End If

        ' Group defaults apply to any party now on the invoice, including one that was already set
        ' before the click. They apply only when the price-type or add-percentage control is
        ' enabled.
        If OBJ.ToDec(TreeID.Text) <> 0 Then
            If FatoraSarType.Enabled Or AddSarNisba.Enabled Then
                ' Among the party's group links with Del<>1, the one with the highest
                ' CustomerGroupID wins. With no link the subquery is NULL and no group row comes
                ' back.
                Dim SqlText As String = "SELECT * FROM TblCustomerGroup WHERE CustomerGroupID=(SELECT TOP(1) CustomerGroupID FROM TblCustomerGroupTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text) & " AND Del<>1 ORDER BY CustomerGroupID DESC ) "
                Dim Dt As DataTable = OBJ.GetDataTable(SqlText)
                If IsNothing(Dt) = False Then
                    If Dt.Rows.Count > 0 Then
                        ' The stored FatoraSarType number is used directly as the combo index.
                        FatoraSarType.SelectedIndex = OBJ.ToDec(Dt.Rows(0)("FatoraSarType"))
                        Dim Nisba As String = Dt.Rows(0)("FatoraAddSarNisba").ToString()
                        ' Only a value containing "%" is applied. "5%" puts 5 in Tag and "5%" in
                        ' Text, while a value without "%" leaves both unchanged.
                        If Nisba.Contains("%") Then
                            AddSarNisba.Tag = OBJ.ToDec(Nisba.Split("%")(0))
                            AddSarNisba.Text = Nisba
                        End If
                        ' A due-day count of 0 clears the due date.
                        Dim EstehqaqDays As Object = OBJ.ToDec(Dt.Rows(0)("CustomerEstehqaqDay"))
                        If EstehqaqDays = 0 Then
                            EstehqaqDate.Text = ""
                            EstehqaqDate.EditValue = Nothing
                        Else
                            EstehqaqDate.Text = EstehqaqDays
                            ' The due date is counted from the document date, so 30 days after a
                            ' document dated the 1st gives the 31st.
                            EstehqaqDate.EditValue = CDate(DocumentDate.EditValue).AddDays(EstehqaqDays)
                        End If
                        ' The group's maximum balance is copied to the form as a number, with 0
                        ' when the field is empty.
                        CustomerMaxMelsavel.Text = OBJ.ToDec(Dt.Rows(0)("CustomerMaxMelsavel"))
                    End If
                End If
            End If
        End If

    End Sub
End Class
