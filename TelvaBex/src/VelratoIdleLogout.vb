''' <summary>
''' Decides whether the user should be logged out for idleness by comparing the IdleLogoutMinutes
''' value of their row with the milliseconds since the last input, taken from GetLastInputInfo or
''' from IdleMillisecondsProvider when that is set.
''' </summary>
Public Module VelratoIdleLogout
    Friend Property IdleMillisecondsProvider As Func(Of Long) = Nothing
    Public Const IdleLogoutColumn As String = "IdleLogoutMinutes"

    Private Structure LastInput
        Public Size As UInteger
        Public Tick As UInteger
    End Structure

    <System.Runtime.InteropServices.DllImport("user32.dll")>
    Private Function GetLastInputInfo(ByRef input As LastInput) As Boolean
    End Function

    Public Function IdleMilliseconds() As Long
        If IdleMillisecondsProvider IsNot Nothing Then Return IdleMillisecondsProvider.Invoke()

        Dim info As New LastInput()
        ' GetLastInputInfo requires Size to hold the structure's size before the call.
        info.Size = CUInt(System.Runtime.InteropServices.Marshal.SizeOf(GetType(LastInput)))
        If Not GetLastInputInfo(info) Then Return 0
        ' Both tick counts wrap at 2^32, so the difference is taken modulo 2^32; e.g. now 5 and
        ' last input 4294967291 give 10.
        Return ((Environment.TickCount And &HFFFFFFFFL) - CLng(info.Tick) + &H100000000L) Mod &H100000000L
    End Function

    Public Function ConfiguredMinutes(ByVal userRow As System.Data.DataRow) As Integer
        Try
            If userRow Is Nothing OrElse userRow.Table Is Nothing OrElse Not userRow.Table.Columns.Contains(IdleLogoutColumn) Then Return 0
            If userRow.IsNull(IdleLogoutColumn) Then Return 0
            ' A missing column, null, negative or unconvertible value gives 0, which ShouldLogout
            ' treats as disabled.
            Return Math.Max(0, Convert.ToInt32(userRow(IdleLogoutColumn), System.Globalization.CultureInfo.InvariantCulture))
        Catch
            Return 0
        End Try
    End Function

    Public Function ShouldLogout(ByVal userRow As System.Data.DataRow) As Boolean
        Dim minutes As Integer = ConfiguredMinutes(userRow)
        If minutes <= 0 Then Return False
        ' E.g. 15 minutes logs out once idle time reaches 900000 ms.
        Return IdleMilliseconds() >= CLng(minutes) * 60000L
    End Function
End Module
