' Keeps a single shared SQL Server connection and answers licence questions against an
' ActivationCodes table, looking rows up by activation code and application name, and sometimes by
' machine serial. Openserver must run first because every query helper reads the shared
' OnlineServerConn, reopening it when closed but never creating it. The lookup methods send
' parameterised queries through SqlRunParams and turn missing rows, null columns or errors into
' False, "NONE" or Nothing, so callers get a plain answer rather than an exception. It also
' formats time spans, checks for system event-log entries dated after today, and pings a host to
' test connectivity.
Imports System.Data.SqlClient
Imports System.Management
Imports SKGL

Public Class Sec_Ref


    ''' <summary>
    ''' Assigned only by Openserver; every other database method uses this one connection object.
    ''' </summary>
    Public Shared OnlineServerConn As SqlConnection
    ''' <summary>
    ''' generate and validate are built from this same configuration instance, so both work against
    ''' one shared setup.
    ''' </summary>
    Public Shared skc As New SerialKeyConfiguration
    Public Shared generate As New Generate(skc)
    Public Shared validate As New Validate(skc)
    ''' <summary>
    ''' Each of these two holds its own configuration instance, separate from skc.
    ''' </summary>
    Public Shared password_ As BaseConfiguration = New SerialKeyConfiguration
    Public Shared custserial_ As BaseConfiguration = New SerialKeyConfiguration

    Public Shared onlineCheckIsBusy As Boolean = False

    ''' <summary>
    ''' Builds text such as "1 days, 2 hours, 5 seconds" by taking the largest unit first and
    ''' subtracting it before the next, so each later test sees only the remainder.
    ''' </summary>
    Public Shared Function FormatTimeSpan(ByVal time_span As System.TimeSpan,
    Optional ByVal whole_seconds As Boolean = True) As String

        Dim result As String = ""

        If time_span.Days > 0 Then
            ' Each part is prefixed with ", " and the first two characters are cut at the end, so
            ' no separator needs special handling.
            result &= ", " & time_span.Days.ToString() & " days"
            time_span = time_span.Subtract(
                New TimeSpan(time_span.Days, 0, 0, 0))
        End If

        If time_span.Hours > 0 Then
            result &= ", " & time_span.Hours.ToString() & " hours"
            time_span = time_span.Subtract(
                New TimeSpan(0, time_span.Hours, 0, 0))
        End If

        If time_span.Minutes > 0 Then
            result &= ", " & time_span.Minutes.ToString() & " minutes"
            time_span = time_span.Subtract(
                New TimeSpan(0, 0, time_span.Minutes, 0))
        End If

        ' With whole_seconds False the remaining TotalSeconds keeps its fraction, e.g. 65.5
        ' seconds gives "1 minutes, 5.5 seconds"; zero seconds are still written in that mode.
        If whole_seconds Then
            If time_span.Seconds > 0 Then
                result &= ", " & time_span.Seconds.ToString() &
                " seconds"
            End If
        Else
            result &= ", " & time_span.TotalSeconds.ToString() &
            " seconds"
        End If

        ' A zero span with whole_seconds True adds nothing, so an empty string is returned.
        If result.Length > 0 Then result = result.Substring(2)
        Return result

    End Function

    ''' <summary>
    ''' Returns True when any System event-log entry carries a date later than today's date, e.g. an
    ''' entry written two days after the current clock date, which points to the clock having been
    ''' moved back.
    ''' </summary>
    Public Shared Function DetectedLogTimeChange() As Boolean

        DetectedLogTimeChange = False

        Dim objEveLog As New EventLog("System", ".", "EventLog")

        For Each objEveLogEnt As EventLogEntry In objEveLog.Entries
            Dim ObjEntryDate As DateTime = objEveLogEnt.TimeWritten.Date
            ' Compares dates only, so entries written earlier today or later the same day never
            ' trigger.
            If (DateTime.Compare(DateTime.Now.Date, ObjEntryDate.Date) < 0) Then
                DetectedLogTimeChange = True
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Replaces the shared connection on every call and opens it; on failure it optionally shows
    ''' the error and closes the connection object, leaving it assigned but closed.
    ''' </summary>
    Public Shared Function Openserver(ConnectionString As String, Optional showMessage As Boolean = False) As Boolean

        Try
            OnlineServerConn = New SqlConnection(ConnectionString)
            OnlineServerConn.Open()
            Return True
        Catch ex As Exception
            If showMessage Then
                MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            If OnlineServerConn IsNot Nothing Then OnlineServerConn.Close()
            Return False
        End Try

    End Function

    Public Shared Function SqlRun(SQL As String) As DataTable

        Try
            ' Reopens a connection that was closed after an earlier use; any failure is passed
            ' straight to the caller.
            If OnlineServerConn.State = ConnectionState.Closed Then OnlineServerConn.Open()

            Dim Dt As New DataTable
            Dim SqlDA As New SqlClient.SqlDataAdapter(SQL, OnlineServerConn)
            SqlDA.Fill(Dt)
            Return Dt

        Catch ex As Exception
            Throw

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Null parameter values are sent as an empty string. No exception is caught here, so the
    ''' callers' own Try blocks decide what a failure returns.
    ''' </summary>
    Private Shared Function SqlRunParams(SQL As String, ParamDic As Dictionary(Of String, Object)) As DataTable

        If OnlineServerConn.State = ConnectionState.Closed Then OnlineServerConn.Open()

        Dim Dt As New DataTable
        Using Cmd As New SqlClient.SqlCommand(SQL, OnlineServerConn)
            For Each Pair As KeyValuePair(Of String, Object) In ParamDic
                Cmd.Parameters.AddWithValue(Pair.Key, If(Pair.Value, CObj(String.Empty)))
            Next
            Dim SqlDA As New SqlClient.SqlDataAdapter(Cmd)
            SqlDA.Fill(Dt)
        End Using
        Return Dt

    End Function

    ''' <summary>
    ''' Runs one command inside a transaction and returns True only after a commit. A SqlException
    ''' rolls back and returns False, with an optional message box; any other exception rolls back
    ''' and is rethrown only when ShowError is True, otherwise False is returned.
    ''' </summary>
    Public Shared Function SQLExecuteNonQuery(SQLCommand As String, Optional Param As SqlClient.SqlParameter() = Nothing, Optional ParamDic As Dictionary(Of String, Object) = Nothing, Optional ShowError As Boolean = True) As Boolean

        Dim Success As Boolean = False

        If OnlineServerConn.State = ConnectionState.Closed Then OnlineServerConn.Open()

        Using Trs As SqlTransaction = OnlineServerConn.BeginTransaction
            Try
                Using Cmd As New SqlClient.SqlCommand(SQLCommand, OnlineServerConn, Trs)
                    If Param IsNot Nothing Then Cmd.Parameters.AddRange(Param)

                    If ParamDic IsNot Nothing Then
                        For Each Pair As KeyValuePair(Of String, Object) In ParamDic
                            ' Unlike SqlRunParams, null values in ParamDic are added as they are.
                            Cmd.Parameters.AddWithValue(Pair.Key, Pair.Value)
                        Next
                    End If

                    Cmd.ExecuteNonQuery()
                    Trs.Commit()
                    Success = True
                End Using

            Catch ex As SqlException
                Trs.Rollback()
                If ShowError Then
                    MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            Catch ex As Exception
                Trs.Rollback()
                If ShowError Then Throw ex

            Finally

            End Try
        End Using

        Return Success

    End Function

    ''' <summary>
    ''' Returns the next free number as text: one more than the column's maximum, or "1" when the
    ''' table is empty. Table and field names go into the query text directly, so they must be plain
    ''' identifiers. On a SqlException the message is shown and Nothing is returned.
    ''' </summary>
    Public Shared Function GetMaxID(TableName As String, Field As String) As String

        Dim MaxID As String = Nothing

        Try

            If OnlineServerConn.State = ConnectionState.Closed Then OnlineServerConn.Open()
            Dim Cmd As New SqlClient.SqlCommand(String.Format("SELECT ISNULL(MAX({0}),0)+1 FROM {1}", Field, TableName), OnlineServerConn)
            MaxID = Cmd.ExecuteScalar().ToString

        Catch ex As SqlException
            MessageBox.Show(ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Catch ex As Exception
            Throw ex

        Finally

        End Try

        Return MaxID

    End Function

    Public Shared Function CheckInternet() As Boolean

        Try
            Using ping As New Net.NetworkInformation.Ping
                Dim pingReply As Net.NetworkInformation.PingReply = ping.Send(If(Configuration.ConfigurationManager.AppSettings("InternetCheckHost"), "8.8.8.8"), 3000)
                Return (pingReply.Status = Net.NetworkInformation.IPStatus.Success)
            End Using
        Catch
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Matches on machine serial, code and application together and returns the whole result, or
    ''' Nothing when there is no match or the query fails, so callers must test for Nothing.
    ''' </summary>
    Public Shared Function Get_ActivationStatus_and_ActivationModule(machineSerial As String, key As String, App_Name As String) As DataTable

        Try


            Dim sqlTable As DataTable = Sec_Ref.SqlRunParams("SELECT * FROM ActivationCodes AS ak WHERE User_Serial=@User_Serial AND ActivationCode=@key AND App_Name=@App_Name",
                New Dictionary(Of String, Object) From {{"@User_Serial", machineSerial}, {"@key", key}, {"@App_Name", App_Name}})

            If sqlTable.Rows.Count = 0 Then
                Return Nothing
            End If

            Return sqlTable

        Catch ex As Exception

            Return Nothing

        End Try

    End Function

    Public Shared Sub upDatePermissionStatus(machineSerial As String, key As String, App_Name As String, newPermissionUpdated As Boolean)

        ' Stores the flag as 1 or 0. This runs through SqlRunParams with no Try, so database
        ' errors reach the caller.
        Sec_Ref.SqlRunParams("UPDATE ActivationCodes SET PermissionUpdated=@PermissionUpdated WHERE User_Serial=@User_Serial AND ActivationCode=@key AND App_Name=@App_Name",
            New Dictionary(Of String, Object) From {{"@PermissionUpdated", If(newPermissionUpdated, 1, 0)}, {"@User_Serial", machineSerial}, {"@key", key}, {"@App_Name", App_Name}})

    End Sub
    ''' <summary>
    ''' Reads PermissionUpdated from the first matching row; with no match the function ends without
    ''' Return and so yields the default False. Errors are not caught here.
    ''' </summary>
    Public Shared Function Get_ActivationModule_UpdateStatus(machineSerial As String, key As String, App_Name As String) As Boolean

        Dim sqlTable As DataTable = Sec_Ref.SqlRunParams("SELECT * FROM ActivationCodes AS ak WHERE User_Serial=@User_Serial and ActivationCode=@key and App_Name=@App_Name",
            New Dictionary(Of String, Object) From {{"@User_Serial", machineSerial}, {"@key", key}, {"@App_Name", App_Name}})

        If sqlTable.Rows.Count > 0 Then
            Return CBool(sqlTable.Rows(0)("PermissionUpdated"))
        End If

    End Function
    ''' <summary>
    ''' Returns the ActivationModule text, or "NONE" when no row matches, the column is null or the
    ''' query fails.
    ''' </summary>
    Public Shared Function Get_ActivationModule(machineSerial As String, key As String, App_Name As String) As String

        Try


            Dim sqlTable As DataTable = Sec_Ref.SqlRunParams("SELECT * FROM ActivationCodes AS ak WHERE User_Serial=@User_Serial AND ActivationCode=@key AND App_Name=@App_Name",
                New Dictionary(Of String, Object) From {{"@User_Serial", machineSerial}, {"@key", key}, {"@App_Name", App_Name}})

            If sqlTable.Rows.Count = 0 Then
                Return "NONE"
            End If

            If IsDBNull(sqlTable.Rows(0)("ActivationModule")) Then
                Return "NONE"
            End If

            Return sqlTable.Rows(0)("ActivationModule").ToString()

        Catch ex As Exception

            Return "NONE"

        End Try

    End Function
    ''' <summary>
    ''' Looks at the code and application only, not the machine, and reports whether the first
    ''' matching row has Activation_Status set; a null status counts as False.
    ''' </summary>
    Public Shared Function Check_IS_Key_Available(key As String, App_Name As String) As Boolean
        Try
            Dim sqlTable As DataTable = Sec_Ref.SqlRunParams("SELECT * FROM ActivationCodes AS ak WHERE ActivationCode=@key and App_Name=@App_Name",
                New Dictionary(Of String, Object) From {{"@key", key}, {"@App_Name", App_Name}})

            If sqlTable.Rows.Count = 0 Then
                Return False
            End If

            Dim Activation_Status As Boolean = If(IsDBNull(sqlTable.Rows(0)("Activation_Status")), False, Convert.ToBoolean(sqlTable.Rows(0)("Activation_Status")))

            Return Activation_Status
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Requires both an active status and a stored User_Serial equal to PCSerial. A null stored
    ''' serial is compared as an empty string, and only the first row for the code and application
    ''' is checked.
    ''' </summary>
    Public Shared Function Check_Activation_Status(key As String, PCSerial As String, App_Name As String) As Boolean
        Try
            Dim sqlTable As DataTable = Sec_Ref.SqlRunParams("SELECT * FROM ActivationCodes AS ak WHERE ActivationCode=@key and App_Name=@App_Name",
                New Dictionary(Of String, Object) From {{"@key", key}, {"@App_Name", App_Name}})

            If sqlTable.Rows.Count = 0 Then
                Return False
            End If

            Dim Activation_Status As Boolean = If(IsDBNull(sqlTable.Rows(0)("Activation_Status")), False, Convert.ToBoolean(sqlTable.Rows(0)("Activation_Status")))

            Dim _PCSerial As String = If(IsDBNull(sqlTable.Rows(0)("User_Serial")), "", sqlTable.Rows(0)("User_Serial").ToString)

            Return Activation_Status AndAlso _PCSerial = PCSerial

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same rule as Check_Activation_Status, but tests the LIC_FLG column instead of
    ''' Activation_Status.
    ''' </summary>
    Public Shared Function Check_Lic_Flg(key As String, PCSerial As String, App_Name As String) As Boolean
        Try
            Dim sqlTable As DataTable = Sec_Ref.SqlRunParams("SELECT * FROM ActivationCodes AS ak WHERE ActivationCode=@key and App_Name=@App_Name",
                New Dictionary(Of String, Object) From {{"@key", key}, {"@App_Name", App_Name}})

            If sqlTable.Rows.Count = 0 Then
                Return False
            End If

            Dim LIC_FLG As Boolean = If(IsDBNull(sqlTable.Rows(0)("LIC_FLG")), False, Convert.ToBoolean(sqlTable.Rows(0)("LIC_FLG")))

            Dim _PCSerial As String = If(IsDBNull(sqlTable.Rows(0)("User_Serial")), "", sqlTable.Rows(0)("User_Serial").ToString)

            Return LIC_FLG AndAlso _PCSerial = PCSerial

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' True only when the first matching row has both flags set and its serial equals PCSerial; any
    ''' missing row, null flag or error gives False.
    ''' </summary>
    Public Shared Function Check_ActivationStatus_and_LicFlag(key As String, PCSerial As String, App_Name As String) As Boolean
        Try
            Dim sqlTable As DataTable = Sec_Ref.SqlRunParams("SELECT * FROM ActivationCodes AS ak WHERE ActivationCode=@key and App_Name=@App_Name",
                New Dictionary(Of String, Object) From {{"@key", key}, {"@App_Name", App_Name}})

            If sqlTable.Rows.Count = 0 Then
                Return False
            End If

            Dim Activation_Status As Boolean = If(IsDBNull(sqlTable.Rows(0)("Activation_Status")), False, Convert.ToBoolean(sqlTable.Rows(0)("Activation_Status")))
            Dim LIC_FLG As Boolean = If(IsDBNull(sqlTable.Rows(0)("LIC_FLG")), False, Convert.ToBoolean(sqlTable.Rows(0)("LIC_FLG")))

            Dim _PCSerial As String = If(IsDBNull(sqlTable.Rows(0)("User_Serial")), "", sqlTable.Rows(0)("User_Serial").ToString)

            Return Activation_Status AndAlso LIC_FLG AndAlso _PCSerial = PCSerial

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reports only whether the code exists for this application, whatever its flags or machine
    ''' serial.
    ''' </summary>
    Public Shared Function CheckIfKey_IS_IN_List(key As String, App_Name As String) As Boolean
        Try
            Dim sqlTable As DataTable = Sec_Ref.SqlRunParams("SELECT * FROM ActivationCodes AS ak WHERE ActivationCode=@key and App_Name=@App_Name",
                New Dictionary(Of String, Object) From {{"@key", key}, {"@App_Name", App_Name}})

            If sqlTable.Rows.Count = 0 Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Binds the code to a machine by overwriting User_Serial on every row with this code and
    ''' application; errors are passed to the caller.
    ''' </summary>
    Public Shared Sub Update_MachineSerial(key As String, App_Name As String, machineSerial As String)

        Sec_Ref.SqlRunParams("UPDATE ActivationCodes SET User_Serial=@User_Serial WHERE ActivationCode=@key AND App_Name=@App_Name",
            New Dictionary(Of String, Object) From {{"@User_Serial", machineSerial}, {"@key", key}, {"@App_Name", App_Name}})

    End Sub

End Class
