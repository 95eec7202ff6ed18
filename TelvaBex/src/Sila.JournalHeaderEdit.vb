' Captures an edit to one journal header row by comparing a fixed set of editable fields between
' an opening and a proposed snapshot, and keeps a copy of the stored row as the expected state.
' Before writing, a caller can use Matches to confirm the stored row has not moved since capture,
' then AddAssignments to add typed parameters and a SET fragment for the changed fields to its
' command. After the write, MatchesCommitted checks that the reread row equals the old row with
' the captured changes applied, skipping audit and status columns. BranchID is compared only
' through CaptureForPosting.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Friend NotInheritable Class SilaJournalHeaderEdit
    ''' <summary>
    ''' Fields compared for changes; a name the stored table lacks is skipped without error.
    ''' </summary>
    Private Shared ReadOnly Editable As String() = {
        "DocumentNo", "DocumentDate", "QaidNote", "SaveDate", "SaveTime",
        "IsQaidFirst", "IsQaidLast", "ShiftID", "ReminderDate",
        "ReminderNote", "ReminderTime"}

    Private ReadOnly Expected As DataTable
    ''' <summary>
    ''' Maps each changed field to its proposed value, with ordinal keys; fields whose opening and
    ''' proposed values are equal are never added.
    ''' </summary>
    Private ReadOnly Changes As Dictionary(Of String, Object)
    ''' <summary>
    ''' This public path never records a BranchID change.
    ''' </summary>
    Friend Sub New(stored As DataTable, opening As DataTable, proposed As DataTable)
        Me.New(stored, opening, proposed, False)
    End Sub

    Friend Shared Function CaptureForPosting(stored As DataTable,
        opening As DataTable, proposed As DataTable) As SilaJournalHeaderEdit
        Return New SilaJournalHeaderEdit(stored, opening, proposed, True)
    End Function

    Private Sub New(stored As DataTable, opening As DataTable,
        proposed As DataTable, includeBranch As Boolean)
        Changes = New Dictionary(Of String, Object)(StringComparer.Ordinal)
        ' Each of the three tables must hold exactly one row, or construction fails before any
        ' state is set.
        If stored Is Nothing OrElse opening Is Nothing OrElse proposed Is Nothing OrElse
         stored.Rows.Count <> 1 OrElse opening.Rows.Count <> 1 OrElse
         proposed.Rows.Count <> 1 Then
            Throw New ArgumentException("One saved header is required.")
        End If
        ' The copy keeps the expected snapshot independent of later edits to the caller's table.
        Expected = stored.Copy()
        Dim fields As New List(Of String)(Editable)
        If includeBranch Then
            fields.Add("BranchID")
        End If
        For Each name As String In fields
            If stored.Columns.Contains(name) Then
                ' A field present in stored must also exist in both snapshots, or the capture is
                ' rejected as incomplete.
                If Not opening.Columns.Contains(name) OrElse
                 Not proposed.Columns.Contains(name) Then
                    Throw New ArgumentException("Incomplete control snapshot.")
                End If
                ' The diff is opening against proposed, not stored against proposed; byte arrays
                ' are cloned so later changes to the proposed table cannot alter the captured
                ' value.
                If Not EqualValue(opening.Rows(0)(name), proposed.Rows(0)(name)) Then
                    Changes.Add(name, CopyValue(proposed.Rows(0)(name)))
                End If
            End If
        Next
    End Sub

    Friend ReadOnly Property HasChanges As Boolean
        Get
            Return Changes.Count > 0
        End Get
    End Property

    Friend ReadOnly Property HasBranchChange As Boolean
        Get
            Return Changes.ContainsKey("BranchID")
        End Get
    End Property

    ''' <summary>
    ''' Returns False when BranchID is unchanged; a change to DBNull returns True with 0.
    ''' </summary>
    Friend Function TryGetBranchTarget(ByRef value As Long) As Boolean
        Return Changes.ContainsKey("BranchID") AndAlso
            TryBranchValue(Changes("BranchID"), value)
    End Function

    ''' <summary>
    ''' Null or DBNull counts as valid and yields 0. Otherwise the invariant text must parse as a
    ''' whole number of zero or more: "42" gives 42, while "-3" and "4.5" return False.
    ''' </summary>
    Friend Shared Function TryBranchValue(input As Object,
        ByRef value As Long) As Boolean
        value = 0L
        If input Is Nothing OrElse input Is DBNull.Value Then
            Return True
        End If
        Return Long.TryParse(Convert.ToString(
            input, CultureInfo.InvariantCulture),
            NumberStyles.Integer,
            CultureInfo.InvariantCulture, value) AndAlso value >= 0L
    End Function

    Friend Function Matches(actual As DataTable) As Boolean
        Return SameSnapshot(Expected, actual)
    End Function

    ''' <summary>
    ''' True only when both tables hold one row and have the same column names (ignoring
    ''' __SilaJournalType) with equal values; the second loop catches extra columns on the right
    ''' side.
    ''' </summary>
    Friend Shared Function SameSnapshot(left As DataTable,
        right As DataTable) As Boolean
        If left Is Nothing OrElse right Is Nothing OrElse
         left.Rows.Count <> 1 OrElse right.Rows.Count <> 1 Then
            Return False
        End If
        For Each column As DataColumn In left.Columns
            If column.ColumnName = "__SilaJournalType" Then
                Continue For
            End If
            If Not right.Columns.Contains(column.ColumnName) OrElse
                 Not EqualValue(left.Rows(0)(column),
                                right.Rows(0)(column.ColumnName)) Then
                Return False
            End If
        Next
        For Each column As DataColumn In right.Columns
            If column.ColumnName = "__SilaJournalType" Then
                Continue For
            End If
            If Not left.Columns.Contains(column.ColumnName) Then
                Return False
            End If
        Next
        Return True
    End Function
    Private Shared Function CopyValue(value As Object) As Object
        If TypeOf value Is Byte() Then
            Return DirectCast(value, Byte()).Clone()
        End If
        Return value
    End Function

    ''' <summary>
    ''' Null and DBNull count as the same value, and byte arrays are compared by content.
    ''' Object.Equals needs the same boxed type, so Integer 5 and Long 5 compare unequal.
    ''' </summary>
    Private Shared Function EqualValue(left As Object, right As Object) As Boolean
        If left Is Nothing OrElse left Is DBNull.Value Then
            Return right Is Nothing OrElse right Is DBNull.Value
        End If
        If right Is Nothing OrElse right Is DBNull.Value Then
            Return False
        End If
        If TypeOf left Is Byte() AndAlso TypeOf right Is Byte() Then
            Return DirectCast(left, Byte()).SequenceEqual(DirectCast(right, Byte()))
        End If
        Return Object.Equals(left, right)
    End Function

    Friend Function AddAssignments(command As SqlCommand) As String
        Dim setSql As New StringBuilder()
        For Each item As KeyValuePair(Of String, Object) In Changes
            ' The suffix is the current parameter count, so with three existing parameters the
            ' names run @header3, @header4 and so on.
            Dim parameterName As String = "@header" & command.Parameters.Count.ToString(
                CultureInfo.InvariantCulture)
            ' The SQL type comes from the stored column's type. Any other type, such as Boolean,
            ' throws, and parameters added earlier in the loop stay on the command.
            Dim fieldType As Type = Expected.Columns(item.Key).DataType
            Dim parameter As SqlParameter
            If fieldType Is GetType(String) Then
                parameter = command.Parameters.Add(parameterName, SqlDbType.NVarChar, -1)
            ElseIf fieldType Is GetType(DateTime) Then
                parameter = command.Parameters.Add(parameterName, SqlDbType.DateTime2)
                parameter.Scale = 7
            ElseIf fieldType Is GetType(TimeSpan) Then
                parameter = command.Parameters.Add(parameterName, SqlDbType.Time)
                parameter.Scale = 7
            ElseIf fieldType Is GetType(Long) Then
                parameter = command.Parameters.Add(parameterName, SqlDbType.BigInt)
            ElseIf fieldType Is GetType(Integer) Then
                parameter = command.Parameters.Add(parameterName, SqlDbType.Int)
            Else
                Throw New InvalidOperationException("Unsupported native header field type.")
            End If
            ' A captured Nothing is sent as DBNull.
            parameter.Value = If(item.Value, DBNull.Value)
            setSql.Append("[").Append(item.Key).Append("]=").Append(parameterName).Append(",")
        Next
        Return setSql.ToString()
    End Function

    ''' <summary>
    ''' With edits set to Nothing, the row must be unchanged apart from the skipped columns. Columns
    ''' found only in after are not checked.
    ''' </summary>
    Friend Shared Function MatchesCommitted(before As DataTable, after As DataTable,
        edits As SilaJournalHeaderEdit) As Boolean
        If before Is Nothing OrElse after Is Nothing OrElse
         before.Rows.Count <> 1 OrElse after.Rows.Count <> 1 Then
            Return False
        End If
        For Each column As DataColumn In before.Columns
            Dim name As String = column.ColumnName
            ' These columns can change as part of the write itself, so they are excluded from the
            ' comparison.
            If name = "Del" OrElse name = "DocumentWait" OrElse
             name = "EditUser" OrElse name = "EditDate" OrElse
             name = "EditTime" OrElse name = "DeleteUser" OrElse
             name = "DeleteDate" OrElse name = "DeleteTime" Then
                Continue For
            End If
            Dim expectedValue As Object = before.Rows(0)(column)
            ' A captured change replaces the old value as the one expected after the commit.
            If edits IsNot Nothing AndAlso edits.Changes.ContainsKey(name) Then
                expectedValue = edits.Changes(name)
            End If
            If Not after.Columns.Contains(name) OrElse
             Not EqualValue(expectedValue, after.Rows(0)(name)) Then
                Return False
            End If
        Next
        Return True
    End Function
End Class
