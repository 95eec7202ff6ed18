Imports System.Globalization

''' <summary>
''' Shared checks and SQL for the classification level that a document keeps in the
''' DocumentClassification column of its header table and of its journal row (TblQaidNo).
''' </summary>
Friend NotInheritable Class VelratoDocumentClassificationFamilies

    ''' <summary>
    ''' The sentinel a caller uses when nobody picks the level: it always validates and is
    ''' written nowhere.
    ''' </summary>
    Friend Const NotSet As Integer = -1

    ''' <summary>
    ''' Only shared members are used, so no instance is ever created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The wire value of the picker is any value; this turns it into the level.
    ''' </summary>
    Friend Shared Function ToLevel(ByVal value As Object) As SilaDocumentClassificationLevel
        Return SilaDocumentClassification.Parse(value)
    End Function

    ''' <summary>
    ''' The one place the picker's level range and the account's clearance meet. ("" = usable.)
    ''' -1 is the sentinel: nothing is typed. The classification column stores 0..2, so a number
    ''' outside that range must not travel onward as a "level".
    ''' </summary>
    Friend Shared Function Validate(ByVal level As Integer) As String
        If level = VelratoDocumentClassificationFamilies.NotSet Then Return ""
        ' The range is checked before the clearance, so a value such as 5 reports an invalid level
        ' rather than a missing permission.
        If level < 0 OrElse level > 2 Then Return "تصنيف المستند غير صالح. أعد تحميله."
        ' The sentinel has already returned above, so -1 is never compared with the clearance.
        If level > CInt(SilaDocumentClassification.CurrentClearance()) Then Return "لا تملك صلاحية اختيار هذه السرية للمستند."
        Return ""
    End Function

    ''' <summary>
    ''' The statement that writes the level onto one header row. A level above 0 raises an error
    ''' when the table lacks the column; a level of 0 is written only where the column exists.
    ''' The sentinel writes nothing.
    ''' </summary>
    Friend Shared Function HeaderLevelSql(ByVal table As String, ByVal keyColumn As String, ByVal keyValue As Long, ByVal level As Integer) As String
        If level = VelratoDocumentClassificationFamilies.NotSet Then Return ""
        ' The level goes through Parse and is written with invariant digits, so the statement
        ' never carries culture-specific digits or separators.
        Dim value As String = CInt(SilaDocumentClassification.Parse(level)).ToString(CultureInfo.InvariantCulture)
        Dim check As String = "IF COL_LENGTH(N'dbo." & table & "',N'DocumentClassification') IS NULL "
        ' EXEC defers compiling the UPDATE. A direct UPDATE naming a missing column would fail the
        ' whole batch before the IF could skip it.
        Dim update As String = "EXEC(N'UPDATE dbo." & table & " SET DocumentClassification=" & value & " WHERE " & keyColumn & "=" & keyValue.ToString(CultureInfo.InvariantCulture) & "');"
        ' A classified level must not vanish silently, so a missing column raises an error. Level
        ' 0 only skips the write.
        If level > 0 Then
            Return check & "THROW 51000,N'VELRATO_CLASSIFICATION_COLUMN_MISSING',1; " & update
        End If
        Return "IF COL_LENGTH(N'dbo." & table & "',N'DocumentClassification') IS NOT NULL " & update
    End Function

    ''' <summary>
    ''' Raises the journal row (QaidID &gt; 0) of one header to the header's level when the
    ''' header's level is higher; the journal row is never lowered.
    ''' </summary>
    Friend Shared Function RaiseJournalSql(ByVal table As String, ByVal keyColumn As String, ByVal keyValue As Long) As String
        Return "IF COL_LENGTH(N'dbo." & table & "',N'DocumentClassification') IS NOT NULL AND COL_LENGTH(N'dbo.TblQaidNo',N'DocumentClassification') IS NOT NULL " &
               "EXEC(N'UPDATE q SET DocumentClassification=h.DocumentClassification " &
               "FROM dbo.TblQaidNo q JOIN dbo." & table & " h ON h.QaidID=q.QaidID " &
               "WHERE h." & keyColumn & "=" & keyValue.ToString(CultureInfo.InvariantCulture) & " AND h.QaidID>0 " &
               "AND ISNULL(h.DocumentClassification,0)>ISNULL(q.DocumentClassification,0)');"
    End Function

    ''' <summary>
    ''' Raises one journal row to the given level. A level of 0 or below moves nothing; the
    ''' column is never lowered.
    ''' </summary>
    Friend Shared Function JournalLevelSql(ByVal journalId As Long, ByVal level As Integer) As String
        ' This covers both the sentinel and 0, since raising a row to 0 could never change it.
        If level <= 0 Then Return ""
        Return "IF COL_LENGTH(N'dbo.TblQaidNo',N'DocumentClassification') IS NULL THROW 51000,N'VELRATO_CLASSIFICATION_COLUMN_MISSING',1; " &
               "EXEC(N'UPDATE dbo.TblQaidNo SET DocumentClassification=" & CInt(SilaDocumentClassification.Parse(level)).ToString(CultureInfo.InvariantCulture) & " WHERE QaidID=" & journalId.ToString(CultureInfo.InvariantCulture) & " " &
               "AND ISNULL(DocumentClassification,0)<" & CInt(SilaDocumentClassification.Parse(level)).ToString(CultureInfo.InvariantCulture) & "');"
    End Function

    ''' <summary>
    ''' The read of a document's own level: Normal whenever the key, the row or its
    ''' classification column is absent.
    ''' </summary>
    Friend Shared Function ReadLevel(ByVal table As String, ByVal keyColumn As String, ByVal keyValue As Long) As SilaDocumentClassificationLevel
        ' A key of 0 or below is an unsaved document, so there is no row to read.
        If keyValue <= 0 Then Return SilaDocumentClassificationLevel.Normal
        ' The column is checked first because a SELECT naming a missing column would fail rather
        ' than return nothing.
        If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo." & table & "',N'U') AND name=N'DocumentClassification'") Then _
            Return SilaDocumentClassificationLevel.Normal
        Dim raw As String = Convert.ToString(TelvaBexModule.OBJ.GetValue("SELECT TOP(1) ISNULL(DocumentClassification,0) AS Level FROM dbo." & table & " WHERE " & keyColumn & "=" & keyValue.ToString(CultureInfo.InvariantCulture), "Level"), CultureInfo.InvariantCulture)
        ' An empty result means no row was found, which reads as 0.
        Return SilaDocumentClassification.Parse(If(String.IsNullOrWhiteSpace(raw), "0", raw))
    End Function

End Class
