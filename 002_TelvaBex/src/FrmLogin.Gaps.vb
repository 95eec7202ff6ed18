' Members of the login form that its pieces and the startup coordinator call.
Partial Public Class FrmLogin

    Public Property UseAtomicStartup As Boolean
        Get
            Return _UseAtomicStartup
        End Get
        Set(value As Boolean)
            _UseAtomicStartup = value
        End Set
    End Property

    Public Property SilentPassword As String
        Get
            Return _SilentPassword
        End Get
        Set(value As String)
            _SilentPassword = value
        End Set
    End Property

    Public Property AllowResidentSelectionReturn As Boolean
        Get
            Return _AllowResidentSelectionReturn
        End Get
        Set(value As Boolean)
            _AllowResidentSelectionReturn = value
        End Set
    End Property

    Public Property ReturnToCompanySelectionOnCancel As Boolean
        Get
            Return _ReturnToCompanySelectionOnCancel
        End Get
        Set(value As Boolean)
            _ReturnToCompanySelectionOnCancel = value
        End Set
    End Property

    ''' <summary>Fills in the last signed-in user; Load then moves to the password box.</summary>
    Public Sub PresetUser(userNumber As Long, userNameText As String)
        _presetUser = True
        UserNo.Text = userNumber.ToString(System.Globalization.CultureInfo.InvariantCulture)
        UserName.Text = If(userNameText, "")
    End Sub

    ''' <summary>A read for sign-in: through the session cache under cacheKey when cacheable, else straight from the database.</summary>
    Private Function LoadLoginDataTable(sql As String, cacheKey As String, cacheable As Boolean) As DataTable
        If cacheable Then Return VelratoReadOnlyDataLoader.GetCachedDataTable(cacheKey, sql)
        Return VelratoReadOnlyDataLoader.ExecuteDataTable(sql)
    End Function

End Class
