' Answers whether projects are enabled and whether entering a project is required, reading the
' first TblProgSetting row without a program group. Uncached methods fetch the raw value and parse
' it with IsOn. Cached ones ask the database for an int and compare it with zero. Required is
' reported only when enabled is also true. Every reader returns False on any error, except the
' async one, which rethrows cancellation.
Imports System.Globalization

Public NotInheritable Class VelratoProjectSettings
    Public Const GlobalSettingQuery As String = "SELECT TOP(1) UseProjects FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"
    Public Const ColumnName As String = "UseProjects"
    Public Const RequiredSettingQuery As String = "SELECT TOP(1) EnterProject FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"
    Public Const RequiredColumnName As String = "EnterProject"
 
    Private Sub New()
    End Sub
 
    Public Shared Function IsEnabled() As Boolean
        Try
            Return IsOn(OBJ.GetValue(GlobalSettingQuery, ColumnName))
        Catch
            Return False
        End Try
    End Function
 
    Public Shared Function IsRequired() As Boolean
        Try
            ' AndAlso short-circuits, so the EnterProject column is not queried when projects are
            ' disabled.
            Return IsEnabled() AndAlso IsOn(OBJ.GetValue(RequiredSettingQuery, RequiredColumnName))
        Catch
            Return False
        End Try
    End Function
 
    Public Shared Function IsEnabledCached() As Boolean
        Try
            ' This cache key and query are shared with IsEnabledCachedAsync, so both methods read
            ' the same cached entry.
            Dim value As Object = VelratoReadOnlyDataLoader.GetCachedScalar(
                "Static.UseProjects",
                "SELECT TOP(1) CONVERT(int,ISNULL(UseProjects,0)) " &
                "FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber",
                15)
 
            If value Is Nothing OrElse IsDBNull(value) Then Return False
 
            Return Convert.ToInt32(value, CultureInfo.InvariantCulture) <> 0
        Catch
            Return False
        End Try
    End Function
 
    Public Shared Function IsRequiredCached() As Boolean
        Try
            If Not IsEnabledCached() Then Return False
 
            ' The COL_LENGTH check returns 0 instead of failing when the EnterProject column does
            ' not exist. Running the inner SELECT through sp_executesql keeps it from being
            ' compiled against a missing column.
            Dim value As Object = VelratoReadOnlyDataLoader.GetCachedScalar(
                "Static.EnterProject",
                "IF COL_LENGTH(N'dbo.TblProgSetting',N'EnterProject') IS NULL " &
                "SELECT CONVERT(int,0) " &
                "ELSE EXEC sp_executesql N'SELECT TOP(1) CONVERT(int,ISNULL(EnterProject,0)) " &
                "FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber'",
                15)
 
            If value Is Nothing OrElse IsDBNull(value) Then Return False
 
            Return Convert.ToInt32(value, CultureInfo.InvariantCulture) <> 0
        Catch
            Return False
        End Try
    End Function
 
    ''' <summary>
    ''' Blank or Nothing gives False, and True and False match in any letter case. Anything else is
    ''' converted through OBJ.ToDec and compared with zero.
    ''' </summary>
    Public Shared Function IsOn(storedValue As String) As Boolean
        If String.IsNullOrWhiteSpace(storedValue) Then Return False
        If String.Equals(storedValue, "True", StringComparison.OrdinalIgnoreCase) Then Return True
        If String.Equals(storedValue, "False", StringComparison.OrdinalIgnoreCase) Then Return False
        Return Convert.ToDecimal(OBJ.ToDec(storedValue, Nothing)) <> 0D
    End Function

    Public Shared Async Function IsEnabledCachedAsync(cancellationToken As Threading.CancellationToken) As Task(Of Boolean)
        Try
            Dim value As Object = Await VelratoReadOnlyDataLoader.GetCachedScalarAsync(
                "Static.UseProjects",
                "SELECT TOP(1) CONVERT(int,ISNULL(UseProjects,0)) " &
                "FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber",
                15,
                cancellationToken).ConfigureAwait(False)
            If value Is Nothing OrElse IsDBNull(value) Then Return False
            Return Convert.ToInt32(value, CultureInfo.InvariantCulture) <> 0
        Catch ex As OperationCanceledException
            Throw
        Catch
            Return False
        End Try
    End Function
End Class
