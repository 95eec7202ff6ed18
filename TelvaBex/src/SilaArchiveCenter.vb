' Defines an archive-center display row and a principal used for permission checks. The row copies
' a file reference's values and builds tile text. The principal loads the user and their security
' group inside the caller's connection and transaction. Number reads legacy numeric rights, with
' the user row taking precedence over the group row. Flag and Permission pass those values to the
' permission evaluator, and Permission also requires the license callback. User 0 skips every
' lookup.
Imports System.Data.SqlClient

#Region "بيانات مركز الأرشيف"
Public Class SilaArchiveCenterRow
  Inherits VelratoArchiveFileRef

  ''' <summary>
  ''' Holds the original reference, while the inherited properties hold values copied from it at
  ''' construction.
  ''' </summary>
  Public ReadOnly File As VelratoArchiveFileRef
  Public Property Thumbnail As Image
  Public Property ThumbnailLoaded As Boolean
  Public ReadOnly Property TileDescription As String
    Get
      ' Empty RecordTitle or MatchReason drops that segment and its separator, giving e.g. "Src /
      ' Sheet" on the first line.
      Return SourceName & " / " & SheetName &
        If(RecordTitle.Length = 0, "", " / " & RecordTitle) & vbCrLf &
        FileType & "  •  " & SearchState &
        If(MatchReason.Length = 0, "", vbCrLf & MatchReason)
    End Get
  End Property

  Public Sub New(reference As VelratoArchiveFileRef)
    File = reference
    ' Copies only properties that are writable on the base type; read-only ones keep their
    ' defaults.
    For Each prop In GetType(VelratoArchiveFileRef).GetProperties().Where(Function(p) p.CanWrite)
      prop.SetValue(Me, prop.GetValue(reference))
    Next
  End Sub
End Class
#End Region

#Region "مكوّنات تنفيذ مركز الأرشيف"
Public Class SilaArchivePrincipal
  Public ReadOnly UserID As Long
  Public ReadOnly GroupID As Long
  Private ReadOnly userRow As DataRow
  Private ReadOnly groupRow As DataRow
  Private ReadOnly license As Func(Of String, Boolean)
  Private ReadOnly subject As SilaPermissionSubject

  Public Sub New(c As SqlConnection, tx As SqlTransaction, user As Long, licensing As Func(Of String, Boolean))
    ' A negative user or a missing licensing callback is rejected before any query runs.
    If user < 0L OrElse licensing Is Nothing Then Throw New UnauthorizedAccessException("جلسة الأرشيف غير صالحة.")
    UserID = user : license = licensing
    ' User 0 leaves both rows and the subject unset, and Flag grants everything for it.
    If user = 0L Then Return
    Dim users = VelratoArchiveSql.ArchiveTable(c, tx, "SELECT * FROM dbo.TblUser WHERE UserNo=@user", "@user", user)
    If users.Rows.Count <> 1 Then Throw New UnauthorizedAccessException("المستخدم لم يعد متاحًا.")
    ' A missing GroupNo falls back to -1, which then has to match exactly one security row.
    userRow = users.Rows(0) : GroupID = VelratoArchiveSql.ArchiveNumber(userRow, "GroupNo", -1L)
    Dim groups = VelratoArchiveSql.ArchiveTable(c, tx, "SELECT * FROM dbo.TblSecurity WHERE GroupNo=@group", "@group", GroupID)
    If groups.Rows.Count <> 1 Then Throw New UnauthorizedAccessException("مجموعة الصلاحيات غير متاحة.")
    groupRow = groups.Rows(0)
    ' A user other than the current session user is read afresh; the current user is the session's
    ' own subject (the evaluator takes no subject as no evidence and refuses).
    If user <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() Then
      subject = SilaPermissionSubject.ForUser(user, SilaPermissionDiagnostics.LoadLegacyRow(user, Nothing), SilaPermissionEvaluator.LoadSnapshot(user))
    Else
      subject = SilaPermissionSubject.Current()
    End If
  End Sub

  Public Function Flag(name As String) As Boolean
    If UserID = 0L Then Return True
    Dim permission As String = String.Empty
    If String.Equals(name, "ChArchiveEdit", StringComparison.OrdinalIgnoreCase) Then permission = "archive.file.edit"
    If String.Equals(name, "ChDeleteHaraka", StringComparison.OrdinalIgnoreCase) Then permission = "archive.file.delete"
    If String.Equals(name, "ChArchiveGeneralManage", StringComparison.OrdinalIgnoreCase) Then permission = "archive.general.manage"
    ' Example: "ChArchiveEdit" is evaluated as "archive.file.edit" with Number("ChArchiveEdit") <>
    ' 0 as the legacy fallback. Unmapped names are evaluated as legacy permissions under their own
    ' name.
    Return If(permission <> String.Empty, SilaPermissionEvaluator.EvaluateFor(subject, permission, Number(name) <> 0L).ExecuteAllowed, SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, name, Number(name) <> 0L).ExecuteAllowed)
  End Function

  Public Function Number(name As String) As Long
    ' A user column overrides a group column of the same name.
    Return If(userRow IsNot Nothing AndAlso userRow.Table.Columns.Contains(name), VelratoArchiveSql.ArchiveNumber(userRow, name, 0L), VelratoArchiveSql.ArchiveNumber(groupRow, name, 0L))
  End Function

  Public Function Permission(name As String) As Boolean
    ' Both checks must pass, and AndAlso calls the license callback only after the evaluator
    ' allows the action.
    Return SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, name, Flag(name)).ExecuteAllowed AndAlso license(name)
  End Function
End Class
#End Region
