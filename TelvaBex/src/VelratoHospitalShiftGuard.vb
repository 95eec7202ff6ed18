''' <summary>
''' Guards hospital documents against edits once their work shift is closed, and supplies a shift
''' filter to list screens. ReadStoredShiftID fetches a document's ShiftID from one of three
''' whitelisted tables through OBJ.SQLconn. EditingAllowedForStoredShift then asks SilaShiftService
''' whether that shift is still open and builds a blocking message if it is not.
''' FillShiftFilterCombo loads recent shifts into a combo and stores their IDs in its Tag, offset by
''' one for a leading no-filter entry; TryGetSelectedShiftFilter and BuildShiftFilter read that list
''' back to produce a SQL condition. When the shift module is unavailable, editing of shift-bound
''' documents is blocked, new documents proceed, and the filter is disabled.
''' </summary>
Public NotInheritable Class VelratoHospitalShiftGuard

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Counts ShiftID columns on any table with this name. Any nonzero count gives True, and any
    ''' error gives False.
    ''' </summary>
    Public Shared Function ShiftColumnExists(tableName As String) As Boolean
        If String.IsNullOrWhiteSpace(tableName) Then Return False
        Try
            Dim safeTable = tableName.Replace("'", "''")
            Using cmd As New SqlClient.SqlCommand(
                "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@t AND COLUMN_NAME=N'ShiftID'",
                OBJ.SQLconn)
                cmd.Parameters.AddWithValue("@t", safeTable)
                Return Convert.ToInt32(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) <> 0
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored ShiftID, 0 when the row's ShiftID is null, and 0 with readError set on
    ''' any failure. Callers can tell a genuine 0 from a failure only by checking readError.
    ''' </summary>
    Public Shared Function ReadStoredShiftID(tableName As String, keyColumn As String, keyValue As Long,
                                             Optional ByRef readError As String = "") As Long
        readError = ""
        If keyValue <= 0 Then
            readError = "invalid document number"
            Return 0L
        End If

        Dim safeTable As String = ""
        Dim safeKey As String = ""
        ' The table and key names are concatenated into the SELECT below, so only these three
        ' fixed pairs are accepted, and the text comes from the literals rather than from the
        ' arguments.
        Select Case tableName & "." & keyColumn
            Case "TblKhedma.FatoraID"
                safeTable = "TblKhedma" : safeKey = "FatoraID"
            Case "TblAlamalyat.AmalyaNo"
                safeTable = "TblAlamalyat" : safeKey = "AmalyaNo"
            Case "TblEsal.EsalID"
                safeTable = "TblEsal" : safeKey = "EsalID"
            Case Else
                readError = "unsupported shift document"
                Return 0L
        End Select

        Try
            Using cmd As New SqlClient.SqlCommand(
                "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@t AND COLUMN_NAME=N'ShiftID'",
                OBJ.SQLconn)
                cmd.Parameters.AddWithValue("@t", safeTable)
                ' Exactly one matching column is required here, which is stricter than the nonzero
                ' test in ShiftColumnExists.
                If Convert.ToInt32(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) <> 1 Then
                    readError = "shift column is missing from " & safeTable
                    Return 0L
                End If
            End Using

            Using cmd As New SqlClient.SqlCommand(
                "SELECT ISNULL(ShiftID,0) FROM " & safeTable & " WHERE " & safeKey & "=@k", OBJ.SQLconn)
                cmd.Parameters.AddWithValue("@k", keyValue)
                Dim value = cmd.ExecuteScalar()
                ' ISNULL already turns a null ShiftID into 0, so Nothing or DBNull here means no
                ' row matched the key.
                If value Is Nothing OrElse IsDBNull(value) Then
                    readError = "document row not found: " & keyValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Return 0L
                End If
                Return Convert.ToInt64(value, System.Globalization.CultureInfo.InvariantCulture)
            End Using
        Catch ex As Exception
            readError = ex.Message
            Return 0L
        End Try
    End Function

    ''' <summary>
    ''' A zero or negative shift means the document is not tied to a shift, so editing is allowed.
    ''' If the shift module cannot be checked, editing is blocked rather than allowed. A closed
    ''' shift is named by its shift number, falling back to the numeric ID when GetShiftNo returns
    ''' blank.
    ''' </summary>
    Public Shared Function EditingAllowedForStoredShift(storedShiftID As Long, documentDescription As String,
                                                        ByRef blockMessage As String) As Boolean
        blockMessage = ""
        If storedShiftID <= 0 Then Return True
        If Not SilaShiftService.ShiftModuleAvailable() Then
            blockMessage = "تعذر التحقق من وردية هذا المستند. افحص ترقية الورديات والاتصال بقاعدة البيانات قبل التعديل."
            Return False
        End If
        If SilaShiftService.IsShiftOpen(storedShiftID) Then Return True

        Dim shiftNo As String = SilaShiftService.GetShiftNo(storedShiftID)
        blockMessage = "هذا المستند منسوب إلى وردية مقفلة" &
            If(shiftNo.Trim() <> "", " رقم [ " & shiftNo.Trim() & " ]", " رقم [ " & storedShiftID.ToString(System.Globalization.CultureInfo.InvariantCulture) & " ]") & vbCrLf &
            If(documentDescription.Trim() <> "", documentDescription.Trim() & vbCrLf, "") &
            "لا يمكن تعديله بعد إقفال الوردية حتى لا تتغير مجاميع الإقفال المحفوظة." & vbCrLf &
            "فك قفل الوردية أولاً من شاشة الورديات (يتطلب صلاحية إلغاء قفل وردية) ثم أعد التعديل."
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the shift module is unavailable, so a new document proceeds without a
    ''' shift; otherwise PrepareFinancialShift's result decides.
    ''' </summary>
    Public Shared Function PrepareNewFinancialShift(owner As IWin32Window, shiftControl As DevExpress.XtraEditors.LabelControl) As Boolean
        If Not SilaShiftService.ShiftModuleAvailable() Then Return True
        Return SilaShiftService.PrepareFinancialShift(owner, shiftControl)
    End Function

    Public Shared Sub FillShiftFilterCombo(combo As DevExpress.XtraEditors.ComboBoxEdit, requiredTableName As String)
        If combo Is Nothing Then Return

        ' shiftIds(i) corresponds to shiftNames(i + 1), because the names start with the leading
        ' no-filter entry; TryGetSelectedShiftFilter relies on this offset.
        Dim shiftIds As New List(Of Long)
        Dim shiftNames As New List(Of String)
        shiftNames.Add("الـكــــل")
        Dim schemaReady As Boolean = False

        If SilaShiftService.ShiftModuleAvailable() Then
            Try
                SilaShiftService.EnsureShiftSchema()
                schemaReady = ShiftColumnExists(requiredTableName)
                ' Throwing sends the missing-column case into the Catch, which rebuilds the lists
                ' and leaves the combo disabled.
                If Not schemaReady Then Throw New InvalidOperationException("hospital shift column is missing")

                ' Loads the newest 300 shifts by open date, then open time, then ID; an empty
                ' ShiftNo is shown as the ID.
                Dim dt = OBJ.GetDataTable("
SELECT TOP(300) ShiftID,
       ISNULL(NULLIF(ShiftNo,N''), CONVERT(nvarchar(50), ShiftID)) AS ShiftNo,
       ISNULL(UserName,N'') AS UserName,
       OpenDate,
       ISNULL(ShiftStatus,0) AS ShiftStatus
FROM TblUserShift
ORDER BY ISNULL(OpenDate,'1900-01-01') DESC, ISNULL(OpenTime,'00:00:00') DESC, ShiftID DESC")

                If dt IsNot Nothing Then
                    For Each r As DataRow In dt.Rows
                        ' Each label appends the user, the open date and a closed marker only when
                        ' those values are present, with status 1 counting as closed.
                        shiftIds.Add(CLng(OBJ.ToDec(r("ShiftID"), Nothing)))
                        shiftNames.Add(Convert.ToString(r("ShiftNo")) &
                                       If(Convert.ToString(r("UserName")).Trim() <> "", " - " & Convert.ToString(r("UserName")), "") &
                                       If(Not IsDBNull(r("OpenDate")), " - " & Format(CDate(r("OpenDate")), "yyyy-MM-dd"), "") &
                                       If(OBJ.ToDec(r("ShiftStatus"), Nothing) = 1, " (مقفلة)", ""))
                    Next
                End If
            Catch
                ' Any failure, including one partway through the rows, resets both lists to just
                ' the leading entry so they stay aligned.
                schemaReady = False
                shiftIds.Clear()
                shiftNames.Clear()
                shiftNames.Add("الـكــــل")
            End Try
        End If

        combo.Properties.Items.Clear()
        combo.Properties.Items.AddRange(shiftNames.ToArray())
        ' The Tag carries the ID list that TryGetSelectedShiftFilter reads; selecting index 0
        ' means no filter.
        combo.Tag = shiftIds
        combo.SelectedIndex = 0
        combo.Enabled = schemaReady
        combo.ToolTip = If(schemaReady, "", "فلتر الوردية غير متاح حتى تكتمل ترقية قاعدة بيانات المستشفى.")
    End Sub

    ''' <summary>
    ''' Returns "" when no valid shift is selected. For example, alias "k" and selected ID 42 give "
    ''' AND ISNULL(k.ShiftID,0)=42"; the value is a Long, so only digits enter the SQL.
    ''' </summary>
    Public Shared Function BuildShiftFilter(combo As DevExpress.XtraEditors.ComboBoxEdit, tableAlias As String) As String
        Dim selectedShiftID As Long = 0
        If Not TryGetSelectedShiftFilter(combo, selectedShiftID) Then
            Return ""
        End If

        Dim prefix As String = If(String.IsNullOrWhiteSpace(tableAlias), "", tableAlias.Trim() & ".")
        Return " AND ISNULL(" & prefix & "ShiftID,0)=" & selectedShiftID.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Shared Function TryGetSelectedShiftFilter(combo As DevExpress.XtraEditors.ComboBoxEdit,
                                                     ByRef selectedShiftID As Long) As Boolean
        selectedShiftID = 0
        If combo Is Nothing OrElse combo.SelectedIndex <= 0 Then Return False

        Dim shiftIds = TryCast(combo.Tag, List(Of Long))
        ' SelectedIndex i maps to shiftIds(i - 1). With 3 IDs, index 3 reads shiftIds(2) and index
        ' 4 is rejected.
        If shiftIds Is Nothing OrElse combo.SelectedIndex > shiftIds.Count Then Return False

        selectedShiftID = shiftIds(combo.SelectedIndex - 1)
        ' A non-positive stored ID counts as no filter, even though the combo entry was selected.
        Return selectedShiftID > 0
    End Function

End Class
