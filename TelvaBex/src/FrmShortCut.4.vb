' Fills the shortcut buttons on a tabbed grid from item and tab rows, and queues button clicks
' aimed at an invoice form. ApplyShortcutData matches each button by name to a cached row, then
' sets its caption and tag and the visibility and text of each tab. A click becomes a request that
' carries a snapshot of the invoice's identity and connection, and IsShortcutContextCurrent later
' checks that snapshot against the live form. Each enqueue restarts a short timer, so its Tick
' comes only after clicks pause.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraTab

Partial Public Class FrmShortCut
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The 25 ms interval restarts on every enqueue because RestartShortcutClickTimer calls Stop
    ''' and then Start.
    ''' </summary>
    Private WithEvents ShortcutClickTimer As New System.Windows.Forms.Timer() With {.Interval = 25}

    Public Property OpenType As String
    Public Property FatoraForm As FrmFatora
    Public Property ItemID As Long

    ''' <summary>
    ''' True only when the invoice form is still alive and its document version, document type,
    ''' invoice ID and connection string all still equal the snapshot. Opening another document or
    ''' switching databases makes a queued request stale.
    ''' </summary>
    Private Function IsShortcutContextCurrent(ByVal context As ShortcutInvoiceContext) As Boolean
        Return context IsNot Nothing AndAlso
               context.Invoice IsNot Nothing AndAlso
               Not context.Invoice.IsDisposed AndAlso
               Not context.Invoice.Disposing AndAlso
               context.DocumentVersion = context.Invoice.ShortcutDocumentVersion AndAlso
               context.DocumentType = OBJ.ToDec(context.Invoice.DocumentType_Sheet) AndAlso
               context.InvoiceID = OBJ.ToDec(context.Invoice.FatoraID.Text) AndAlso
               OBJ.SQLconn IsNot Nothing AndAlso
               String.Equals(context.ConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Returns an empty string when ProgDr is missing or the column is DBNull, and a trimmed value
    ''' otherwise.
    ''' </summary>
    Private Function GetHomeAssistantUrl() As String
        If IsNothing(ProgDr) OrElse IsDBNull(ProgDr("HomeAssistantURL")) Then
            Return ""
        Else
            Return ProgDr("HomeAssistantURL").ToString.Trim
        End If
    End Function

    Private Function GetHomeAssistantToken() As String
        If IsNothing(ProgDr) OrElse IsDBNull(ProgDr("TOKEN")) Then
            Return ""
        Else
            Return ProgDr("TOKEN").ToString.Trim
        End If
    End Function

    ''' <summary>
    ''' Both settings must be set, and "0" counts as unset just like an empty value.
    ''' </summary>
    Private Function IsHomeAssistantConfigured() As Boolean
        Dim HomeAssistantUrl As String = GetHomeAssistantUrl()
        Dim HomeAssistantToken As String = GetHomeAssistantToken()
        Return HomeAssistantUrl <> "" AndAlso HomeAssistantUrl <> "0" AndAlso HomeAssistantToken <> "" AndAlso HomeAssistantToken <> "0"
    End Function

    ''' <summary>
    ''' Walks the control tree depth-first, so buttons nested in panels or tab pages are found too.
    ''' Only SimpleButtons whose Name contains "SimpleButton" are collected.
    ''' </summary>
    Private Sub CollectShortcutButtons(ByVal container As Control, ByVal buttons As List(Of SimpleButton))
        For Each child As Control In container.Controls
            Dim button As SimpleButton = TryCast(child, SimpleButton)
            If button IsNot Nothing AndAlso child.Name.Contains("SimpleButton") Then
                buttons.Add(button)
            End If

            If child.HasChildren Then
                CollectShortcutButtons(child, buttons)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal; Nothing becomes an
    ''' empty string.
    ''' </summary>
    Private Function SqlLiteral(ByVal value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Asking for index 1 of a dataset with one table gives a new empty table, so callers' loops
    ''' simply run zero times.
    ''' </summary>
    Private Function GetDataTableOrEmpty(ByVal ds As DataSet, ByVal index As Integer) As DataTable
        If ds Is Nothing OrElse ds.Tables.Count <= index Then
            Return New DataTable()
        End If

        Return ds.Tables(index)
    End Function

    Private Sub ApplyShortcutData(ByVal buttons As List(Of SimpleButton), ByVal shortcutDt As DataTable, ByVal tabDt As DataTable, ByVal loadVersion As Integer)
        ' A load whose version no longer equals ShortcutLoadVersion, or that finishes after the
        ' form is disposed, is dropped without touching the UI.
        If loadVersion <> ShortcutLoadVersion OrElse IsDisposed Then
            Return
        End If

        ' Both lookups are rebuilt from scratch on every load, so no mapping survives from an
        ' earlier load.
        ButtonRowByName.Clear()
        SmartDeviceByButtonName.Clear()

        For Each row As DataRow In shortcutDt.Rows
            Dim buttonName As String = If(IsDBNull(row("ButtonName")), "", row("ButtonName").ToString)
            ' When several rows share a button name, the first one wins.
            If buttonName <> "" AndAlso Not ButtonRowByName.ContainsKey(buttonName) Then
                ButtonRowByName.Add(buttonName, row)
            End If
        Next

        ' Tab names match case-insensitively, and as with buttons, the first row per name is kept.
        Dim tabTextByName As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        For Each row As DataRow In tabDt.Rows
            Dim tabName As String = If(IsDBNull(row("TabName")), "", row("TabName").ToString)
            If tabName <> "" AndAlso Not tabTextByName.ContainsKey(tabName) Then
                tabTextByName.Add(tabName, If(IsDBNull(row("TabText")), "", row("TabText").ToString.Trim))
            End If
        Next

        ' Layout is suspended during the bulk update, and the Finally block resumes it even if a
        ' row throws.
        Me.SuspendLayout()
        TabControl1.SuspendLayout()
        Try
            For Each btn As SimpleButton In buttons
                Dim row As DataRow = Nothing
                ' A button shows an item only when its row exists, has a non-zero ItemID and a
                ' non-null ItemName. Otherwise its text and tag are cleared.
                If ButtonRowByName.TryGetValue(btn.Name, row) AndAlso OBJ.ToDec(row("ItemID")) <> 0 AndAlso Not IsDBNull(row("ItemName")) Then
                    Dim price = "السعر: " & OBJ.ToDec(row("ItemSar"), "n3")
                    ' The caption is the item name, a blank line, then the price label.
                    btn.Text = row("ItemName").ToString & vbCrLf & vbCrLf & price
                    btn.Tag = row("ItemID")
                    btn.ForeColor = SystemColors.ControlText

                    ' Only non-blank device IDs are recorded, so buttons without a device have no
                    ' entry.
                    Dim smartDeviceID As String = If(IsDBNull(row("SmartDeviceID")), "", row("SmartDeviceID").ToString.Trim)
                    If smartDeviceID <> "" Then
                        SmartDeviceByButtonName(btn.Name) = smartDeviceID
                    End If
                Else
                    btn.Text = ""
                    btn.Tag = ""
                    btn.ForeColor = SystemColors.ControlText
                End If
            Next

            For i As Integer = 0 To TabControl1.TabPages.Count - 1
                Dim tb As XtraTabPage = TabControl1.TabPages(i)

                ' In "Get" mode a page stays visible only if CheckIfPageHasData approves it; in
                ' any other mode every page is shown.
                If OpenType = "Get" Then
                    tb.PageVisible = CheckIfPageHasData(tb)
                Else
                    tb.PageVisible = True
                End If

                Dim tabText As String = Nothing
                If tabTextByName.TryGetValue(tb.Name, tabText) Then
                    ' Tab text containing "XtraTabPage" is handled like missing text. For example,
                    ' the page at index 2 is labelled with number 3.
                    If tabText.Contains("XtraTabPage") Then
                        tb.Text = "الصفحة رقم " & (i + 1)
                    Else
                        tb.Text = tabText
                    End If
                Else
                    tb.Text = "الصفحة رقم " & (i + 1)
                End If
            Next
            ' These ready markers are set only after every button and tab has been updated.
            LastLoadedOpenType = OpenType
            TabControl1.Tag = ShortcutLoadedTag
            IsShortcutDataReady = True
        Finally
            TabControl1.ResumeLayout()
            Me.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Tries the button's Tag first, then the cached row for its name, and gives 0 when both fail.
    ''' </summary>
    Private Function GetShortcutItemID(ByVal btn As SimpleButton) As Long
        If btn Is Nothing Then
            Return 0
        End If

        Dim itemObj = OBJ.ToDec(btn.Tag)
        If itemObj <> 0 Then
            Return itemObj
        End If

        Dim row As DataRow = Nothing
        If ButtonRowByName.TryGetValue(btn.Name, row) AndAlso row IsNot Nothing Then
            Return OBJ.ToDec(row("ItemID"))
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Uses the ID stored in the request first, then the Tag of the button found by name, then the
    ''' cached row. The result is 0 when none of them gives a value.
    ''' </summary>
    Private Function ResolveShortcutItemID(ByVal request As ShortcutClickRequest) As Long
        If request.ItemID <> 0 Then
            Return request.ItemID
        End If

        If String.IsNullOrWhiteSpace(request.ButtonName) Then
            Return 0
        End If

        Dim btn As SimpleButton = Nothing
        If ButtonByName.TryGetValue(request.ButtonName, btn) AndAlso btn IsNot Nothing Then
            Dim btnItemID = OBJ.ToDec(btn.Tag)
            If btnItemID <> 0 Then
                Return btnItemID
            End If
        End If

        Dim row As DataRow = Nothing
        If ButtonRowByName.TryGetValue(request.ButtonName, row) AndAlso row IsNot Nothing Then
            Return OBJ.ToDec(row("ItemID"))
        End If

        Return 0
    End Function
    Private Sub QueueShortcutClick(ByVal buttonName As String, ByVal selectedItemID As Long)
        ' A request with neither an ID nor a button name could never be resolved, so it is not
        ' queued.
        If selectedItemID = 0 AndAlso String.IsNullOrWhiteSpace(buttonName) Then
            Return
        End If

        If FatoraForm Is Nothing OrElse FatoraForm.IsDisposed OrElse FatoraForm.Disposing Then
            Return
        End If

        ' The snapshot is reused while it is still current for this same form, so a burst of
        ' clicks shares one context object.
        If Not IsShortcutContextCurrent(_lastShortcutContext) OrElse Not Object.ReferenceEquals(_lastShortcutContext.Invoice, FatoraForm) Then
            _lastShortcutContext = New ShortcutInvoiceContext() With {
                .Invoice = FatoraForm,
                .DocumentVersion = FatoraForm.ShortcutDocumentVersion,
                .DocumentType = OBJ.ToDec(FatoraForm.DocumentType_Sheet),
                .InvoiceID = OBJ.ToDec(FatoraForm.FatoraID.Text),
                .ConnectionString = OBJ.SQLconn.ConnectionString
            }
        End If

        ' Each enqueue pushes the timer's next Tick a further 25 ms out.
        PendingShortcutClicks.Enqueue(New ShortcutClickRequest(buttonName, selectedItemID, _lastShortcutContext))
        RestartShortcutClickTimer()
    End Sub

    Private Sub RestartShortcutClickTimer()
        ShortcutClickTimer.Stop()
        ShortcutClickTimer.Start()
    End Sub

    Private Function ProcessNextShortcutClick() As Boolean
        ' Waits synchronously for the async version, passing False.
        Return ProcessNextShortcutClickAsync(False).GetAwaiter().GetResult()
    End Function
    ''' <summary>
    ''' With no invoice given, any pending request counts. Otherwise the result is true only if a
    ''' queued request's context refers to that exact form instance.
    ''' </summary>
    Private Function HasPendingEntriesForInvoice(ByVal invoice As FrmFatora) As Boolean
        If invoice Is Nothing Then
            Return PendingShortcutClicks.Count > 0
        End If

        For Each request As ShortcutClickRequest In PendingShortcutClicks
            If request.Context IsNot Nothing AndAlso Object.ReferenceEquals(request.Context.Invoice, invoice) Then
                Return True
            End If
        Next

        Return False
    End Function

End Class
