' Builds the database schema for order paths in one transaction: a path table, a history table for
' status changes and a nullable OrderPathID link on dbo.TblFatora, which must already exist. Every
' step checks for the object first, so running the batch again leaves an existing schema alone.
' Ensure only opens a connection and runs SchemaSql as a single command. The class keeps no state
' between calls.
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' تهيئة جداول ومفاتيح رسائل لوحة مسار الطلب.
''' </summary>
Public NotInheritable Class VelratoFatoraOrderPathSchema
    ''' <summary>
    ''' XACT_ABORT makes any error, including the THROW statements, roll back the whole transaction,
    ''' so a failed run leaves no half-built schema. Status columns accept 1 to 4, and the current
    ''' and previous statuses also accept NULL. If ChangedAt is missing, it is added only while the
    ''' history table is empty; with rows present, error 51021 is raised instead of giving old rows
    ''' the current time. An existing ChangedAt that is not the expected non-null type is converted
    ''' only from the three listed type ids; otherwise error 51022 is raised.
    ''' </summary>
    Public Const SchemaSql As String =
        "SET XACT_ABORT ON;" & vbCrLf &
        "BEGIN TRANSACTION;" & vbCrLf &
        "IF OBJECT_ID(N'dbo.TblFatoraOrderPath', N'U') IS NULL" & vbCrLf &
        "BEGIN" & vbCrLf &
        " CREATE TABLE dbo.TblFatoraOrderPath(" & vbCrLf &
        "  OrderPathID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblFatoraOrderPath PRIMARY KEY," & vbCrLf &
        "  CurrentStatus tinyint NULL," & vbCrLf &
        "  LastChangedAt datetime2(7) NULL," & vbCrLf &
        "  LastChangedByUserNo bigint NULL," & vbCrLf &
        "  LastChangedByUserName nvarchar(250) NULL," & vbCrLf &
        "  CONSTRAINT CK_TblFatoraOrderPath_CurrentStatus CHECK (CurrentStatus IS NULL OR CurrentStatus BETWEEN 1 AND 4)" & vbCrLf &
        " );" & vbCrLf &
        "END;" & vbCrLf &
        "IF OBJECT_ID(N'dbo.TblFatoraOrderPathHistory', N'U') IS NULL" & vbCrLf &
        "BEGIN" & vbCrLf &
        " CREATE TABLE dbo.TblFatoraOrderPathHistory(" & vbCrLf &
        "  HistoryID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblFatoraOrderPathHistory PRIMARY KEY," & vbCrLf &
        "  OrderPathID bigint NOT NULL," & vbCrLf &
        "  PreviousStatus tinyint NULL," & vbCrLf &
        "  NewStatus tinyint NOT NULL," & vbCrLf &
        "  ChangedAt datetime2(7) NOT NULL CONSTRAINT DF_TblFatoraOrderPathHistory_ChangedAt DEFAULT(SYSDATETIME())," & vbCrLf &
        "  ChangedByUserNo bigint NOT NULL," & vbCrLf &
        "  ChangedByUserName nvarchar(250) NOT NULL," & vbCrLf &
        "  CONSTRAINT FK_TblFatoraOrderPathHistory_Path FOREIGN KEY(OrderPathID) REFERENCES dbo.TblFatoraOrderPath(OrderPathID)," & vbCrLf &
        "  CONSTRAINT CK_TblFatoraOrderPathHistory_PreviousStatus CHECK (PreviousStatus IS NULL OR PreviousStatus BETWEEN 1 AND 4)," & vbCrLf &
        "  CONSTRAINT CK_TblFatoraOrderPathHistory_NewStatus CHECK (NewStatus BETWEEN 1 AND 4)" & vbCrLf &
        " );" & vbCrLf &
        "END;" & vbCrLf &
        "IF COL_LENGTH(N'dbo.TblFatoraOrderPathHistory', N'ChangedAt') IS NULL" & vbCrLf &
        "BEGIN" & vbCrLf &
        " IF EXISTS(SELECT 1 FROM dbo.TblFatoraOrderPathHistory) THROW 51021, N'لا يمكن إصلاح وقت أرشيف مسار الطلب تلقائياً مع وجود سجلات', 1;" & vbCrLf &
        " ALTER TABLE dbo.TblFatoraOrderPathHistory ADD ChangedAt datetime2(7) NOT NULL CONSTRAINT DF_TblFatoraOrderPathHistory_ChangedAt DEFAULT(SYSDATETIME()) WITH VALUES;" & vbCrLf &
        "END" & vbCrLf &
        "ELSE IF NOT EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblFatoraOrderPathHistory') AND name=N'ChangedAt' AND system_type_id=42 AND is_nullable=0)" & vbCrLf &
        "BEGIN" & vbCrLf &
        " IF NOT EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblFatoraOrderPathHistory') AND name=N'ChangedAt' AND system_type_id IN(42,58,61)) THROW 51022, N'نوع وقت أرشيف مسار الطلب غير متوافق', 1;" & vbCrLf &
        " ALTER TABLE dbo.TblFatoraOrderPathHistory ALTER COLUMN ChangedAt datetime2(7) NOT NULL;" & vbCrLf &
        "END;" & vbCrLf &
        "IF OBJECT_ID(N'dbo.CK_TblFatoraOrderPath_CurrentStatus', N'C') IS NULL" & vbCrLf &
        " ALTER TABLE dbo.TblFatoraOrderPath WITH CHECK ADD CONSTRAINT CK_TblFatoraOrderPath_CurrentStatus CHECK(CurrentStatus IS NULL OR CurrentStatus BETWEEN 1 AND 4);" & vbCrLf &
        "IF OBJECT_ID(N'dbo.CK_TblFatoraOrderPathHistory_PreviousStatus', N'C') IS NULL" & vbCrLf &
        " ALTER TABLE dbo.TblFatoraOrderPathHistory WITH CHECK ADD CONSTRAINT CK_TblFatoraOrderPathHistory_PreviousStatus CHECK(PreviousStatus IS NULL OR PreviousStatus BETWEEN 1 AND 4);" & vbCrLf &
        "IF OBJECT_ID(N'dbo.CK_TblFatoraOrderPathHistory_NewStatus', N'C') IS NULL" & vbCrLf &
        " ALTER TABLE dbo.TblFatoraOrderPathHistory WITH CHECK ADD CONSTRAINT CK_TblFatoraOrderPathHistory_NewStatus CHECK(NewStatus BETWEEN 1 AND 4);" & vbCrLf &
        "IF OBJECT_ID(N'dbo.TR_TblFatoraOrderPathHistory_Immutable', N'TR') IS NULL" & vbCrLf &
        " EXEC(N'CREATE TRIGGER dbo.TR_TblFatoraOrderPathHistory_Immutable ON dbo.TblFatoraOrderPathHistory INSTEAD OF UPDATE, DELETE AS BEGIN SET NOCOUNT ON; THROW 51020, N''سجل مسار الطلب غير قابل للتعديل أو الحذف'', 1; END');" & vbCrLf &
        "IF COL_LENGTH(N'dbo.TblFatora', N'OrderPathID') IS NULL" & vbCrLf &
        " ALTER TABLE dbo.TblFatora ADD OrderPathID bigint NULL;" & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.foreign_keys WHERE name=N'FK_TblFatora_OrderPath' AND parent_object_id=OBJECT_ID(N'dbo.TblFatora'))" & vbCrLf &
        " EXEC(N'ALTER TABLE dbo.TblFatora WITH CHECK ADD CONSTRAINT FK_TblFatora_OrderPath FOREIGN KEY(OrderPathID) REFERENCES dbo.TblFatoraOrderPath(OrderPathID);');" & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblFatoraOrderPathHistory') AND name=N'IX_TblFatoraOrderPathHistory_PathHistory')" & vbCrLf &
        " CREATE INDEX IX_TblFatoraOrderPathHistory_PathHistory ON dbo.TblFatoraOrderPathHistory(OrderPathID,HistoryID) INCLUDE(PreviousStatus,NewStatus,ChangedAt,ChangedByUserNo,ChangedByUserName);" & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblFatora') AND name=N'IX_TblFatora_OrderPathID')" & vbCrLf &
        " EXEC(N'CREATE INDEX IX_TblFatora_OrderPathID ON dbo.TblFatora(OrderPathID) WHERE OrderPathID IS NOT NULL;');" & vbCrLf &
        "COMMIT TRANSACTION;"

    ''' <summary>
    ''' The private constructor means the class is never instantiated; callers use only the shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' تهيئة مخطط المسارات وربطها بالفاتورة بصورة تكرارية وآمنة.
    ''' </summary>
    Public Shared Sub Ensure(connectionString As String)
        ' A blank or missing connection string fails here, before any connection is attempted.
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentException("A SQL connection string is required.", NameOf(connectionString))
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(SchemaSql, cn)
                ' Allows up to 120 seconds instead of the 30-second default, since column
                ' alterations and index builds may be slow on populated tables.
                cmd.CommandTimeout = 120
                ' The whole batch runs as one command. Any THROW reaches the caller as a
                ' SqlException after the transaction has rolled back.
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
