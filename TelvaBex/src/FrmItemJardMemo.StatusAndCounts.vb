''' <summary>
''' Status, count and state helpers the other pieces of the count memo call: the status line, the
''' footer totals over the loaded rows, and which commands are open for the memo's state.
''' </summary>
Partial Public Class FrmItemJardMemo

    Private Sub SetStatus(text As String)
        StatusLabel.Text = If(text, "")
    End Sub

    ''' <summary>Nothing as the status text leaves the status line as it is.</summary>
    Private Sub SetBusy(busy As Boolean)
        SetBusy(busy, Nothing)
    End Sub

    ''' <summary>The first line of the innermost message, for the one-line status.</summary>
    Friend Shared Function ShortReason(ex As Exception) As String
        If ex Is Nothing Then Return ""
        Dim inner As Exception = ex
        While inner.InnerException IsNot Nothing
            inner = inner.InnerException
        End While
        Dim text As String = If(inner.Message, "").Trim()
        Dim cut As Integer = text.IndexOfAny({ControlChars.Cr, ControlChars.Lf})
        Return If(cut >= 0, text.Substring(0, cut).Trim(), text)
    End Function

    ''' <summary>
    ''' Arabic counted noun for items: one, two, three to ten, eleven and up. Accusative gives the
    ''' object form (صنفًا واحدًا، صنفين).
    ''' </summary>
    Friend Shared Function ItemsCountText(count As Long, accusative As Boolean) As String
        Select Case count
            Case 1 : Return If(accusative, "صنفًا واحدًا", "صنف واحد")
            Case 2 : Return If(accusative, "صنفين", "صنفان")
            Case 3 To 10 : Return count.ToString(Globalization.CultureInfo.CurrentCulture) & " أصناف"
            Case Else : Return count.ToString(Globalization.CultureInfo.CurrentCulture) & " صنفًا"
        End Select
    End Function

    Private Shared Function QuantitiesCountText(count As Long) As String
        Select Case count
            Case 1 : Return "كمية واحدة"
            Case 2 : Return "كميتان"
            Case 3 To 10 : Return count.ToString(Globalization.CultureInfo.CurrentCulture) & " كميات"
            Case Else : Return count.ToString(Globalization.CultureInfo.CurrentCulture) & " كمية"
        End Select
    End Function

    ''' <summary>"n من total" when the position is known, else "".</summary>
    Friend Shared Function PositionSentence(positionNo As Long, positionTotal As Long) As String
        If positionNo <= 0 OrElse positionTotal <= 0 Then Return ""
        Return positionNo.ToString(Globalization.CultureInfo.CurrentCulture) & " من " & positionTotal.ToString(Globalization.CultureInfo.CurrentCulture)
    End Function

    ''' <summary>Cost and value columns and editors follow the amount permission.</summary>
    Private Sub ApplyMoneyVisibility()
        G_ItemCost.Visible = _canViewAmounts
        colDiffValue.Visible = _canViewAmounts
        ItemCost.Visible = _canViewAmounts
        LblItemCost.Visible = _canViewAmounts
        ShortageLabel.Visible = _canViewAmounts
        SurplusLabel.Visible = _canViewAmounts
        NetLabel.Visible = _canViewAmounts
    End Sub

    ''' <summary>
    ''' Footer over the loaded rows: counted rows (JardDone = 1) against all rows, and the shortage,
    ''' surplus and net of DiffValue.
    ''' </summary>
    Private Sub RefreshCountsAndFooter()
        Dim total As Integer = 0, counted As Integer = 0
        Dim shortage As Decimal = 0D, surplus As Decimal = 0D
        If _rows IsNot Nothing Then
            For Each row As DataRow In _rows.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                total += 1
                If Dec(row, "JardDone") = 1 Then counted += 1
                Dim diff As Decimal = Dec(row, "DiffValue")
                If diff < 0 Then shortage += -diff Else surplus += diff
            Next
        End If
        CountProgress.Properties.Maximum = Math.Max(total, 1)
        CountProgress.Position = counted
        ProgressLabel.Text = "المعدود " & counted.ToString("N0") & " من " & total.ToString("N0")
        ShortageLabel.Text = "العجز: " & shortage.ToString("N3")
        SurplusLabel.Text = "الزيادة: " & surplus.ToString("N3")
        NetLabel.Text = "الصافي: " & (surplus - shortage).ToString("N3")
    End Sub

    ''' <summary>
    ''' Counts are editable on a draft that is not deleted, and on a new memo, whose first saved count
    ''' makes its draft (EnsureSession); the header shows the memo's status and date.
    ''' </summary>
    Private Sub UpdateFormState()
        Dim isDraft As Boolean = String.Equals(CurrentSessionStatus, "Draft", StringComparison.OrdinalIgnoreCase)
        _canEditCounts = Not _noBook AndAlso Not CurrentSessionDeleted AndAlso (isDraft OrElse OBJ.ToDec(SessionID.Text, Nothing) = 0)
        SessionStatusName.Text = If(CurrentSessionDeleted, "محذوفة", If(isDraft, "مسودة", If(String.Equals(CurrentSessionStatus, "Approved", StringComparison.OrdinalIgnoreCase), "معتمدة", If(String.Equals(CurrentSessionStatus, "Cancelled", StringComparison.OrdinalIgnoreCase), "ملغاة", CurrentSessionStatus))))
        SessionDate.Text = CurrentSessionDateText
        UpdateCommandState()
    End Sub

    ''' <summary>Nothing runs while busy; count commands need an editable draft.</summary>
    Private Sub UpdateCommandState()
        Dim idle As Boolean = Not _busy
        Dim hasSession As Boolean = OBJ.ToDec(SessionID.Text, Nothing) <> 0
        Dim edit As Boolean = idle AndAlso _canEditCounts
        For Each button As Control In {BtnSaveLine, BtnDeleteLine, BtnPasteExcel, BtnAutoFill, BtnAutoNegative, BtnAutoUncounted, BtnAutoZero, BtnApprove}
            button.Enabled = edit
        Next
        BtnNew.Enabled = idle AndAlso Not _noBook
        BtnCreateBook.Enabled = idle AndAlso _canCreateBook
        BtnOpenSession.Enabled = idle
        BtnSearchSession.Enabled = idle
        BtnRefreshDiff.Enabled = idle AndAlso hasSession
        BtnPrint.Enabled = idle AndAlso hasSession
        BtnRestoreSession.Enabled = idle AndAlso CurrentSessionDeleted
        ' Cancel discards a draft or takes an approved memo back to draft.
        BtnCancelSession.Enabled = idle AndAlso hasSession AndAlso Not CurrentSessionDeleted
        PhysicalKmia.Properties.ReadOnly = Not edit
    End Sub

    ''' <summary>Text search of a loaded memo line: the scan equals its item code or is part of its name.</summary>
    Private Shared Function SearchBarcode(row As DataRow, scanText As String) As Boolean
        Dim text As String = If(scanText, "").Trim()
        If text = "" Then Return False
        Return String.Equals(Convert.ToString(row("ItemCode")).Trim(), text, StringComparison.OrdinalIgnoreCase) OrElse
            Convert.ToString(row("ItemName")).IndexOf(text, StringComparison.CurrentCultureIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' The count entry stands out: the counted-quantity column and the scan and count editors take a
    ''' light tint of the theme's primary colour, with a readable text colour on it.
    ''' </summary>
    Private Sub ApplyEntryHighlight()
        Dim tint As Color = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.12F)
        Dim text As Color = VelratoWorkspaceThemeHelper.GetTextColor(tint)
        G_PhysicalKmia.AppearanceCell.BackColor = tint
        G_PhysicalKmia.AppearanceCell.ForeColor = text
        For Each editor As DevExpress.XtraEditors.TextEdit In {Txt_Barcode, PhysicalKmia}
            editor.Properties.Appearance.BackColor = tint
            editor.Properties.Appearance.ForeColor = text
        Next
    End Sub

    ''' <summary>
    ''' Each quick filter shows how many of the given rows it holds, e.g. "مجرود (12)". Nothing shows the
    ''' plain captions. The plain caption is kept in AccessibleName the first time.
    ''' </summary>
    Private Sub UpdateFilterCaptions(rows As DataTable)
        For Each button As DevExpress.XtraEditors.CheckButton In {FilterAll, FilterUncounted, FilterCounted, FilterShortage, FilterSurplus, FilterMatched, FilterMoved}
            If String.IsNullOrEmpty(button.AccessibleName) Then button.AccessibleName = button.Text
            If rows Is Nothing Then
                button.Text = button.AccessibleName
                Continue For
            End If
            Dim filter As String = button.Name.Substring("Filter".Length)
            Dim count As Integer = rows.Rows.Cast(Of DataRow)().Count(Function(row) row.RowState <> DataRowState.Deleted AndAlso MatchesQuickFilter(row, filter))
            button.Text = button.AccessibleName & " (" & count.ToString(Globalization.CultureInfo.CurrentCulture) & ")"
        Next
    End Sub

    ''' <summary>The quick-filter rule of the grid's row filter, for one row.</summary>
    Private Shared Function MatchesQuickFilter(row As DataRow, filter As String) As Boolean
        Dim counted As Boolean = Dec(row, "JardDone") = 1
        Dim diff As Decimal = Dec(row, "DiffUnit")
        Select Case filter
            Case "Uncounted" : Return Not counted
            Case "Counted" : Return counted
            Case "Shortage" : Return counted AndAlso diff < 0
            Case "Surplus" : Return counted AndAlso diff > 0
            Case "Matched" : Return counted AndAlso diff = 0
            Case "Moved" : Return Dec(row, "MovementAfterCount") <> 0
            Case Else : Return True
        End Select
    End Function

End Class
