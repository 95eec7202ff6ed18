Imports System.Data.SqlClient

' What the asset-depreciation screen tells the user about branches: detached branches
' (TblSheet.LoanTo set) and branch asset movements received but not yet processed
' (sila_web.Request). Informational only: depreciation is always allowed, a "no" keeps
' the screen.
Public NotInheritable Class SilaBranchAssetNotice

    Public Const Title As String = "إهلاك الأصول"
    Public Const DetachedLine As String =
        "يوجد فرع منفصل الآن، وحركات أصوله تصل بعد رجوعه؛ الإهلاك يُحسب الآن على أرصدة الشركة الحالية."
    Public Const PendingLine As String =
        "في مركز المزامنة حركات أصول من فرع لم تُعالج بعد؛ عالجها أولًا ليُحسب الإهلاك عليها."

    Private Sub New()
    End Sub

    ' (detachedBranches, pendingAssetMovements). Each part is counted only where its table
    ' and column exist; (0, 0) when nothing is read or the read fails.
    Public Shared Function ReadState(ByVal connectionString As String) As Tuple(Of Integer, Integer)
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' Each count runs through sp_executesql only after COL_LENGTH finds the
                ' column. A database without TblSheet.LoanTo or sila_web.Request therefore
                ' still compiles the batch and leaves that count at 0.
                Using cmd As New SqlCommand(
                    "DECLARE @d int = 0, @a int = 0; " &
                    "IF COL_LENGTH(N'dbo.TblSheet', N'LoanTo') IS NOT NULL " &
                    "EXEC sys.sp_executesql N'SELECT @x = COUNT(*) FROM dbo.TblSheet WHERE LEN(LTRIM(RTRIM(ISNULL(LoanTo,N'''')))) > 0', N'@x int OUTPUT', @x = @d OUTPUT; " &
                    "IF COL_LENGTH(N'sila_web.Request', N'Origin') IS NOT NULL " &
                    "EXEC sys.sp_executesql N'SELECT @x = COUNT(*) FROM sila_web.Request WHERE Origin = ''desktop'' AND Kind IN (''asset.movement'', ''asset.sale'') AND State IN (''pending'', ''processing'', ''awaiting_approval'')', N'@x int OUTPUT', @x = @a OUTPUT; " &
                    "SELECT @d, @a", cn) With {.CommandTimeout = 15}
                    ' The detached count takes rows whose LoanTo is non-blank after trimming.
                    ' The pending count takes only desktop-origin asset.movement and
                    ' asset.sale requests in the pending, processing or awaiting_approval
                    ' state.
                    Using drd As SqlDataReader = cmd.ExecuteReader()
                        If drd.Read() Then
                            Return Tuple.Create(Convert.ToInt32(drd.GetValue(0), System.Globalization.CultureInfo.InvariantCulture),
                                                Convert.ToInt32(drd.GetValue(1), System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Any failure except out-of-memory logs only the exception type name and returns
            ' (0, 0), which ConfirmDepreciation reads as nothing to warn about.
            Trace.WriteLine("Branch asset notice: " & ex.[GetType]().Name)
        End Try
        Return Tuple.Create(0, 0)
    End Function

    ' Ask before running depreciation: True = run, False = the user backed out. Silent True
    ' when no branch raises doubt or when the read fails. A branch database runs
    ' depreciation with no questions.
    Public Shared Function ConfirmDepreciation(ByVal owner As System.Windows.Forms.IWin32Window) As Boolean
        If SilaBranchMode.IsBranchDatabase Then Return True
        Dim state = ReadState(OBJ.SQLconn.ConnectionString)
        If state.Item1 = 0 AndAlso state.Item2 = 0 Then Return True
        ' When both counts are non-zero, only the pending-movements line is shown.
        Return VelratoOfflineDialogs.AskOne(owner, Title,
            If(state.Item2 > 0, PendingLine, DetachedLine),
            "متابعة", "رجوع", False, VelratoOfflineDialogs.DialogIcon.Warning)
    End Function

End Class
