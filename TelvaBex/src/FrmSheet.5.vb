' Shows and hides the sheet form's tab pages to match the selected document type, and loads the
' sheet's item groups into a grid. ApplyDocumentTypePages reads the type number from DocumentType
' and calls ApplyNumberingVisibility first. It then sets four top-level pages by type range. Next
' it derives the dependent sub pages from the final visibility of XtraTabPageFatora, and it calls
' ApplyOrderWorkflowSheetPage last. FillGridItemGroup queries a view filtered by the number in
' SheetID.
Partial Public Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub ApplyDocumentTypePages()
        Dim DocumentTypeID = OBJ.ToDec(DocumentType.Text, Nothing)
        ApplyNumberingVisibility()
        ' The voucher account group is shown only for type 25. It is hidden for every other type,
        ' including type 11, which shares the XtraTabPageQaidMaly branch below.
        VoucherAccountGroup.Visible = DocumentTypeID = 25
        If DocumentTypeID = 1 OrElse DocumentTypeID = 2 OrElse DocumentTypeID = 3 OrElse DocumentTypeID = 4 OrElse DocumentTypeID = 5 OrElse DocumentTypeID = 6 OrElse DocumentTypeID = 7 OrElse DocumentTypeID = 24 OrElse DocumentTypeID = 10 OrElse DocumentTypeID = 13 OrElse DocumentTypeID = 14 OrElse DocumentTypeID = 15 OrElse DocumentTypeID = 16 OrElse DocumentTypeID = 17 OrElse DocumentTypeID = 18 OrElse DocumentTypeID = 17 OrElse DocumentTypeID = 18 Then
            XtraTabPageFatora.PageVisible = True
            XtraTabPageEsal.PageVisible = False
            XtraTabPageQaidMaly.PageVisible = False
            XtraTabPageWelvezoEsalHajez.PageVisible = False

            If DocumentTypeID = 1 Or DocumentTypeID = 3 Then
                XtraTabPage_Pay.PageVisible = True
                XtraTabPage_Shra.PageVisible = False
                XtraTabPage_Jard.PageVisible = False
                XtraTabPage_Entaj.PageVisible = False
            ElseIf DocumentTypeID = 2 Or DocumentTypeID = 4 Then
                XtraTabPage_Pay.PageVisible = False
                XtraTabPage_Shra.PageVisible = True
                XtraTabPage_Jard.PageVisible = False
                XtraTabPage_Entaj.PageVisible = False
            ElseIf DocumentTypeID = 7 OrElse DocumentTypeID = 24 Then
                XtraTabPage_Pay.PageVisible = False
                XtraTabPage_Shra.PageVisible = False
                XtraTabPage_Jard.PageVisible = True
                XtraTabPage_Entaj.PageVisible = False
            ElseIf DocumentTypeID = 14 Then
                XtraTabPage_Pay.PageVisible = False
                XtraTabPage_Shra.PageVisible = False
                XtraTabPage_Jard.PageVisible = False
                XtraTabPage_Entaj.PageVisible = True
            Else
                XtraTabPage_Pay.PageVisible = False
                XtraTabPage_Shra.PageVisible = False
                XtraTabPage_Jard.PageVisible = False
                XtraTabPage_Entaj.PageVisible = False
            End If
        ElseIf DocumentTypeID = 8 Or DocumentTypeID = 9 Or DocumentTypeID = 12 Or DocumentTypeID = 19 Or DocumentTypeID = 20 Then
            XtraTabPageFatora.PageVisible = False
            XtraTabPageEsal.PageVisible = True
            XtraTabPageQaidMaly.PageVisible = False
            XtraTabPageWelvezoEsalHajez.PageVisible = False
        ElseIf DocumentTypeID = 11 OrElse DocumentTypeID = 25 Then
            XtraTabPageFatora.PageVisible = False
            XtraTabPageEsal.PageVisible = False
            XtraTabPageQaidMaly.PageVisible = True
            XtraTabPageWelvezoEsalHajez.PageVisible = False
            ' Types 11 and 25 share this page, but only type 11 shows the IsQaidFirst control.
            IsQaidFirst.Visible = DocumentTypeID = 11
        ElseIf DocumentTypeID = 21 Then
            ' When the SystemEdit_Welvezo setting is not 1, type 21 leaves the four top-level
            ' pages exactly as they were before this call.
            If ProgDr("SystemEdit_Welvezo") = 1 Then
                XtraTabPageFatora.PageVisible = False
                XtraTabPageEsal.PageVisible = False
                XtraTabPageQaidMaly.PageVisible = False
                XtraTabPageWelvezoEsalHajez.PageVisible = True
            End If
        ElseIf DocumentTypeID = 22 Then
            XtraTabPageFatora.PageVisible = False
            XtraTabPageEsal.PageVisible = False
            XtraTabPageQaidMaly.PageVisible = False
            XtraTabPageWelvezoEsalHajez.PageVisible = False
        Else
            XtraTabPageFatora.PageVisible = False
            XtraTabPageEsal.PageVisible = False
            XtraTabPageQaidMaly.PageVisible = False
            XtraTabPageWelvezoEsalHajez.PageVisible = False
        End If
        ' The two PayShra pages mirror XtraTabPageFatora. For example, type 8 shows
        ' XtraTabPageEsal and hides both of them.
        XtraTabPage_PayShra1.PageVisible = XtraTabPageFatora.PageVisible
        XtraTabPage_PayShra2.PageVisible = XtraTabPageFatora.PageVisible
        ' This step clears the sub pages whenever XtraTabPageFatora ends up hidden. That includes
        ' type 21 when the setting is not 1, so sub pages left over from an earlier type cannot
        ' stay visible.
        If XtraTabPageFatora.PageVisible = False Then
            XtraTabPage_Pay.PageVisible = False
            XtraTabPage_Shra.PageVisible = False
            XtraTabPage_Entaj.PageVisible = False
            XtraTabPage_Jard.PageVisible = False
        End If

        ApplyOrderWorkflowSheetPage()
    End Sub

    Public Sub FillGridItemGroup()
        ' The view's columns are renamed to ItemCategoryID and ItemGroup for the grid, and rows
        ' are sorted by group name.
        OBJ.FillDataGrid(GridControl2, "SELECT SheetID,DefinitionID AS ItemCategoryID,DefinitionName AS ItemGroup FROM dbo.ViewItemEffectiveSheetDefinitions " _
                            & "WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing) _
                            & " ORDER BY DefinitionName", False)
    End Sub

End Class
