' Drives the item form's dimension-based area calculation, field locking and item search, and
' probes the database for optional columns of the item ratio table and the marble waste percent
' field. The selected ItemSenf index decides which dimension fields are editable and which area
' formula the shared TextChanged handler applies. Schema probes keep per-connection-string results
' in shared caches: a successful probe is remembered permanently, while a failed one is retried
' only after thirty seconds. The ratio table's columns follow the same feature checks that decide
' which grid columns are shown, so the editable table and the grid stay consistent.
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Management
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Sets which dimension fields can be edited for each ItemSenf index, matching the inputs that
    ''' ItemAltol_TextChanged reads for that index; any other index leaves the current states
    ''' unchanged.
    ''' </summary>
    Private Sub ItemSenf_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ItemSenf.SelectedIndexChanged
        If ItemSenf.SelectedIndex = 0 Then
            ItemAltol.ReadOnly = False
            ItemAlard.ReadOnly = False
            ItemAlertefa.ReadOnly = False
            ItemSharehaAltol.ReadOnly = True
            ItemSharehaAlard.ReadOnly = True
            ItemForma.ReadOnly = True
            ItemAdadInForma.ReadOnly = True
            GroupControlMontagPrint.Enabled = True

        ElseIf ItemSenf.SelectedIndex = 1 Then
            ItemAltol.ReadOnly = False
            ItemAlard.ReadOnly = False
            ItemAlertefa.ReadOnly = False
            ItemSharehaAltol.ReadOnly = False
            ItemSharehaAlard.ReadOnly = False
            ItemForma.ReadOnly = False
            ItemAdadInForma.ReadOnly = False
            GroupControlMontagPrint.Enabled = True

        ElseIf ItemSenf.SelectedIndex = 2 Then
            ItemAltol.ReadOnly = False
            ItemAlard.ReadOnly = False
            ItemAlertefa.ReadOnly = True
            ItemSharehaAltol.ReadOnly = False
            ItemSharehaAlard.ReadOnly = False
            ItemForma.ReadOnly = False
            ItemAdadInForma.ReadOnly = False
            GroupControlMontagPrint.Enabled = True

        ElseIf ItemSenf.SelectedIndex = 3 Then
            ' Index 3 takes sheet dimensions directly, so only the two sheet fields are editable
            ' and the montage print group is disabled.
            ItemAltol.ReadOnly = True
            ItemAlard.ReadOnly = True
            ItemAlertefa.ReadOnly = True
            ItemSharehaAltol.ReadOnly = False
            ItemSharehaAlard.ReadOnly = False
            ItemForma.ReadOnly = True
            ItemAdadInForma.ReadOnly = True
            GroupControlMontagPrint.Enabled = False

        End If
    End Sub
    ''' <summary>
    ''' One handler serves every dimension field, so ItemMasaha is recomputed whenever any input
    ''' changes; writing the sheet fields here raises this handler again, and with unchanged inputs
    ''' it produces the same values.
    ''' </summary>
    Private Sub ItemAltol_TextChanged(sender As Object, e As EventArgs) Handles ItemAltol.TextChanged, ItemAlard.TextChanged, ItemAlertefa.TextChanged, ItemSharehaAltol.TextChanged, ItemSharehaAlard.TextChanged, ItemAdadInForma.TextChanged
        Dim Tempmasaha As Object
        If ItemSenf.SelectedIndex = 0 Then
            ' For index 0, a blank or zero length, width or height skips the update, so the sheet
            ' and area fields keep their earlier values.
            If OBJ.ToDec(ItemAltol.Text) <> 0 And OBJ.ToDec(ItemAlard.Text) <> 0 And OBJ.ToDec(ItemAlertefa.Text) <> 0 Then
                ' The sheet length is twice the sum of length and width plus 35, and the sheet
                ' width is width plus height; for example, 100, 50 and 30 give 335 and 80, and an
                ' area of 0.335 × 0.08 = 0.0268.
                ItemSharehaAltol.Text = OBJ.ToDec((OBJ.ToDec(ItemAltol.Text) + OBJ.ToDec(ItemAlard.Text)) * 2 + 35, "0.000")
                ItemSharehaAlard.Text = OBJ.ToDec(OBJ.ToDec(ItemAlard.Text) + OBJ.ToDec(ItemAlertefa.Text), "0.000")
                ItemMasaha.Text = OBJ.ToDec((OBJ.ToDec(ItemSharehaAltol.Text) / 1000) * (OBJ.ToDec(ItemSharehaAlard.Text) / 1000), "0.0000")
            End If
        ElseIf ItemSenf.SelectedIndex = 1 Or ItemSenf.SelectedIndex = 2 Then
            ' Indexes 1 and 2 divide the sheet area among the pieces per form; a zero in any of
            ' these fields skips the update, which also prevents dividing by zero.
            If OBJ.ToDec(ItemAltol.Text) <> 0 And OBJ.ToDec(ItemAlard.Text) <> 0 And OBJ.ToDec(ItemSharehaAltol.Text) <> 0 And OBJ.ToDec(ItemSharehaAlard.Text) <> 0 And OBJ.ToDec(ItemAdadInForma.Text) <> 0 Then
                Tempmasaha = (OBJ.ToDec(ItemSharehaAltol.Text) / 1000) * (OBJ.ToDec(ItemSharehaAlard.Text) / 1000)
                ' For example, a 1000 × 700 sheet with 4 per form gives 0.7 / 4 = 0.1750.
                ItemMasaha.Text = OBJ.ToDec(OBJ.ToDec(Tempmasaha) / OBJ.ToDec(ItemAdadInForma.Text), "0.0000")
            End If
        ElseIf ItemSenf.SelectedIndex = 3 Then
            ' Index 3 has no zero guard, so an empty sheet dimension produces 0.0000.
            ItemMasaha.Text = OBJ.ToDec((OBJ.ToDec(ItemSharehaAltol.Text) / 1000) * (OBJ.ToDec(ItemSharehaAlard.Text) / 1000), "0.0000")
        End If
    End Sub
    ''' <summary>
    ''' Unlocks the first N color fields for a count N from 0 to 5 and locks the rest; any other
    ''' value leaves the fields as they are.
    ''' </summary>
    Private Sub ItemClolorCount_EditValueChanged(sender As Object, e As EventArgs) Handles ItemClolorCount.EditValueChanged
        If ItemClolorCount.Value = 0 Then
            MontajColor1.ReadOnly = True
            MontajColor2.ReadOnly = True
            MontajColor3.ReadOnly = True
            MontajColor4.ReadOnly = True
            MontajColor5.ReadOnly = True
        ElseIf ItemClolorCount.Value = 1 Then
            MontajColor1.ReadOnly = False
            MontajColor2.ReadOnly = True
            MontajColor3.ReadOnly = True
            MontajColor4.ReadOnly = True
            MontajColor5.ReadOnly = True
        ElseIf ItemClolorCount.Value = 2 Then
            MontajColor1.ReadOnly = False
            MontajColor2.ReadOnly = False
            MontajColor3.ReadOnly = True
            MontajColor4.ReadOnly = True
            MontajColor5.ReadOnly = True
        ElseIf ItemClolorCount.Value = 3 Then
            MontajColor1.ReadOnly = False
            MontajColor2.ReadOnly = False
            MontajColor3.ReadOnly = False
            MontajColor4.ReadOnly = True
            MontajColor5.ReadOnly = True
        ElseIf ItemClolorCount.Value = 4 Then
            MontajColor1.ReadOnly = False
            MontajColor2.ReadOnly = False
            MontajColor3.ReadOnly = False
            MontajColor4.ReadOnly = False
            MontajColor5.ReadOnly = True
        ElseIf ItemClolorCount.Value = 5 Then
            MontajColor1.ReadOnly = False
            MontajColor2.ReadOnly = False
            MontajColor3.ReadOnly = False
            MontajColor4.ReadOnly = False
            MontajColor5.ReadOnly = False
        End If
    End Sub
    ''' <summary>
    ''' Builds a tooltip from the default unit name and the selected unit name, and clears it when
    ''' either name is blank; MouseUp repeats the same logic.
    ''' </summary>
    Private Sub UnitKmia_MouseHover(sender As Object, e As EventArgs) Handles UnitKmia.MouseHover
        Dim t As DevExpress.Utils.ToolTipController = New DevExpress.Utils.ToolTipController()
        ' DefultUnitName is compared without trimming, while UnitName is trimmed, so a unit name
        ' made only of spaces still counts as blank.
        If DefultUnitName.Text <> "" And UnitName.Text.Trim <> "" Then
            Dim s As String = "عدد الـ [ " & DefultUnitName.Text & " ] في الـ [ " & UnitName.Text & " ]"
            t.SetToolTip(UnitKmia, s)
        Else
            t.SetToolTip(UnitKmia, "")
        End If
    End Sub
    Private Sub UnitKmia_MouseUp(sender As Object, e As MouseEventArgs) Handles UnitKmia.MouseUp
        Dim t As DevExpress.Utils.ToolTipController = New DevExpress.Utils.ToolTipController()
        ' 2. Setting ToolTip 
        If DefultUnitName.Text <> "" And UnitName.Text.Trim <> "" Then
            Dim s As String = "عدد الـ [ " & DefultUnitName.Text & " ] في الـ [ " & UnitName.Text & " ]"
            t.SetToolTip(UnitKmia, s)
        Else
            t.SetToolTip(UnitKmia, "")
        End If
    End Sub
    ''' <summary>
    ''' Shows the smart import dialog modally and disposes it on close, then resets the form with
    ''' BtnNew_Click so that no record loaded before the import stays on screen.
    ''' </summary>
    Private Sub BtnExcel_Click(sender As Object, e As EventArgs) Handles BtnExcel.Click
        Using frm As New FrmSmartImport(New SilaItemImportProfile, New VelratoImportHostContext())
            frm.ShowDialog(Me)
        End Using
        BtnNew_Click(Nothing, Nothing)
    End Sub
    Private Sub ItemType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ItemType.SelectedIndexChanged
        ' The program setting gates the tab entirely; when it is not 1, the tab's visibility is
        ' not changed here.
        If ProgDr("SystemEdit_PelteZa") = 1 Then
            If ItemType.SelectedIndex = 3 Then
                XtraTabPageSolteNixMontajInfo.PageVisible = True
            Else
                XtraTabPageSolteNixMontajInfo.PageVisible = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Searches for the trimmed ItemName text across IDs, codes, names, barcode, descriptions,
    ''' group and classification names, and every ancestor category through the closure view; empty
    ''' text reloads the grid unfiltered.
    ''' </summary>
    Sub SearchItem()
        If ItemName.Text.Trim <> "" Then
            Dim stok As String = ItemName.Text.Trim
            stok = NormalizeArabicText(stok)
            ' The text is normalized and escaped for LIKE, and then spaces become wildcards, so
            ' "red tile" becomes the pattern %red%tile%, which matches both words in order with
            ' anything between them.
            stok = VelratoSqlText.EscapeLikeText(stok).Replace(" ", "%")
            Dim whereItemName As String = "AND (CONVERT(nvarchar(30),a.ItemID) LIKE N'%" & stok & "%' OR a.ItemCode LIKE N'%" & stok & "%' OR a.ItemNo LIKE N'%" & stok & "%' OR a.ItemName LIKE N'%" & stok & "%' OR a.DefultItemBarcode LIKE N'%" & stok & "%' OR cp.FullPath LIKE N'%" & stok & "%' OR EXISTS (SELECT 1 FROM dbo.ViewItemCategoryClosure cc JOIN dbo.TblItemCategory ac ON ac.CategoryID=cc.AncestorCategoryID WHERE cc.DescendantCategoryID=a.ItemCategoryID AND (ac.CategoryCode LIKE N'%" & stok & "%' OR ac.CategoryName LIKE N'%" & stok & "%')) OR fg.GroupName LIKE N'%" & stok & "%' OR fc.ClassificationName LIKE N'%" & stok & "%' OR lt.LegacyGroupName LIKE N'%" & stok & "%' OR lt.LegacyClassificationName LIKE N'%" & stok & "%' OR a.ItemAlwasf LIKE N'%" & stok & "%' OR a.ItemFullName LIKE N'%" & stok & "%') "
            RunItemRefreshWithoutWaiting(FillGrid(whereItemName))
        Else
            RunItemRefreshWithoutWaiting(FillGrid(""))
        End If
    End Sub
    ''' <summary>
    ''' Enter starts the search, and any failure during the search is shown in the error details
    ''' dialog instead of escaping the key handler.
    ''' </summary>
    Private Sub ItemName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemName.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                SearchItem()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.ItemName_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    ''' <summary>
    ''' Toggling ChSelectAllItem reloads the grid with no filter, so any search typed in ItemName is
    ''' not reapplied.
    ''' </summary>
    Private Sub ChReportWithBigUnity_CheckedChanged(sender As Object, e As EventArgs) Handles ChSelectAllItem.CheckedChanged
        RunItemRefreshWithoutWaiting(FillGrid(""))
    End Sub
    ''' <summary>
    ''' Ratio kinds require both the marble runtime and the cut-wage schema on the current
    ''' connection; any exception counts as disabled.
    ''' </summary>
    Private Function ItemNisbaKindEnabled() As Boolean
        Try
            Dim connString As String = OBJ.SQLconn.ConnectionString
            Return SilaMarbleRuntime.IsEnabled(connString) AndAlso SilaMarbleFactoryService.CutWageSchemaReady(connString)
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The cut unit and cut edges columns are shown only when ratio kinds are also enabled; the
    ''' returned value reflects the kind flag alone.
    ''' </summary>
    Private Function ApplyItemNisbaKindColumn() As Boolean
        Dim enabled As Boolean = ItemNisbaKindEnabled()
        colItemNisbaKind.Visible = enabled
        Dim cutColumnsEnabled As Boolean = enabled AndAlso ItemNisbaCutColumnsEnabled()
        colItemNisbaCutUnit.Visible = cutColumnsEnabled
        colItemNisbaCutEdges.Visible = cutColumnsEnabled
        Return enabled
    End Function
    ''' <summary>
    ''' Checks that TblItemNisba has both the CutUnit and CutEdges columns.
    ''' </summary>
    Private Function ItemNisbaCutColumnsEnabled() As Boolean
        Try
            If Not ItemNisbaKindEnabled() Then Return False
            Dim connString As String = OBJ.SQLconn.ConnectionString
            Dim cachedReady As DateTime
            ' In the cache, DateTime.MaxValue marks a confirmed column, and any other value is the
            ' time of a failed probe; for example, after a failure at time t, calls before t+30s
            ' return False without querying the database.
            If ItemNisbaCutProbeCache.TryGetValue(connString, cachedReady) Then
                If cachedReady = DateTime.MaxValue Then Return True
                If DateTime.UtcNow - cachedReady < TimeSpan.FromSeconds(30) Then Return False
            End If
            Dim dt As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT CASE WHEN COL_LENGTH(N'dbo.TblItemNisba',N'CutUnit') IS NULL OR COL_LENGTH(N'dbo.TblItemNisba',N'CutEdges') IS NULL THEN 0 ELSE 1 END AS Ready", 15, connString, Nothing)
            ' The columns count as ready only when exactly one row returns with Ready equal to 1.
            Dim ready As Boolean = dt.Rows.Count = 1 AndAlso OBJ.ToDec(dt.Rows(0)("Ready")) = 1
            ItemNisbaCutProbeCache(connString) = If(ready, DateTime.MaxValue, DateTime.UtcNow)
            Return ready
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Uses the same cached probe pattern as the cut columns, but for TblItem.MarbleWastePercent,
    ''' and requires only the marble runtime.
    ''' </summary>
    Private Function MarbleWastePercentColumnReady() As Boolean
        Try
            Dim connString As String = OBJ.SQLconn.ConnectionString
            If Not SilaMarbleRuntime.IsEnabled(connString) Then Return False
            Dim cachedReady As DateTime
            If MarbleWastePercentProbeCache.TryGetValue(connString, cachedReady) Then
                If cachedReady = DateTime.MaxValue Then Return True
                If DateTime.UtcNow - cachedReady < TimeSpan.FromSeconds(30) Then Return False
            End If
            Dim dt As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT CASE WHEN COL_LENGTH(N'dbo.TblItem',N'MarbleWastePercent') IS NULL THEN 0 ELSE 1 END AS Ready", 15, connString, Nothing)
            Dim ready As Boolean = dt.Rows.Count = 1 AndAlso OBJ.ToDec(dt.Rows(0)("Ready")) = 1
            MarbleWastePercentProbeCache(connString) = If(ready, DateTime.MaxValue, DateTime.UtcNow)
            Return ready
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Branch databases can see the value but never write it.
    ''' </summary>
    Private Function MarbleWastePercentWritable() As Boolean
        Return MarbleWastePercentColumnReady() AndAlso Not SilaBranchMode.IsBranchDatabase
    End Function
    ''' <summary>
    ''' Refreshes the field's visibility first, then blanks the editor when the loaded row stores
    ''' NULL, so a missing percentage appears empty; rows without the column leave the editor
    ''' unchanged.
    ''' </summary>
    Private Sub ApplyLoadedMarbleWastePercent(loadedRow As DataRow)
        ApplyMarbleWastePercentField()
        If loadedRow IsNot Nothing AndAlso loadedRow.Table.Columns.Contains("MarbleWastePercent") AndAlso loadedRow.IsNull("MarbleWastePercent") Then
            MarbleWastePercent.EditValue = Nothing
        End If
    End Sub
    Private Sub ApplyMarbleWastePercentField()
        Dim ready As Boolean = MarbleWastePercentColumnReady()
        MarbleWastePercent.Visible = ready
        LabelMarbleWastePercent.Visible = ready
        ' The field is hidden when the column is absent and read-only in branch databases, in line
        ' with MarbleWastePercentWritable.
        MarbleWastePercent.Properties.ReadOnly = ready AndAlso SilaBranchMode.IsBranchDatabase
    End Sub
    ''' <summary>
    ''' Builds the ratio table schema from the current feature checks, so the optional columns exist
    ''' only when the grid shows them; new rows default NisbaKind and CutUnit to 1, while CutEdges
    ''' has no default and starts as DBNull.
    ''' </summary>
    Private Function GetEmptyItemNisbaTable() As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("IDNumber", GetType(Long))
        dt.Columns.Add("ItemID", GetType(Long))
        dt.Columns.Add("ItemNisbaQema", GetType(String))
        dt.Columns.Add("TreeID", GetType(Long))
        dt.Columns.Add("TreeName", GetType(String))
        If ItemNisbaKindEnabled() Then dt.Columns.Add("NisbaKind", GetType(Integer)).DefaultValue = 1
        If ItemNisbaCutColumnsEnabled() Then
            dt.Columns.Add("CutUnit", GetType(Integer)).DefaultValue = 1
            dt.Columns.Add("CutEdges", GetType(Integer))
        End If
        Return dt
    End Function
    ''' <summary>
    ''' Copies live rows into a fresh table with the current schema; deleted rows are skipped, and
    ''' ImportRow keeps each copied row's state.
    ''' </summary>
    Private Function CreateEditableItemNisbaTable(source As DataTable) As DataTable
        Dim result As DataTable = GetEmptyItemNisbaTable()
        If source Is Nothing Then Return result
        For Each sourceRow As DataRow In source.Rows
            If sourceRow.RowState <> DataRowState.Deleted Then result.ImportRow(sourceRow)
        Next
        Return result
    End Function
    ''' <summary>
    ''' Sets the account ID and name inside one edit, so a failure cancels both changes before the
    ''' exception is rethrown, which stops a row from holding one without the other.
    ''' </summary>
    Private Sub SetItemNisbaAccount(row As DataRow, treeID As Long, treeName As String)
        row.BeginEdit()
        Try
            row("TreeID") = treeID
            row("TreeName") = treeName
            row.EndEdit()
        Catch
            row.CancelEdit()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Normalizes a ratio value: a single trailing percent sign marks a percentage, and any other
    ''' use of % yields an empty string.
    ''' </summary>
    Private Function FormatItemNisbaQema(TempItemNisbaQema As String) As String
        If IsNothing(TempItemNisbaQema) Then Return ""
        TempItemNisbaQema = TempItemNisbaQema.Trim
        If TempItemNisbaQema = "" Then Return ""
        If TempItemNisbaQema.Contains("%") Then
            ' For example, "5%%" and "%5" both return an empty string.
            If Not TempItemNisbaQema.EndsWith("%", StringComparison.Ordinal) OrElse TempItemNisbaQema.IndexOf("%"c) <> TempItemNisbaQema.LastIndexOf("%"c) Then Return ""
        End If
        Dim qema As Double = CalcQema(TempItemNisbaQema.Replace("%", ""))
        If IsNothing(qema) Then Return ""
        Dim qemaText As String = qema.ToString
        If IsNothing(qemaText) OrElse qemaText.Trim = "" Then Return ""
        ' Percentages are formatted with two decimals and a trailing " %", and plain values with
        ' three decimals; for example, if CalcQema gives 12.5, "12.5%" becomes "12.50 %", and "7"
        ' becomes "7.000".
        If TempItemNisbaQema.Contains("%") Then
            Return OBJ.ToDec(qemaText.Split("%"c)(0), "0.00") & " %"
        Else
            Return OBJ.ToDec(qemaText, "0.000")
        End If
    End Function
    ''' <summary>
    ''' Creates TblItemNisba and adds the ratio link columns to TblFatoraNisba at most once per
    ''' connection string; each statement is guarded by IF NOT EXISTS, so repeated runs change
    ''' nothing once the objects exist.
    ''' </summary>
    Private Sub EnsureItemNisbaSchema()
        Dim connString As String = OBJ.SQLconn.ConnectionString
        ' Only the cache check and the cache update hold the lock, and the DDL runs outside it.
        SyncLock ItemNisbaSchemaLock
            If ItemNisbaSchemaReady.Contains(connString) Then Return
        End SyncLock
        Dim strCommand As String = ""
        Dim StrSql As String = "IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblItemNisba') BEGIN CREATE TABLE [dbo].[TblItemNisba]([IDNumber] [bigint] IDENTITY(1,1) NOT NULL, [ItemID] [bigint] NULL, [TreeID] [bigint] NULL, [ItemNisbaQema] [nvarchar](max) NULL, CONSTRAINT [PK_TblItemNisba] PRIMARY KEY CLUSTERED ([IDNumber] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY] END"
        strCommand &= vbNewLine & OBJ.SqlCommand(StrSql, False)
        Dim StrSql1 As String = "IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblFatoraNisba' AND column_name = 'ItemID') " & "ALTER TABLE TblFatoraNisba ADD ItemID bigint NULL"
        strCommand &= vbNewLine & OBJ.SqlCommand(StrSql1, False)
        Dim StrSql2 As String = "IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblFatoraNisba' AND column_name = 'ItemNisbaID') " & "ALTER TABLE TblFatoraNisba ADD ItemNisbaID bigint NULL"
        strCommand &= vbNewLine & OBJ.SqlCommand(StrSql2, False)
        Dim StrSql7 As String = "IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblFatoraNisba' AND column_name = 'FatoraHarakaID') ALTER TABLE TblFatoraNisba ADD FatoraHarakaID bigint NULL"
        strCommand &= vbNewLine & OBJ.SqlCommand(StrSql7, False)
        ' Any non-blank text collected from OBJ.SqlCommand is treated as failure and shown; the
        ' connection is then left out of the cache, so the next call tries again.
        If strCommand.Trim <> "" Then
            XtraMessageBox.Show("لم يتم تجهيز جدول نسبة الصنف" & vbNewLine & strCommand.Trim, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        SyncLock ItemNisbaSchemaLock
            ItemNisbaSchemaReady.Add(connString)
        End SyncLock
    End Sub

End Class
