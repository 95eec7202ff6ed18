''' <summary>
''' Builds and runs the SQL that decides which general-archive folders a user may act on with a
''' given right, and Demand turns that list into an access check. User ID 0 sees every folder; any
''' other user gets the folders whose governing ancestor grants the user's group every bit of the
''' right.
''' </summary>
Public NotInheritable Class SilaArchiveGeneralAccess
    ''' <summary>
    ''' For each folder, climbs parents while the current ancestor inherits, stopping at depth 99;
    ''' each row pairs the folder with one ancestor.
    ''' </summary>
    Friend Const FolderChain As String = "WITH chain AS (" +
        "SELECT FolderID,FolderID AS AncestorID,ParentID,InheritPermissions,0 AS Depth FROM dbo.TblGeneralArchiveFolder " +
        "UNION ALL SELECT x.FolderID,p.FolderID,p.ParentID,p.InheritPermissions,x.Depth+1 " +
        "FROM chain x JOIN dbo.TblGeneralArchiveFolder p ON p.FolderID=x.ParentID WHERE x.InheritPermissions=1 AND x.Depth<99) "

    Private Sub New()
    End Sub

    Friend Shared Function AllowedFoldersSql(user As SilaArchivePrincipal, right As SilaArchiveFolderRights) As String
        If user.UserID = 0 Then Return "SELECT FolderID FROM dbo.TblGeneralArchiveFolder"
        ' Keeps only the nearest ancestor that stops inheriting or is a root, so its ACL alone
        ' decides; right 4 passes Rights 6 since 6 & 4 = 4.
        Return FolderChain +
            "SELECT DISTINCT x.FolderID FROM chain x " +
            "JOIN dbo.TblGeneralArchiveAcl a ON a.FolderID=x.AncestorID " +
            "WHERE (x.InheritPermissions=0 OR x.ParentID IS NULL) AND a.GroupNo=@group AND (a.Rights & @right)=@right"
    End Function

    Public Shared Function AllowedFolders(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As SilaArchivePrincipal, right As SilaArchiveFolderRights) As DataTable
        Return VelratoArchiveSql.ArchiveTable(c, tx, AllowedFoldersSql(user, right), "@group", user.GroupID, "@right", CInt(right))
    End Function

    Public Shared Sub Demand(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As SilaArchivePrincipal, folder As Long, right As SilaArchiveFolderRights)
        If folder <= 0 Then Throw New UnauthorizedAccessException("اختر مجلدًا عامًا محفوظًا.")
        If Not AllowedFolders(c, tx, user, right).AsEnumerable().Any(Function(row) CLng(row("FolderID")) = folder) Then Throw New UnauthorizedAccessException("لا تملك صلاحية هذا الإجراء في المجلد.")
    End Sub
End Class
