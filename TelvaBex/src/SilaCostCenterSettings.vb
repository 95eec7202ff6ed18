' Decides whether cost centers are enabled from the UseCostCenters column of the lowest-IDNumber
' TblProgSetting row whose ProgGroupNo is 0 or NULL. The uncached path first probes for the
' column, then reads the raw text and judges it with VelratoProjectSettings.IsOn. The cached paths
' run one query under CacheKey with a lifetime argument of 15. SilaCostCenterEntryService
' invalidates that key after switching the flag on. Apart from cancellation, every error is read
' as enabled.
Option Strict On
Imports System.Globalization

''' <summary>
''' Cost-center feature gate.
''' </summary>
Public NotInheritable Class SilaCostCenterSettings
    ''' <summary>
    ''' Feature is off only when this column holds a value that VelratoProjectSettings.IsOn rejects; a
    ''' missing column or a blank value leaves it on.
    ''' </summary>
    Public Const ColumnName As String = "UseCostCenters"
    ''' <summary>
    ''' ORDER BY IDNumber makes the choice deterministic when several global rows exist.
    ''' </summary>
    Public Const GlobalSettingQuery As String = _
        "SELECT TOP(1) UseCostCenters FROM TblProgSetting " & _
        "WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"
    Public Const CacheKey As String = "Static.UseCostCenters"

    Private Const ColumnProbeQuery As String = _
        "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'UseCostCenters') IS NULL THEN 0 ELSE 1 END AS HasColumn"

    Private Sub New()
    End Sub

    Public Shared Function IsEnabled() As Boolean
        Return Not IsExplicitlyOff()
    End Function

    Public Shared Function IsExplicitlyOff() As Boolean
        Try
            If Not ColumnExists() Then Return False

            Dim rawValue As String = TelvaBexModule.OBJ.GetValue(GlobalSettingQuery, ColumnName)
            If String.IsNullOrWhiteSpace(rawValue) Then Return False
            Return Not VelratoProjectSettings.IsOn(rawValue)
        Catch
            Return False
        End Try
    End Function

    Public Shared Function ColumnExists() As Boolean
        Try
            ' Only a probe result equal to 1 counts as present. Any exception counts as absent,
            ' which IsExplicitlyOff then treats as not off.
            Return Convert.ToDecimal(TelvaBexModule.OBJ.ToDec(TelvaBexModule.OBJ.GetValue(ColumnProbeQuery, "HasColumn"), Nothing)) = 1D
        Catch
            Return False
        End Try
    End Function

    Public Shared Function IsExplicitlyOffCached() As Boolean
        Try
            ' The query maps a missing column, a missing row, and a NULL value all to 1. So only a
            ' stored value that converts to int 0 returns true: '0' gives off, '2' gives not off.
            ' A value that fails CONVERT throws and is read as not off.
            Dim rawValue As Object = VelratoReadOnlyDataLoader.GetCachedScalar(CacheKey, _
                "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'UseCostCenters') IS NULL THEN 1 " & _
                "ELSE ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(UseCostCenters,1)) FROM TblProgSetting " & _
                "WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),1) END", 15)
            If rawValue Is Nothing OrElse IsDBNull(rawValue) Then Return False
            Return Convert.ToInt32(rawValue, CultureInfo.InvariantCulture) = 0
        Catch
            Return False
        End Try
    End Function

    Public Shared Async Function IsEnabledCachedAsync(ByVal cancellationToken As Threading.CancellationToken) As Threading.Tasks.Task(Of Boolean)
        Try
            Dim rawValue As Object = Await VelratoReadOnlyDataLoader.GetCachedScalarAsync(CacheKey, _
                "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'UseCostCenters') IS NULL THEN 1 " & _
                "ELSE ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(UseCostCenters,1)) FROM TblProgSetting " & _
                "WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),1) END", 15, cancellationToken).ConfigureAwait(False)
            ' This is the inverse of the synchronous check. Only a cached 0 gives false.
            If rawValue Is Nothing OrElse IsDBNull(rawValue) Then Return True
            Return Convert.ToInt32(rawValue, CultureInfo.InvariantCulture) <> 0
        Catch ex As OperationCanceledException
            Throw
        Catch
            Return True
        End Try
    End Function
End Class
