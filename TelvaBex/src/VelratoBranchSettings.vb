' Reads the global UseBranches flag from the first TblProgSetting row with no program group. It
' can read it directly or through a cached asynchronous scalar query. Both paths report disabled
' on any failure, but the async path lets cancellation propagate.
Imports System.Globalization

Public NotInheritable Class VelratoBranchSettings
    Public Const GlobalSettingQuery As String = "SELECT TOP(1) UseBranches FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"
    Public Const ColumnName As String = "UseBranches"
 
    Private Sub New()
    End Sub
 
    Public Shared Function IsEnabled() As Boolean
        Try
            ' Reuses the project-settings parser, so True, False and numeric text mean the same
            ' for both flags.
            Return VelratoProjectSettings.IsOn(OBJ.GetValue(GlobalSettingQuery, ColumnName))
        Catch
            Return False
        End Try
    End Function

    Public Shared Async Function IsEnabledCachedAsync(cancellationToken As Threading.CancellationToken) As Task(Of Boolean)
        Try
            Dim value As Object = Await VelratoReadOnlyDataLoader.GetCachedScalarAsync(
                "Static.UseBranches",
                "SELECT TOP(1) CONVERT(int,ISNULL(UseBranches,0)) " &
                "FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber",
                15,
                cancellationToken).ConfigureAwait(False)
            If value Is Nothing OrElse IsDBNull(value) Then Return False
            Return Convert.ToInt32(value, CultureInfo.InvariantCulture) <> 0
        Catch ex As OperationCanceledException
            ' Rethrown so that a cancelled caller is not told that branches are off.
            Throw
        Catch
            Return False
        End Try
    End Function

End Class
