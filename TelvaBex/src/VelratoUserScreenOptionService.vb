''' <summary>
''' Stores option values per user and per screen in TblUserScreenOption, keyed by user number,
''' screen key and option key. Load returns all live options for a screen, and Save upserts one
''' option. Each opens its own connection and first checks that the table exists. When the table is
''' missing, Load returns Nothing and Save returns False.
''' </summary>
Public NotInheritable Class VelratoUserScreenOptionService

    Public Const QaidScreenKey As String = "FrmQaidMaly"
    Public Const QaidVisibleColumnsKey As String = "QuickGrid.OptionalColumns"
    Public Const ColumnsValuePrefix As String = "v1:"

    Private Const LoadSql As String =
        "IF OBJECT_ID(N'dbo.TblUserScreenOption',N'U') IS NOT NULL " &
        "SELECT OptionKey,ISNULL(OptionValue,N'') OptionValue " &
        "FROM dbo.TblUserScreenOption " &
        "WHERE UserNo=@user AND ScreenKey=@screen AND Del=0"

    ''' <summary>
    ''' Updates first and inserts only when no row matched, reviving a soft-deleted row by resetting
    ''' Del to 0. The final SELECT 1 or 0 tells the caller whether the table existed.
    ''' </summary>
    Private Const SaveSql As String =
        "IF OBJECT_ID(N'dbo.TblUserScreenOption',N'U') IS NOT NULL " &
        "BEGIN " &
        "UPDATE dbo.TblUserScreenOption " &
        "SET OptionValue=@value,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) " &
        "WHERE UserNo=@user AND ScreenKey=@screen AND OptionKey=@key; " &
        "IF @@ROWCOUNT=0 " &
        "INSERT dbo.TblUserScreenOption(UserNo,ScreenKey,OptionKey,OptionValue,SaveUser,SaveDate,SaveTime,Del) " &
        "VALUES(@user,@screen,@key,@value,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); " &
        "SELECT 1; " &
        "END ELSE SELECT 0;"

    Private Sub New()
    End Sub

    Public Shared Function Load(connectionString As String, userNo As Long, screenKey As String) As Dictionary(Of String, String)
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlClient.SqlCommand(LoadSql, conn)
                cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                cmd.Parameters.Add("@screen", SqlDbType.NVarChar, 100).Value = (If(screenKey, "")).Trim
                Using reader = cmd.ExecuteReader()
                    ' When the table is missing, the batch returns no result set, so FieldCount is
                    ' 0. Returning Nothing distinguishes this case from an empty dictionary.
                    If reader.FieldCount = 0 Then Return Nothing
                    Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    While reader.Read()
                        ' Keys are trimmed and compared case-insensitively, so a later duplicate
                        ' overwrites an earlier one.
                        values(Convert.ToString(reader("OptionKey"), System.Globalization.CultureInfo.InvariantCulture).Trim()) = Convert.ToString(reader("OptionValue"), System.Globalization.CultureInfo.InvariantCulture)
                    End While
                    Return values
                End Using
            End Using
        End Using
    End Function

    Public Shared Function Save(connectionString As String, userNo As Long, screenKey As String, optionKey As String, value As String) As Boolean
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlClient.SqlCommand(SaveSql, conn)
                cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                cmd.Parameters.Add("@screen", SqlDbType.NVarChar, 100).Value = (If(screenKey, "")).Trim
                cmd.Parameters.Add("@key", SqlDbType.NVarChar, 100).Value = (If(optionKey, "")).Trim
                ' Unlike the keys, the value is not trimmed, and the parameter is sized to 400
                ' characters.
                cmd.Parameters.Add("@value", SqlDbType.NVarChar, 400).Value = If(value, "")
                Dim done = cmd.ExecuteScalar()
                Return done IsNot Nothing AndAlso done IsNot DBNull.Value AndAlso Convert.ToInt32(done, System.Globalization.CultureInfo.InvariantCulture) = 1
            End Using
        End Using
    End Function

End Class
