Imports System.Data.SqlClient

''' <summary>
''' The report studio's own storage on a desktop database: the report and revision tables the
''' library reads. The library procedure itself comes with the web schema; without it the desktop
''' studio refuses instead of failing inside a call.
''' </summary>
Friend NotInheritable Class SilaReportStudioSchema

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Creates what is missing in one serializable transaction, after checking, under the company
    ''' lock, that the actor's permission generation and the source binding are still the ones the
    ''' context captured.
    ''' </summary>
    Friend Shared Sub EnsureNative(source As String, actor As Long, generation As String, sourceBinding As String)
        Dim libraryInstalled As Boolean
        Using connection As New SqlConnection(source)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(connection, transaction, actor) <> generation OrElse
                   SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> sourceBinding Then
                    Throw New UnauthorizedAccessException("تغيرت صلاحيات المصدر.")
                End If
                Using command As New SqlCommand(
                    "IF SCHEMA_ID(N'sila_web') IS NULL EXEC(N'CREATE SCHEMA sila_web'); " &
                    "IF OBJECT_ID(N'sila_web.StudioReport',N'U') IS NULL CREATE TABLE sila_web.StudioReport(" &
                    "ReportID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_StudioReport PRIMARY KEY," &
                    "CurrentRevision int NOT NULL CONSTRAINT DF_StudioReport_CurrentRevision DEFAULT(0)); " &
                    "IF OBJECT_ID(N'sila_web.StudioRevision',N'U') IS NULL CREATE TABLE sila_web.StudioRevision(" &
                    "ReportID bigint NOT NULL CONSTRAINT FK_StudioRevision_Report REFERENCES sila_web.StudioReport(ReportID)," &
                    "Revision int NOT NULL,DefinitionJson nvarchar(max) NOT NULL," &
                    "CONSTRAINT PK_StudioRevision PRIMARY KEY(ReportID,Revision)); " &
                    "SELECT CASE WHEN OBJECT_ID(N'sila_web.report_studio_library',N'P') IS NULL THEN 0 ELSE 1 END", connection, transaction)
                    libraryInstalled = Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
                End Using
                transaction.Commit()
            End Using
        End Using
        If Not libraryInstalled Then Throw New InvalidOperationException("مكتبة تقارير الاستوديو غير مثبتة في قاعدة البيانات؛ حدّث مخطط الويب أولاً.")
    End Sub
End Class
