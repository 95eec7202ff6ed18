Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' إعدادات الحسابات التحليلية: تفعيل السياسة العامة للشركة، وطريقة بدء الانتقاء في المنتقيات،
''' وطريقة انتقاء العميل/المورد (اسم الخانة ثابت بلا إعداد) في المستندات، لكل مجموعة مستخدمين.
''' </summary>
Public NotInheritable Class SilaSubLedgerSettings

    ''' <summary>حر: الحساب الإجمالي يظهر في كل منتقٍ اختياريًا ويُختار تلقائيًا في المستندات.</summary>
    Public Const PickFree As Integer = 0

    ''' <summary>تحليلي فقط: ترفض المنتقيات اختيار الحساب الإجمالي، وتجاوز العميل/المورد كذلك إلى الاختيار التحليلي.</summary>
    Public Const PickLeafOnly As Integer = 1

    ''' <summary>الإجمالي أولًا: المنتقيات تبدأ بالحساب الإجمالي، وخانة العميل/المورد في المستندات تُلزم باختيار الإجمالي أولًا ثم التحليلي.</summary>
    Public Const PickControlFirst As Integer = 2

    ''' <summary>فحص جاهزية المخطط الفعلي في قاعدة البيانات.</summary>
    Public Const SchemaProbeSql As String =
        "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSubLedgerControl',N'U') IS NOT NULL " &
        "AND COL_LENGTH(N'dbo.TblProgSetting',N'UseSubLedger') IS NOT NULL " &
        "AND COL_LENGTH(N'dbo.TblProgSetting',N'SubLedgerPickMode') IS NOT NULL " &
        "AND COL_LENGTH(N'dbo.TblSecurity',N'SubLedgerPickMode') IS NOT NULL " &
        "THEN 1 ELSE 0 END"

    ''' <summary>
    ''' All members are Shared, so instances are never created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>تطبيع قيمة الطريقة بحيث تكون 0 أو 1 أو 2.</summary>
    Public Shared Function NormalizeMode(value As Object) As Integer
        ' NULL or DBNull values, such as an unset column, fall back to the free mode.
        If value Is Nothing OrElse IsDBNull(value) Then Return PickFree
        Dim parsed As Integer
        ' Text that does not parse as a whole number falls back to free. For example, 1.5 becomes
        ' "1.5", which fails to parse.
        If Not Integer.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), parsed) Then Return PickFree
        ' Out-of-range values such as 3 or -1 become free. The group sentinel -1 ("follow
        ' company") is therefore lost if it is normalized, so callers must test for it first.
        If parsed < PickFree OrElse parsed > PickControlFirst Then Return PickFree
        Return parsed
    End Function

    ''' <summary>الاسم التشغيلي للطريقة.</summary>
    Public Shared Function ModeCaption(mode As Integer) As String
        ' Unknown values are normalized before the lookup, so they display as the free mode.
        Select Case NormalizeMode(mode)
            Case PickLeafOnly : Return "تحليلي فقط"
            Case PickControlFirst : Return "الإجمالي أولًا"
            Case Else : Return "حر"
        End Select
    End Function

    ''' <summary>وصف شرح الطريقة.</summary>
    Public Shared Function ModeDescription(mode As Integer) As String
        Select Case NormalizeMode(mode)
            Case PickLeafOnly
                Return "خانة العميل/المورد في المستندات تقبل الحسابات التحليلية فقط، للأنواع المسموح بها."
            Case PickControlFirst
                Return "خانة العميل/المورد في المستندات تُلزم باختيار الحساب الإجمالي أولًا ثم الحساب التحليلي تحته."
            Case Else
                Return "الحساب الإجمالي يظهر في كل منتقٍ اختياريًا، ويُختار تلقائيًا في المستندات، و«كل الحسابات» متاحة."
        End Select
    End Function

    ''' <summary>هل المخطط المكتمل موجود فعليًا؟</summary>
    Public Shared Function SchemaReady(connectionString As String) As Boolean
        ' Each call opens its own connection. Connection and query errors are not caught here.
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(SchemaProbeSql, cn)
                Return Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
            End Using
        End Using
    End Function

    ''' <summary>قراءة إعدادات السياسة العامة (صف الشركة العام في TblProgSetting).</summary>
    Public Shared Function Load(connectionString As String) As SilaSubLedgerCompanySettings
        Dim result As New SilaSubLedgerCompanySettings()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The probe runs first so the query below never names missing columns. If the schema
            ' is incomplete, the result keeps its initial values except SchemaReady.
            Using cmd As New SqlCommand(SchemaProbeSql, cn)
                result.SchemaReady = Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
            End Using
            If Not result.SchemaReady Then Return result

            ' If several company-wide rows exist (ProgGroupNo NULL or 0), only the lowest IDNumber
            ' is read, while Save updates all of them. A NULL flag reads as 0, meaning disabled.
            Using cmd As New SqlCommand(
                "SELECT TOP(1) CONVERT(int,ISNULL(UseSubLedger,0)) AS UseSubLedger, " &
                "ISNULL(SubLedgerPickMode,0) AS SubLedgerPickMode " &
                "FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", cn)
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    ' With no company-wide row, Enabled and PickMode keep their initial values.
                    If rd.Read() Then
                        result.Enabled = Convert.ToInt32(rd("UseSubLedger"), CultureInfo.InvariantCulture) <> 0
                        result.PickMode = NormalizeMode(rd("SubLedgerPickMode"))
                    End If
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>هل الحسابات التحليلية مفعلة للشركة الحالية (من ذاكرة البرنامج)؟</summary>
    Public Shared Function IsEnabled() As Boolean
        ' Any failure, including a missing connection, an unreachable server or a missing schema,
        ' reads as disabled. Each call opens a new connection and runs both queries.
        Try
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return False
            Return Load(OBJ.SQLconn.ConnectionString).Enabled
        Catch
            Return False
        End Try
    End Function

    ''' <summary>حفظ إعدادات السياسة العامة على صف الشركة العام في TblProgSetting.</summary>
    Public Shared Sub Save(connectionString As String, enabled As Boolean, pickMode As Integer)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' This updates every company-wide row, not only the one that Load reads.
            Using cmd As New SqlCommand(
                "UPDATE dbo.TblProgSetting SET UseSubLedger=@enabled, SubLedgerPickMode=@mode " &
                "WHERE ISNULL(ProgGroupNo,0)=0", cn)
                cmd.Parameters.Add("@enabled", SqlDbType.Bit).Value = enabled
                ' Out-of-range modes are stored as free.
                cmd.Parameters.Add("@mode", SqlDbType.Int).Value = NormalizeMode(pickMode)
                ' A missing row is reported as an error, and no row is inserted.
                If cmd.ExecuteNonQuery() = 0 Then
                    Throw New InvalidOperationException("لم يُعثر على صف الإعدادات العام للشركة.")
                End If
            End Using
        End Using
    End Sub

    ''' <summary>قراءة مجموعات المستخدمين مع طريقة الانتقاء لكل مجموعة (-1 = تبع الشركة).</summary>
    Public Shared Function LoadGroupModes(connectionString As String) As DataTable
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using da As New SqlDataAdapter(
                "SELECT GroupNo, ISNULL(GroupName,N'') AS GroupName, ISNULL(SubLedgerPickMode,-1) AS PickMode " &
                "FROM dbo.TblSecurity ORDER BY GroupNo", cn)
                Dim dt As New DataTable("Groups")
                da.Fill(dt)
                Return dt
            End Using
        End Using
    End Function

    ''' <summary>حفظ طرق الانتقاء للمجموعات دفعة واحدة (-1 = تبع الشركة).</summary>
    Public Shared Sub SaveGroupModes(connectionString As String, modes As IDictionary(Of Long, Integer))
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' All groups are updated together or not at all. If a command throws, the transaction
            ' is disposed without Commit and the changes roll back. Unknown group numbers update
            ' no rows and raise no error.
            Using tx As SqlTransaction = cn.BeginTransaction()
                For Each kv As KeyValuePair(Of Long, Integer) In modes
                    Using cmd As New SqlCommand(
                        "UPDATE dbo.TblSecurity SET SubLedgerPickMode=@mode WHERE GroupNo=@group", cn, tx)
                        cmd.Parameters.Add("@group", SqlDbType.BigInt).Value = kv.Key
                        ' Any negative value is stored as NULL ("follow company"). It is checked
                        ' before NormalizeMode, which would turn -1 into free. Values above 2 are
                        ' stored as free.
                        cmd.Parameters.Add("@mode", SqlDbType.Int).Value = If(kv.Value < 0, DirectCast(DBNull.Value, Object), CType(NormalizeMode(kv.Value), Object))
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                tx.Commit()
            End Using
        End Using
    End Sub

End Class
