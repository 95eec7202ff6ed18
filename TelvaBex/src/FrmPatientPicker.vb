Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' Patient picker: staff type part of a name, a file number, a phone number, a barcode or a
''' national ID and pick a patient from the results, instead of keying patient numbers by hand.
''' <list type="bullet">
'''   <item>every query is bounded to a small page (Top 50) and projects only the columns
'''         the grid shows; user input is always passed as parameters;</item>
'''   <item>input is debounced (<see cref="SearchDelay"/>) and each query gets a fresh
'''         cancellation token plus a version guard, so a slow stale query never repaints
'''         over a newer one;</item>
'''   <item>the prior results DataTable is disposed when the grid gets a new one.</item>
''' </list>
''' Caller reads <see cref="SelectedSickNo"/> on DialogResult.OK.
''' </summary>
Public Class FrmPatientPicker

    Public Property InitialText As String = ""
    Public Property AllowCreate As Boolean = True
    ''' <summary>Currently selected patient (0 => none). Valid after DialogResult = OK.</summary>
    Public ReadOnly Property SelectedSickNo As Long
        Get
            Return selectedSickNoValue
        End Get
    End Property

    Private Const PageSize As Integer = 50

    Private selectedSickNoValue As Long
    Private searchCts As Threading.CancellationTokenSource
    Private searchVersion As Integer
    Private pickSingleResult As Boolean
    Private lastSearch As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FormLoaded(sender As Object, e As EventArgs) Handles Me.Load
        If DesignMode Then Return
        BtnNewCard.Visible = AllowCreate
        SearchText.Text = If(InitialText, "").Trim
        pickSingleResult = False
        RunSearch()
    End Sub

    Private Sub FormShown(sender As Object, e As EventArgs) Handles Me.Shown
        SearchText.Focus()
        SearchText.SelectAll()
    End Sub

#Region " === Search builder (parameterized SQL) === "

    ''' <summary>
    ''' Normalization so Arabic shape variants match: أ/إ/آ -> ا, ة -> ه and ى -> ي.
    ''' The name comparison in BuildSearch applies the same replacements to the column.
    ''' </summary>
    Friend Shared Function NormalizeArabic(value As String) As String
        Return If(value, "").Replace("أ", "ا").Replace("إ", "ا").Replace("آ", "ا").Replace("ة", "ه").Replace("ى", "ي")
    End Function

    ''' <summary>Contains-pattern: ~-escape LIKE metacharacters so user input is literal.</summary>
    Private Shared Function LikeContains(value As String) As String
        ' "~" must be escaped first; escaping it later would double the tildes added for %, _ and
        ' [. Example: "50%" becomes "%50~%%".
        Return "%" & value.Replace("~", "~~").Replace("%", "~%").Replace("_", "~_").Replace("[", "~[") & "%"
    End Function

    ''' <summary>Prefix-pattern (same escape, single trailing %).</summary>
    Private Shared Function LikePrefix(value As String) As String
        Return value.Replace("~", "~~").Replace("%", "~%").Replace("_", "~_").Replace("[", "~[") & "%"
    End Function

    Private Shared Function DigitsOnly(value As String) As String
        Return New String(value.Where(Function(c As Char) Char.IsDigit(c)).Select(Function(c As Char) ChrW(AscW("0"c) + CInt(Char.GetNumericValue(c)))).ToArray)
    End Function

    ''' <summary>
    ''' Build the search SQL + parameters for user text and scope (0=Auto 1=Name 2=Phone
    ''' 3=File 4=NatID). Projects only the columns the grid needs and stays bounded to a
    ''' small page. Every name comparison applies the NormalizeArabic replacements to the
    ''' column via REPLACE. Auto matches file/employee/card numbers, phone and national ID
    ''' for numeric input, and name or barcode for text input.
    ''' </summary>
    ''' <remarks>Parameters: @n = the typed digits as a number (exact file/employee number),
    ''' @t = the exact typed text (card barcode), @tp = prefix pattern of the typed text,
    ''' @d = contains-pattern of the typed digits over the Mobile column without spaces, dashes and plus signs,
    ''' @w0..@w5 = contains-patterns per typed word, @first = prefix pattern of the first word.
    ''' Every variant orders by a match rank - exact number/barcode, then a national-ID match,
    ''' then names starting with the first typed word, then the rest - newest first within a rank.</remarks>
    Friend Shared Function BuildSearch(text As String, scope As Integer, parameters As List(Of SqlParameter)) As String
        Dim sql As New StringBuilder
        sql.Append("SELECT TOP(").Append(PageSize.ToString(Globalization.CultureInfo.InvariantCulture)).Append(") s.SickNo,ISNULL(s.SickBarcode,N'') AS SickBarcode,")
        sql.Append("LEFT(ISNULL(s.SickName,N''),200) AS SickName,")
        ' DATEDIFF(year) counts year boundaries, not birthdays; one is taken off while this year's
        ' birthday is still ahead. Born in December, checked in June: 24 boundaries give age 23.
        sql.Append("CASE WHEN s.BirthDate IS NULL THEN NULL ELSE DATEDIFF(year,s.BirthDate,GETDATE())-CASE WHEN DATEADD(year,DATEDIFF(year,s.BirthDate,GETDATE()),s.BirthDate)>CONVERT(date,GETDATE()) THEN 1 ELSE 0 END END AS Age,")
        sql.Append("ISNULL(s.Sex,N'') AS Sex,ISNULL(s.Mobile,N'') AS Mobile,LEFT(ISNULL(s.SickPlace,N''),100) AS SickPlace,LEFT(ISNULL(s.NatID,N''),30) AS NatID,")
        ' TOP(1) keeps the scalar subquery from failing when several company rows share a ComNo; a
        ' missing or deleted company gives an empty name.
        sql.Append("ISNULL((SELECT TOP(1) c.ComName FROM dbo.TblCompany c WHERE c.ComNo=s.ComNo AND ISNULL(c.Del,0)<>1),N'') AS ComName ")
        sql.Append("FROM dbo.TblSick s WHERE ISNULL(s.Del,0)<>1")

        Dim t As String = If(text, "").Trim
        If t.Length = 0 Then
            ' With no text, the newest patients come first, which the status line reports as the
            ' last registered.
            sql.Append(" ORDER BY s.SickNo DESC")
            Return sql.ToString
        End If

        Dim digits As String = DigitsOnly(t)
        ' Only digits, spaces, dashes and plus signs count as numeric, so "+218 91-234" is numeric
        ' with digits "21891234", while any letter sends the text to the name/barcode branch.
        Dim numeric As Boolean = digits.Length > 0 AndAlso t.All(Function(c As Char) Char.IsDigit(c) OrElse c = " "c OrElse c = "-"c OrElse c = "+"c)
        Dim value As Long
        ' Digits that are empty or too long for a Long (20 digits or more) fall back to -1 instead
        ' of failing, so the exact file/employee-number tests get a value that no typed number
        ' produces.
        If Not Long.TryParse(digits, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, value) Then value = -1
        parameters.Add(New SqlParameter("@n", SqlDbType.BigInt) With {.Value = value})
        parameters.Add(New SqlParameter("@t", SqlDbType.NVarChar, 100) With {.Value = t})
        ' Sizes hold the escaped worst case: 100 typed "%" characters escape to 200 characters,
        ' plus the two wildcards of a contains-pattern make 202, within 210.
        parameters.Add(New SqlParameter("@tp", SqlDbType.NVarChar, 210) With {.Value = LikePrefix(t)})
        ' Phone matching uses only the typed digits; with no digits it falls back to the whole
        ' text so the Phone scope still gets a pattern.
        parameters.Add(New SqlParameter("@d", SqlDbType.NVarChar, 210) With {.Value = LikeContains(If(digits.Length > 0, digits, t))})

        ' Name branch (AND of per-word contains, word-order-free, Arabic-variant tolerant),
        ' one parameter per word, capped at 6 words.
        Dim words As String() = NormalizeArabic(t).Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Take(6).ToArray
        Dim nameBranch As String = ""
        For i As Integer = 0 To words.Length - 1
            Dim pn As String = "@w" & i.ToString(Globalization.CultureInfo.InvariantCulture)
            parameters.Add(New SqlParameter(pn, SqlDbType.NVarChar, 210) With {.Value = LikeContains(words(i))})
            ' This REPLACE chain must apply exactly the replacements in NormalizeArabic, or
            ' normalized words stop matching stored names; NormalizedName repeats the same chain
            ' for ranking.
            nameBranch &= (If(nameBranch = "", "", " AND ")) & "REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(ISNULL(s.SickName,N''),N'أ',N'ا'),N'إ',N'ا'),N'آ',N'ا'),N'ة',N'ه'),N'ى',N'ي') LIKE " & pn & " ESCAPE N'~'"
        Next
        ' Keeps the clause valid SQL that matches nothing if no words were found.
        If nameBranch = "" Then nameBranch = "1=0"
        parameters.Add(New SqlParameter("@first", SqlDbType.NVarChar, 210) With {.Value = LikePrefix(If(words.Length > 0, words(0), t))})

        Select Case scope
            Case 1 ' الاسم
                sql.Append(" AND (").Append(nameBranch).Append(")")
            Case 2 ' الهاتف - digits-only contains
                ' Spaces, dashes and plus signs are stripped from the stored number too, so
                ' "091-234" matches typed "091234".
                sql.Append(" AND ").Append("REPLACE(REPLACE(REPLACE(ISNULL(s.Mobile,N''),N' ',N''),N'-',N''),N'+',N'')").Append(" LIKE @d ESCAPE N'~'")
            Case 3 ' رقم الملف
                sql.Append(" AND (s.SickNo=@n OR s.SickBarcode=@t OR s.SickBarcode LIKE @tp ESCAPE N'~')")
            Case 4 ' الرقم الوطني
                sql.Append(" AND s.NatID LIKE @tp ESCAPE N'~'")
            Case Else
                If numeric Then
                    sql.Append(" AND (s.SickNo=@n OR s.EmpID=@n OR s.SickBarcode=@t OR ").Append("REPLACE(REPLACE(REPLACE(ISNULL(s.Mobile,N''),N' ',N''),N'-',N''),N'+',N'')").Append(" LIKE @d ESCAPE N'~' OR s.NatID LIKE @tp ESCAPE N'~')")
                Else
                    sql.Append(" AND ((").Append(nameBranch).Append(") OR s.SickBarcode=@t OR s.SickBarcode LIKE @tp ESCAPE N'~')")
                End If
        End Select
        ' The rank reads @n, @t and @first, so those parameters are added for every scope, not
        ' just the ones whose filter uses them. Exact file number or barcode ranks 0, exact
        ' national ID 1, a name beginning with the first typed word 2, the rest 3.
        sql.Append(" ORDER BY CASE WHEN s.SickNo=@n OR s.SickBarcode=@t THEN 0 WHEN CONVERT(nvarchar(30),s.NatID)=@t THEN 1 WHEN ").Append(NormalizedName).Append(" LIKE @first ESCAPE N'~' THEN 2 ELSE 3 END,s.SickNo DESC")
        Return sql.ToString
    End Function

#End Region

    Private Function CurrentScope() As Integer
        Try
            Return Convert.ToInt32(SearchScope.EditValue, Globalization.CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    Private Sub ShowStatus(count As Integer, text As String)
        If count = 0 AndAlso text.Length > 0 Then
            StatusLabel.Text = "لا يوجد مريض يطابق «" & text & "»." & (If(AllowCreate, " اضغط «بطاقة جديدة» (F1) لإضافته.", " جرّب جزءًا من الاسم أو رقم الهاتف."))
        ElseIf text.Length = 0 Then
            StatusLabel.Text = "آخر " & count.ToString(Globalization.CultureInfo.CurrentCulture) & " مريضًا سُجلوا؛ اكتب للبحث في كل المرضى."
        ElseIf count >= PageSize Then
            StatusLabel.Text = "أول " & PageSize.ToString(Globalization.CultureInfo.CurrentCulture) & " نتيجة؛ أضف كلمة أو رقمًا لتضييق البحث."
        Else
            StatusLabel.Text = "النتائج: " & count.ToString(Globalization.CultureInfo.CurrentCulture) & ". Enter أو النقر المزدوج يختار المريض."
        End If
    End Sub

#Region " === Search execution (debounced, stale-guarded) === "

    Private Sub SearchChanged(sender As Object, e As EventArgs) Handles SearchText.EditValueChanged
        SearchDelay.Stop()
        SearchDelay.Start()
    End Sub

    Private Sub SearchTick(sender As Object, e As EventArgs) Handles SearchDelay.Tick
        SearchDelay.Stop()
        RunSearch()
    End Sub

    Private Sub ScopeChanged(sender As Object, e As EventArgs) Handles SearchScope.EditValueChanged
        RunSearch()
        SearchText.Focus()
    End Sub

    Private Sub SearchButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SearchText.ButtonClick
        ' Clearing the text starts the debounce timer through EditValueChanged; RunSearch stops
        ' it, so only one query runs.
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Right Then SearchText.Text = ""
        RunSearch()
    End Sub

    Private Sub SearchKeyDown(sender As Object, e As KeyEventArgs) Handles SearchText.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                e.Handled = True
                e.SuppressKeyPress = True
                Dim typed = If(SearchText.Text, "").Trim
                ' Acts on the shown rows only when no debounce is pending and they belong to the
                ' text now typed; otherwise searches first and lets the result decide.
                If Not SearchDelay.Enabled AndAlso String.Equals(typed, lastSearch, StringComparison.Ordinal) AndAlso View.RowCount > 0 Then
                    If View.RowCount = 1 Then AcceptSelection() Else Grid.Focus()
                Else
                    ' Taken by the RunSearch started here; when its results arrive one row is
                    ' picked at once, several move focus to the grid.
                    pickSingleResult = True
                    RunSearch()
                End If
            Case Keys.Down
                If View.RowCount > 0 Then Grid.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub GridKeyDown(sender As Object, e As KeyEventArgs) Handles View.KeyDown
        If e.KeyCode = Keys.Enter Then
            AcceptSelection()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Up AndAlso View.FocusedRowHandle = 0 Then
            SearchText.Focus()
            e.Handled = True
        End If
    End Sub

    Private Sub GridDoubleClick(sender As Object, e As EventArgs) Handles View.DoubleClick
        ' Double-clicks on headers, footer or empty space are ignored.
        Dim hit = View.CalcHitInfo(Grid.PointToClient(MousePosition))
        If hit.InRow OrElse hit.InRowCell Then AcceptSelection()
    End Sub

    Private Sub PickClicked(sender As Object, e As EventArgs) Handles BtnPick.Click
        AcceptSelection()
    End Sub

    Private Sub NewCardClicked(sender As Object, e As EventArgs) Handles BtnNewCard.Click
        OpenNewCard()
    End Sub

    Private Sub AcceptSelection()
        Dim rowView = CType(View.GetFocusedDataRow, DataRow)
        If rowView Is Nothing Then
            StatusLabel.Text = If(View.RowCount = 0, "لا توجد نتيجة لاختيارها.", "حدد مريضًا من القائمة.")
            Return
        End If
        selectedSickNoValue = Convert.ToInt64(rowView("SickNo"), Globalization.CultureInfo.InvariantCulture)
        ' A SickNo of zero or less leaves the dialog open.
        If selectedSickNoValue > 0 Then DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Open a fresh card in FrmSick and hand back the new patient only if it is really saved
    ''' and not deleted (verified by query). Otherwise refresh and stay in the search so the
    ''' user can pick a matching patient or retry. Never creates a record on its own.
    ''' </summary>
    Private Sub OpenNewCard()
        If Not AllowCreate Then Return
        Dim newNumber As Long
        Using card As New FrmSick
            card.MinimizeBox = False
            card.ShowDialog(Me)
            ' Read before the Using block disposes the card form.
            newNumber = CLng(OBJ.ToDec(card.SickNo.Text, Nothing))
        End Using
        If newNumber <= 0 Then
            RunSearch()
            Return
        End If
        Dim saved As Boolean
        Try
            ' A failed check counts as not saved, so the picker stays open rather than returning
            ' an unconfirmed number.
            saved = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT TOP(1) SickNo FROM dbo.TblSick WHERE SickNo=@s AND ISNULL(Del,0)<>1", {New SqlParameter("@s", SqlDbType.BigInt) With {.Value = newNumber}}, 15).Rows.Count > 0
        Catch
            saved = False
        End Try
        If Not saved Then
            RunSearch()
            Return
        End If
        selectedSickNoValue = newNumber
        DialogResult = DialogResult.OK
    End Sub

    Private Sub FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        SearchDelay.Stop()
        If searchCts IsNot Nothing Then
            searchCts.Cancel()
            searchCts.Dispose()
            searchCts = Nothing
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Runs before the focused control sees the key, so F1, Esc and F10 work from the search box
    ''' and the grid alike.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.F1 ' New card
                OpenNewCard()
                Return True
            Case Keys.Escape ' Cancel
                DialogResult = DialogResult.Cancel
                Return True
            Case Keys.F10 ' Pick
                AcceptSelection()
                Return True
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function

    Private Sub SearchTyping_KeyPress(sender As Object, e As KeyPressEventArgs) Handles View.KeyPress
        SilaSearchTyping.Redirect(View, SearchText, e)
    End Sub

    ''' <summary>
    ''' Keep in step with NormalizeArabic and the name branch in BuildSearch; the ranking uses this
    ''' copy.
    ''' </summary>
    Private Const NormalizedName = "REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(ISNULL(s.SickName,N''),N'أ',N'ا'),N'إ',N'ا'),N'آ',N'ا'),N'ة',N'ه'),N'ى',N'ي')"

    Private Async Sub RunSearch()
        ' Stops a pending debounce so a search started by Enter, a scope change or setting the
        ' text is not repeated when the timer fires.
        SearchDelay.Stop()
        If searchCts IsNot Nothing Then
            searchCts.Cancel()
            searchCts.Dispose()
        End If
        searchCts = New Threading.CancellationTokenSource
        Dim cancel = searchCts.Token
        searchVersion += 1
        Dim version = searchVersion
        Dim pick = pickSingleResult
        pickSingleResult = False
        Dim typedText = If(SearchText.Text, "").Trim
        Dim parameters As New List(Of SqlParameter)
        Dim sql = BuildSearch(typedText, CurrentScope(), parameters)
        StatusLabel.Text = "جار البحث..."
        Dim dt As DataTable
        Try
            ' The query runs asynchronously so the UI stays responsive while typing.
            dt = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(sql, parameters, 15, cancel)
        Catch cancelled As OperationCanceledException
            ' A newer query superseded this one - expected, never an error state
            Return
        Catch ex As Exception
            ' The previous results are left in place
            If version <> searchVersion OrElse IsDisposed Then Return
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmPatientPicker.RunSearch", "تعذر البحث: " & ex.Message)
            Return
        End Try
        ' The form may be closed or a newer query may have started meanwhile
        If version = searchVersion AndAlso Not IsDisposed AndAlso Not cancel.IsCancellationRequested Then
            lastSearch = typedText
            ' The old table is disposed only after the grid has switched to the new one, so the
            ' grid never holds a disposed source.
            Dim previous = TryCast(Grid.DataSource, DataTable)
            Grid.DataSource = dt
            previous?.Dispose() ' release the old result set
            ShowStatus(dt.Rows.Count, typedText)
            If pick Then
                If dt.Rows.Count = 1 Then
                    AcceptSelection() ' Enter selects a single result directly
                ElseIf dt.Rows.Count > 0 Then
                    Grid.Focus()
                End If
            End If
        End If
    End Sub

End Class
