' Builds a separate print copy of the form's account tree and shows it in the report viewer.
' BtnPrint_Click awaits CreateScopedChartPrintAsync, which copies the bound DataTable, clones
' TreeList1's columns and layout into an off-screen TreeList, optionally fills in register
' balances, and wraps the resulting link in a ChartScopedPrintDocument. That document is stamped
' with the current ChartOutputIdentity and _chartPrintVersion. Both methods re-check that stamp
' through IsChartPrintPublishableAsync after each await, so a print started before the data or
' scope changed is dropped. The Finally block disposes the link, the off-screen tree and the
' editors unless the document is returned.
Imports System.Collections.Concurrent
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Threading
Imports System.Text.RegularExpressions
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports ZaldaTor
Partial Public Class FrmTree
	Inherits DevExpress.XtraEditors.XtraForm

	''' <summary>
	''' Shows the print modally and keeps the report's commands and the scope timer tied to this one
	''' document. The Using disposes the document when the dialog closes, and also on the early
	''' Return.
	''' </summary>
	Private Async Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
		Dim printDocument = Await CreateScopedChartPrintAsync()

		Using printDocument
			' Publishability is checked again here because the form's state may have changed while
			' the document was being built.
			If printDocument Is Nothing OrElse Not Await IsChartPrintPublishableAsync(printDocument) Then Return
			Dim report = My.Forms.FrmReport
			report.docViewer.DocumentSource = printDocument.Link
			report.docViewer.Refresh()
			report.DocumentTitel = printDocument.Title
			report.DocumentNo = ""
			report.HesabNum = ""
			report.reciver_number = ""
			' The report calls this to ask whether the print still matches the form. For example,
			' a document built at version 3 stops matching once another print raises
			' _chartPrintVersion to 4, or once ChartOutputIdentity changes.
			report.PublicationScope = Function() ChartOutputIdentity() = printDocument.Identity AndAlso _chartPrintVersion = printDocument.Version
			Dim refreshReport As New EventHandler(
				Sub(_s, _e) report.RefreshConsultationCommandState()
			)
			Dim commandHandler = DirectCast(report, DevExpress.XtraPrinting.ICommandHandler)
			' The report is registered as a command handler on this printing system, and the
			' Finally block removes it before the document is disposed.
			printDocument.Link.PrintingSystemBase.AddCommandHandler(commandHandler)
			If _chartScopeTimer IsNot Nothing Then
				' On each timer tick the report refreshes its consultation command state, so
				' command availability follows PublicationScope while the dialog is open.
				AddHandler _chartScopeTimer.Tick, refreshReport
			End If
			Try
				report.ShowDialog(Me)
			Finally
				If _chartScopeTimer IsNot Nothing Then
					RemoveHandler _chartScopeTimer.Tick, refreshReport
				End If
				printDocument.Link.PrintingSystemBase.RemoveCommandHandler(commandHandler)
				report.PublicationScope = Nothing
				' The viewer source is cleared only if it still points at this link, so a source
				' set by other code is left in place.
				If ReferenceEquals(report.docViewer.DocumentSource, printDocument.Link) Then
					report.docViewer.DocumentSource = Nothing
				End If
			End Try
			' The history entry is written only after the dialog closes. Early Returns above skip
			' it.
			TelvaBexModule.SetUserHistory(0, 0, "طباعة بيانات الحسابات", "طباعة بيانات الحسابات  عند الساعة: " & Now & " ")
		End Using
	End Sub

	''' <summary>
	''' Returns Nothing in these cases: the tree has no DataTable, the form is closing, the source
	''' no longer matches the company catalog, the state changed during an await, or an exception
	''' occurred.
	''' </summary>
	Friend Async Function CreateScopedChartPrintAsync() As Task(Of ChartScopedPrintDocument)
		Dim balanceSource = TryCast(TreeList1.DataSource, DataTable)
		If balanceSource Is Nothing OrElse IsDisposed OrElse Disposing Then Return Nothing

		' Raising the version supersedes any build still in progress, because that build compares
		' its own captured version against this field.
		_chartPrintVersion += 1
		Dim captureVersion = _chartPrintVersion
		Dim captureIdentity = ChartOutputIdentity()
		Dim balanceCatalog As String = VelratoReadOnlyDataLoader.CaptureCompanySource()
		If Not ListBalanceIdentityIsCurrent(balanceSource, balanceCatalog) Then Return Nothing

		' The copy receives balances and register fields without altering the table shown on
		' screen.
		Dim chartPrintSource = balanceSource.Copy()
		Dim chartScopedPrint As ChartScopedPrintDocument = Nothing
		Dim chartPrintSystem As PrintingSystem = Nothing
		Dim chartPrintLink As LinkBase = Nothing
		Dim chartScopedPrintReturned = False
		Dim chartPrintTable As New DevExpress.XtraTreeList.TreeList()
		Dim chartPrintEditor As New RepositoryItemTextEdit() With {.NullText = ""}
		Dim chartPrintMemoEditor As New RepositoryItemMemoEdit() With {.NullText = "", .WordWrap = True}

		Try
			Dim printTitle As String = "دليل الحسابات"
			' The parent name is added to the title only when the form lacks a currency register
			' or a parent tree is selected (TempParentTreeID > 0).
			If Not SupportsCurrencyRegister OrElse TempParentTreeID > 0 Then
				If Not String.IsNullOrWhiteSpace(TreeParentName.Text) Then
					printTitle = printTitle & " - " & TreeParentName.Text
				End If
			End If
			Dim printBalanceField = ActiveRegisterBalanceField
			Dim multpleCurrencyBalances = RegisterHasMultipleCurrencies
			Dim showBalanceColumn = ChartBalancesVisible() AndAlso colTreeMelsavel.Visible

			Dim accountsChart = TypeOf Me Is FrmChartOfAccounts
			Dim visibleChartTreeIds = New List(Of Long)()
			Dim expandedChartTreeIds = New HashSet(Of Long)()
			' The accounts chart records the TreeIDs of visible nodes in display order, skipping
			' the auto-filter row, for CreateChartTableLink. Other forms record expanded nodes so
			' they can be re-expanded in the copy.
			If accountsChart Then
				For rowHandle = 0 To TreeList1.VisibleNodesCount - 1
					Dim nodeObject = TreeList1.GetNodeByVisibleIndex(rowHandle)
					If nodeObject IsNot Nothing AndAlso Not TreeList1.IsAutoFilterNode(nodeObject) Then
						visibleChartTreeIds.Add(CLng(nodeObject.GetValue("TreeID")))
					End If
				Next
			Else
				CollectExpandedChartNodes(TreeList1.Nodes, expandedChartTreeIds)
			End If
			Using chartPrintStream As New System.IO.MemoryStream()
							' The layout is saved before the columns are cloned and is restored
							' after the data is bound.
							TreeList1.SaveLayoutToStream(chartPrintStream)
							chartPrintTable.KeyFieldName = TreeList1.KeyFieldName
							chartPrintTable.ParentFieldName = TreeList1.ParentFieldName
							chartPrintTable.Size = TreeList1.Size
							chartPrintTable.Font = TreeList1.Font
							chartPrintTable.OptionsPrint.Assign(TreeList1.OptionsPrint)
							For Each treeColumn As TreeListColumn In TreeList1.Columns
								' Columns are recreated with the same name, field, format and
								' printability, so the restored layout maps onto them.
								Dim testIQColumn As TreeListColumn = New TreeListColumn() With {
									 .Name = treeColumn.Name,
									 .FieldName = treeColumn.FieldName,
									 .Caption = treeColumn.Caption,
									 .Width = treeColumn.Width,
									 .VisibleIndex = treeColumn.VisibleIndex,
									 .Visible = treeColumn.Visible
								 }
								testIQColumn.Format.FormatType = treeColumn.Format.FormatType
								testIQColumn.Format.FormatString = treeColumn.Format.FormatString
								testIQColumn.OptionsColumn.Printable = treeColumn.OptionsColumn.Printable
								chartPrintTable.Columns.Add(testIQColumn)

								SilaGridAlignment.CenterColumn(testIQColumn)
							Next
							' Only distinct positive TreeIDs are collected, so rows with a null or
							' non-positive id do not need a balance.
							Dim printBalanceTreeIds = (From r In chartPrintSource.Rows.Cast(Of DataRow)()
													   Where Not r.IsNull("TreeID") AndAlso CLng(r("TreeID")) > 0
													   Select CLng(r("TreeID"))).Distinct().ToArray()
							Dim printBalances As SilaAccountRegisterBalances = Nothing
							If showBalanceColumn Then
								printBalances = Await ReadDisplayedRegisterBalancesAsync(balanceCatalog, chartPrintSource, CancellationToken.None)
								' If the identity, the version or the bound DataTable changed
								' during the await, the build is abandoned and the Finally block
								' cleans up.
								If captureIdentity <> ChartOutputIdentity() OrElse captureVersion <> _chartPrintVersion OrElse
									Not ReferenceEquals(TreeList1.DataSource, balanceSource) Then Return Nothing
								' The balance column is kept only when the balances are locally
								' current and every collected TreeID has a value. One missing id
								' hides the column for the whole print.
								showBalanceColumn = SilaScopedAccountBalance.AreRegisterBalancesLocallyCurrent(printBalances) AndAlso
									printBalanceTreeIds.All(Function(id) printBalances?.Values.ContainsKey(id) = True)
							End If
							PrepareRegisterFields(chartPrintSource)
							If showBalanceColumn Then
								For Each row As DataRow In chartPrintSource.Rows
									Dim rowBalance As Object = Nothing
									' Rows without a matching balance keep whatever
									' PrepareRegisterFields left in the balance field.
									If Not row.IsNull("TreeID") AndAlso printBalances.Values.TryGetValue(CLng(row("TreeID")), rowBalance) Then
										row(printBalanceField) = rowBalance
									End If
								Next
							End If
							Dim chartPrintServiceScope = If(printBalances Is Nothing, Nothing, printBalances.Request)
							Dim branchPrintLabel = SilaScopedAccountBalance.PrintBranchName(chartPrintServiceScope)

							If showBalanceColumn Then
								printTitle = printTitle & " — رصيد الحركات" & If(branchPrintLabel <> "", " — " & branchPrintLabel, "")
							End If
							chartPrintTable.BindingContext = New BindingContext()
							chartPrintTable.DataSource = chartPrintSource
							chartPrintTable.ForceInitialize()
							' SaveLayoutToStream left the position at the end, so the stream is
							' rewound before reading.
							chartPrintStream.Position = 0
							chartPrintTable.RestoreLayoutFromStream(chartPrintStream)
							' The accounts chart clears the filter because its visible ids were
							' already captured. Other forms carry the on-screen filter over.
							If accountsChart Then
								chartPrintTable.ActiveFilterCriteria = Nothing
							Else
								chartPrintTable.ActiveFilterCriteria = TreeList1.ActiveFilterCriteria
							End If
							If accountsChart OrElse TypeOf Me Is VelratoAccountEditorForm Then
								AddHandler chartPrintTable.CustomColumnDisplayText, AddressOf FrmChartOfAccounts.FormatChartAccountName
							End If
							chartPrintTable.RepositoryItems.Add(chartPrintEditor)
							chartPrintTable.RepositoryItems.Add(chartPrintMemoEditor)
							' Automatic node height is turned on together with the word-wrapping
							' memo editor chosen below, so multi-currency balances can span
							' several lines in a row.
							chartPrintTable.OptionsBehavior.AutoNodeHeight = multpleCurrencyBalances
							If SupportsCurrencyRegister Then
								chartPrintTable.OptionsPrint.UsePrintStyles = True
								chartPrintTable.AppearancePrint.Row.Font = New Font("Segoe UI", 10)
								chartPrintTable.AppearancePrint.Row.Options.UseFont = True
								chartPrintTable.AppearancePrint.HeaderPanel.Font = New Font("Segoe UI", 10, FontStyle.Bold)
								chartPrintTable.AppearancePrint.HeaderPanel.Options.UseFont = True
							End If
							VelratoPrintPalette.StyleTreeForPaper(chartPrintTable)
							For Each chartPrintColumn As TreeListColumn In chartPrintTable.Columns
								If chartPrintColumn.FieldName = printBalanceField Then
									chartPrintColumn.ColumnEdit = If(multpleCurrencyBalances, CType(chartPrintMemoEditor, RepositoryItem), chartPrintEditor)
									chartPrintColumn.Visible = showBalanceColumn
									chartPrintColumn.OptionsColumn.Printable = If(showBalanceColumn, DefaultBoolean.True, DefaultBoolean.False)
									If showBalanceColumn AndAlso Not accountsChart Then
										chartPrintColumn.Caption = "رصيد الحركات" & If(branchPrintLabel <> "", " — " & branchPrintLabel, "")
									End If
								ElseIf chartPrintColumn.FieldName = ChartBalanceField OrElse chartPrintColumn.FieldName = RegisterBalanceTextField OrElse Regex.IsMatch(chartPrintColumn.FieldName, "^TreeMelsavel\d*$") Then
									chartPrintColumn.Visible = False
									chartPrintColumn.OptionsColumn.Printable = DefaultBoolean.False
								End If
							Next
							' All nodes are collapsed, then only the recorded ids are expanded.
							' For the accounts chart that set is empty, and the visible ids go to
							' the link instead.
							chartPrintTable.CollapseAll()
							For Each treeID As Long In expandedChartTreeIds
								Dim expandedNode = chartPrintTable.FindNodeByFieldValue("TreeID", treeID)
								If expandedNode IsNot Nothing Then expandedNode.Expanded = True
							Next

							chartPrintSystem = New PrintingSystem()
							If accountsChart Then
								chartPrintLink = CreateChartTableLink(chartPrintSystem, chartPrintTable, printTitle, printBalanceField, If(showBalanceColumn, printBalances, Nothing), visibleChartTreeIds)
								chartPrintLink.Margins = New DevExpress.Drawing.DXMargins(30, 30, 28, 28)
							Else
								Dim componentLink As New PrintableComponentLink(chartPrintSystem)
								chartPrintLink = componentLink
								componentLink.Component = chartPrintTable
								chartPrintLink.Landscape = True
								chartPrintLink.RightToLeftLayout = True
								chartPrintLink.Margins.Bottom = 5
								chartPrintLink.Margins.Top = 5
								chartPrintLink.Margins.Left = 5
								chartPrintLink.Margins.Right = 5
								' The header uses printTitle as it stands here, including any
								' balance and branch suffix added above.
								AddHandler chartPrintLink.CreateReportHeaderArea,
									Sub(headerSender As Object, headerArgs As CreateAreaEventArgs)
										headerArgs.Graph.StringFormat = New BrickStringFormat(StringAlignment.Center)
										headerArgs.Graph.Font = New Font("Segoe UI", 14, FontStyle.Bold)
										headerArgs.Graph.DrawString(printTitle, Color.Black, New RectangleF(0, 0, headerArgs.Graph.ClientPageSize.Width, 40), BorderSide.None)
									End Sub
							End If

							chartPrintSystem.Links.Add(chartPrintLink)
							' The printable tree and its editors live as long as the link, so the
							' preview can rebuild the pages after settings change.
							AddHandler chartPrintLink.Disposed,
								Sub(disposedSender As Object, disposedArgs As EventArgs)
									chartPrintTable.Dispose()
									chartPrintEditor.Dispose()
									chartPrintMemoEditor.Dispose()
								End Sub
							chartPrintSystem.ExportOptions.PrintPreview.DefaultFileName = printTitle
							' An unavailable service scope is dropped before the document captures
							' it.
							If chartPrintServiceScope IsNot Nothing AndAlso Not chartPrintServiceScope.IsAvailable Then chartPrintServiceScope = Nothing
							chartScopedPrint = New ChartScopedPrintDocument(chartPrintLink, printTitle,
								showBalanceColumn, captureIdentity, captureVersion, balanceSource, chartPrintSource, chartPrintServiceScope)
							' Publishability is checked both before and after the pages are built,
							' so a document that went stale in between is not returned.
							If Not Await IsChartPrintPublishableAsync(chartScopedPrint) Then Return Nothing
							chartPrintLink.CreateDocument()
							If Not Await IsChartPrintPublishableAsync(chartScopedPrint) Then Return Nothing
							chartScopedPrintReturned = True

							Return chartScopedPrint
			End Using
		Catch ex As Exception
			VelratoFailureDiagnostics.Capture(ex, "AccountCard.ScopedPrint", "", Nothing)
			Return Nothing
		Finally
			' On any exit without a return, an existing chartScopedPrint is disposed in place of
			' the link, printing system and copied table it was given. Otherwise those are
			' disposed one by one. The off-screen tree and editors are disposed in both cases.
			If Not chartScopedPrintReturned Then
				If chartScopedPrint IsNot Nothing Then
					chartScopedPrint.Dispose()
				Else
					chartPrintLink?.Dispose()
					chartPrintSystem?.Dispose()
					chartPrintSource.Dispose()
				End If
				chartPrintTable.Dispose()
				chartPrintEditor.Dispose()
				chartPrintMemoEditor.Dispose()
			End If
		End Try
	End Function

End Class
