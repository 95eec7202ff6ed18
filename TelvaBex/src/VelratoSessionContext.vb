' Holds one shared snapshot of the session's server, database, user, group, product and branch,
' plus a generation number. CacheKey turns the snapshot into a string, which RefreshAsync compares
' to tell sessions apart. Current captures the snapshot lazily, Refresh replaces it under a higher
' generation, and Clear drops it. All three lock SyncRoot, so capture and generation changes never
' interleave.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class VelratoSessionContext
    Private Shared _current As VelratoSessionContext
    ''' <summary>
    ''' Raised by every Refresh and Clear and never lowered, so each recapture carries a generation
    ''' that no earlier snapshot had.
    ''' </summary>
    Private Shared _lastGeneration As Long
    Private Shared ReadOnly SyncRoot As New Object

    Public Property ServerName As String = String.Empty
    Public Property DatabaseName As String = String.Empty
    Public Property UserNumber As Long = -1
    Public Property GroupNumber As Long = -1
    Public Property ProductName As String = String.Empty
    Public Property BranchNumber As Long
    Public Property Generation As Long

    ''' <summary>
    ''' Joins all seven fields with pipes, formatting numbers in the invariant culture, for example
    ''' "srv|db|7|2|Name|1|5"; a change to any field, including Generation, changes the key.
    ''' </summary>
    Public ReadOnly Property CacheKey As String
        Get
            Return String.Join("|",
                               ServerName,
                               DatabaseName,
                               UserNumber.ToString(CultureInfo.InvariantCulture),
                               GroupNumber.ToString(CultureInfo.InvariantCulture),
                               ProductName,
                               BranchNumber.ToString(CultureInfo.InvariantCulture),
                               Generation.ToString(CultureInfo.InvariantCulture))
        End Get
    End Property

    Public Shared ReadOnly Property Current As VelratoSessionContext
        Get
            SyncLock SyncRoot
                If _current Is Nothing Then
                    ' Reuses _lastGeneration unchanged, so the first Current after Clear gets the
                    ' bumped generation.
                    _current = CaptureCurrent(_lastGeneration)
                End If
                Return _current
            End SyncLock
        End Get
    End Property

    Public Shared Function Refresh(Optional generation As Long = 0) As VelratoSessionContext
        SyncLock SyncRoot
            ' Takes the larger of one past the last generation and the requested value: with last
            ' 4, argument 0 gives 5 and argument 10 gives 10.
            _lastGeneration = Math.Max(_lastGeneration + 1, generation)
            _current = CaptureCurrent(_lastGeneration)
            Return _current
        End SyncLock
    End Function

    Public Shared Sub Clear()
        SyncLock SyncRoot
            _lastGeneration += 1
            _current = Nothing
        End SyncLock
    End Sub

    Private Shared Function CaptureCurrent(generation As Long) As VelratoSessionContext
        Dim context As New VelratoSessionContext() With {
            .Generation = generation,
            .ProductName = CStr(If(TelvaBexModule.SystemTypeName, String.Empty)),
            .UserNumber = CurrentUserNumber(),
            .GroupNumber = CurrentGroupNumber(),
            .BranchNumber = SilaExecutionUserContext.Current.CurrentBranchID
        }
        Try
            ' With no OBJ or connection, server and database stay empty; the module values below
            ' are used only when reading the connection string throws.
            If TelvaBexModule.OBJ IsNot Nothing AndAlso TelvaBexModule.OBJ.SQLconn IsNot Nothing Then
                Dim connection As New SqlConnectionStringBuilder(TelvaBexModule.OBJ.SQLconn.ConnectionString)
                context.ServerName = connection.DataSource
                context.DatabaseName = connection.InitialCatalog
            End If
        Catch
            context.ServerName = CStr(If(TelvaBexModule.ServerName, String.Empty))
            context.DatabaseName = CStr(If(TelvaBexModule.DataBaseName, String.Empty))
        End Try
        Return context
    End Function

    Private Shared Function CurrentUserNumber() As Long
        Dim parsed As Long
        ' A missing or non-numeric user gives -1, the same as the property default.
        Return If(Long.TryParse(Convert.ToString(TelvaBexModule.User, CultureInfo.InvariantCulture), parsed), parsed, -1)
    End Function

    Private Shared Function CurrentGroupNumber() As Long
        Try
            If TelvaBexModule.UserDr Is Nothing OrElse TelvaBexModule.UserDr.Table Is Nothing Then Return -1
            ' The first column that exists with a non-null value wins; a failed conversion or no
            ' match gives -1.
            For Each columnName In {"GroupNo", "GroupID", "GroupId"}
                If TelvaBexModule.UserDr.Table.Columns.Contains(columnName) AndAlso TelvaBexModule.UserDr(columnName) IsNot DBNull.Value Then
                    Return Convert.ToInt64(TelvaBexModule.UserDr(columnName), CultureInfo.InvariantCulture)
                End If
            Next
        Catch
        End Try
        Return -1
    End Function
End Class
