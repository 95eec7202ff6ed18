' Colors the grid and provides quick item lookups for this form. RowCellStyle tints three columns
' from the row's FormType_Number, and the wheel handler turns scrolling into one-row focus moves.
' Pressing Enter in the serial or Alhozma box queries the database for a matching item, fills
' ItemID and ItemName, then reruns BtnSearch_Click so the grid follows the chosen item. Entering
' either box first records the active keyboard language in the shared UserDefultLanguage.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository

Partial Public Class FrmItemHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub GridView1_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        ' Read for every cell, but only the three columns tested below use it; each of those cells
        ' in a row gets the same tint.
        Dim Nu As Decimal = OBJ.ToDec(GridView1.GetRowCellValue(e.RowHandle, colFormType_Number.FieldName), Nothing)
        If e.Column.Name = colKmiaPay.Name OrElse e.Column.Name = colKmiaShra.Name OrElse e.Column.Name = colItemHarak.Name Then
            ' Most tints use alpha 150 over the named color. Numbers 8 and 9 reuse the colors of 1
            ' and 2 at alpha 200, so they draw stronger. Several numbers share a color, e.g. 5 and
            ' 17, or 7, 11 and 24.
            If Nu = 1 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.MediumSeaGreen)
            ElseIf Nu = 2 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightCoral)
            ElseIf Nu = 3 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightGoldenrodYellow)
            ElseIf Nu = 4 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSalmon)
            ElseIf Nu = 5 Or Nu = 17 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSteelBlue)
            ElseIf Nu = 6 Then
                e.Appearance.BackColor = Color.LightGray

            ElseIf Nu = 7 OrElse Nu = 24 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSlateGray)
            ElseIf Nu = 8 Then
                e.Appearance.BackColor = Color.FromArgb(200, Color.MediumSeaGreen)
            ElseIf Nu = 9 Then
                e.Appearance.BackColor = Color.FromArgb(200, Color.LightCoral)
            ElseIf Nu = 10 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Orange)
            ElseIf Nu = 11 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSlateGray)
            ElseIf Nu = 12 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightBlue)
            ElseIf Nu = 13 Or Nu = 18 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightBlue)
            ElseIf Nu = 14 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Gainsboro)
            ElseIf Nu = 15 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightGreen)
            ElseIf Nu = 16 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.AliceBlue)
            Else
                ' Any number not listed, such as 0 or 25, falls back to the form's own back color,
                ' so the cell shows no tint.
                e.Appearance.BackColor = MyBase.Appearance.BackColor
            End If
        End If
        ' Runs for every cell, including columns outside the three tinted ones, after any tint has
        ' been set.
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
    End Sub

    Private Sub GridView1_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles GridView1.MouseWheel
        ' With no rows the event is left unhandled, so the grid's default wheel behavior applies.
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim R As Integer = GridView1.FocusedRowHandle
            ' A positive delta moves focus up one row and a negative or zero delta moves it down
            ' one. Both are clamped to 0 and RowCount - 1, e.g. at R = 0 a roll up changes
            ' nothing.
            If e.Delta > 0 Then
                If R > 0 Then
                    GridView1.FocusedRowHandle = R - 1
                End If
            Else
                If R < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = R + 1
                End If
            End If
            ' Marking the DevExpress args handled stops the grid from also scrolling its view, so
            ' each notch moves exactly one row.
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    Private Sub SerialNumber_Enter(sender As Object, e As EventArgs) Handles SerialNumber.Enter
        ' Stores the two-letter code of the keyboard layout active when the box gains focus.
        UserDefultLanguage = InputLanguage.CurrentInputLanguage.Culture.TwoLetterISOLanguageName
    End Sub

    Private Sub SerialNumber_KeyDown(sender As Object, e As KeyEventArgs) Handles SerialNumber.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' A blank entry only moves focus on to SlahiaDate and runs no query.
            If SerialNumber.Text.Trim = "" Then
                SlahiaDate.Select()
            Else
                Dim SQLParams As New List(Of System.Data.SqlClient.SqlParameter)
                ' The text is sent as a parameter, not concatenated into the SQL; a size of -1
                ' declares NVARCHAR(MAX).
                SQLParams.Add(New System.Data.SqlClient.SqlParameter("@LookupSerial", SqlDbType.NVarChar, -1) With {.Value = SerialNumber.Text.Trim})
                Dim DT As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable(
                    "SELECT TOP(1) a.SerialItemID, b.ItemName FROM TblSerialNumber a JOIN TblItem b ON a.SerialItemID=b.ItemID WHERE SerialNumber=@LookupSerial",
                    SQLParams,
                    30)
                ' When nothing matches, ItemID and ItemName keep their previous values.
                If Not IsNothing(DT) AndAlso DT.Rows.Count > 0 Then
                    ItemID.Text = OBJ.ToDec(DT.Rows(0)("SerialItemID"), Nothing)
                    ItemName.Text = DT.Rows(0)("ItemName")
                End If
                ' Called directly with Nothing for sender and args, so the search runs whether or
                ' not a match was found.
                BtnSearch_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub Alhozma_Enter(sender As Object, e As EventArgs) Handles Alhozma.Enter
        UserDefultLanguage = InputLanguage.CurrentInputLanguage.Culture.TwoLetterISOLanguageName
    End Sub

    Private Sub Alhozma_KeyDown(sender As Object, e As KeyEventArgs) Handles Alhozma.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' A blank entry moves focus straight to the search button.
            If Alhozma.Text.Trim = "" Then
                BtnSearch.Select()
            Else
                Dim SQLParams As New List(Of System.Data.SqlClient.SqlParameter)
                SQLParams.Add(New System.Data.SqlClient.SqlParameter("@LookupBundle", SqlDbType.NVarChar, -1) With {.Value = Alhozma.Text.Trim})
                ' ORDER BY makes TOP(1) return the lowest ItemID when one Alhozma value belongs to
                ' several items.
                Dim DT As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable(
                    "SELECT TOP(1) a.ItemID, b.ItemName FROM TblBarcode a JOIN TblItem b ON a.ItemID=b.ItemID WHERE Alhozma=@LookupBundle ORDER BY a.ItemID",
                    SQLParams,
                    30)
                If Not IsNothing(DT) AndAlso DT.Rows.Count > 0 Then
                    ItemID.Text = OBJ.ToDec(DT.Rows(0)("ItemID"), Nothing)
                    ItemName.Text = DT.Rows(0)("ItemName")
                End If
                ' As with the serial lookup, the search runs even when no row matched.
                BtnSearch_Click(Nothing, Nothing)
            End If
        End If
    End Sub

End Class
