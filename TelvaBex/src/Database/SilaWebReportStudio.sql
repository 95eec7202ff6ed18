-- The report studio: saved reports and their revisions, the queue of studio requests from the
-- web that the desktop's studio worker claims, and the library procedure both sides call.
IF OBJECT_ID(N'sila_web.StudioReport',N'U') IS NULL
CREATE TABLE sila_web.StudioReport(
    ReportID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_StudioReport PRIMARY KEY,
    CurrentRevision int NOT NULL CONSTRAINT DF_StudioReport_CurrentRevision DEFAULT(0));
GO
IF COL_LENGTH(N'sila_web.StudioReport',N'OwnerUserNo') IS NULL ALTER TABLE sila_web.StudioReport ADD OwnerUserNo bigint NULL;
GO
IF COL_LENGTH(N'sila_web.StudioReport',N'Title') IS NULL ALTER TABLE sila_web.StudioReport ADD Title nvarchar(200) NULL;
GO
IF COL_LENGTH(N'sila_web.StudioReport',N'IsFavourite') IS NULL ALTER TABLE sila_web.StudioReport ADD IsFavourite bit NOT NULL CONSTRAINT DF_StudioReport_IsFavourite DEFAULT 0;
GO
IF COL_LENGTH(N'sila_web.StudioReport',N'SharedUsers') IS NULL ALTER TABLE sila_web.StudioReport ADD SharedUsers nvarchar(max) NULL,SharedGroups nvarchar(max) NULL;
GO
IF OBJECT_ID(N'sila_web.StudioRevision',N'U') IS NULL
CREATE TABLE sila_web.StudioRevision(
    ReportID bigint NOT NULL CONSTRAINT FK_StudioRevision_Report REFERENCES sila_web.StudioReport(ReportID),
    Revision int NOT NULL,
    DefinitionJson nvarchar(max) NOT NULL,
    CONSTRAINT PK_StudioRevision PRIMARY KEY(ReportID,Revision));
GO
IF OBJECT_ID(N'sila_web.StudioRequest',N'U') IS NULL
CREATE TABLE sila_web.StudioRequest(
    RequestID uniqueidentifier NOT NULL CONSTRAINT PK_SilaWebStudioRequest PRIMARY KEY,
    UserNo bigint NOT NULL,
    SessionID uniqueidentifier NOT NULL,
    Action varchar(32) NOT NULL,
    Payload nvarchar(max) NOT NULL,
    State varchar(20) NOT NULL CONSTRAINT DF_SilaWebStudioRequest_State DEFAULT 'pending',
    LeaseToken uniqueidentifier NULL,
    WorkerID uniqueidentifier NULL,
    LeaseUntilUtc datetime2(3) NULL,
    ResultJson nvarchar(max) NULL,
    AuthorityJson nvarchar(max) NULL,
    ErrorCode varchar(60) NULL,
    ErrorMessage nvarchar(1000) NULL,
    ReceivedUtc datetime2(3) NOT NULL CONSTRAINT DF_SilaWebStudioRequest_Received DEFAULT SYSUTCDATETIME(),
    DoneUtc datetime2(3) NULL);
GO
IF OBJECT_ID(N'sila_web.StudioTemplate',N'U') IS NULL
CREATE TABLE sila_web.StudioTemplate(
    ReportName nvarchar(100) NOT NULL,
    SheetID bigint NOT NULL,
    Revision int NOT NULL,
    LayoutXml nvarchar(max) NOT NULL,
    LayoutHash varchar(64) NOT NULL,
    RequestID uniqueidentifier NULL,
    CONSTRAINT PK_StudioTemplate PRIMARY KEY(ReportName,SheetID,Revision));
GO
CREATE OR ALTER PROCEDURE sila_web.report_studio_claim
    @WorkerID uniqueidentifier,@LeaseSeconds int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @id uniqueidentifier,@lease uniqueidentifier=NEWID();
    SELECT TOP(1) @id=RequestID FROM sila_web.StudioRequest WITH(UPDLOCK,READPAST,ROWLOCK)
    WHERE State='pending' OR (State='processing' AND LeaseUntilUtc<SYSUTCDATETIME())
    ORDER BY ReceivedUtc;
    IF @id IS NULL RETURN;
    UPDATE sila_web.StudioRequest SET State='processing',LeaseToken=@lease,WorkerID=@WorkerID,
        LeaseUntilUtc=DATEADD(second,@LeaseSeconds,SYSUTCDATETIME())
    WHERE RequestID=@id;
    SELECT RequestID,LeaseToken,UserNo,SessionID,Action,Payload FROM sila_web.StudioRequest WHERE RequestID=@id;
END
GO
CREATE OR ALTER PROCEDURE sila_web.report_studio_complete
    @RequestID uniqueidentifier,@LeaseToken uniqueidentifier,@ResultJson nvarchar(max),@AuthorityJson nvarchar(max)=NULL
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE sila_web.StudioRequest SET State='done',ResultJson=@ResultJson,AuthorityJson=@AuthorityJson,ErrorCode=NULL,
        LeaseToken=NULL,LeaseUntilUtc=NULL,DoneUtc=SYSUTCDATETIME()
    WHERE RequestID=@RequestID AND LeaseToken=@LeaseToken AND State='processing';
    IF @@ROWCOUNT<>1 THROW 51451,'REPORT_STUDIO_LEASE_LOST',1;
END
GO
CREATE OR ALTER PROCEDURE sila_web.report_studio_fail
    @RequestID uniqueidentifier,@LeaseToken uniqueidentifier,@Code varchar(60),@Message nvarchar(1000)=NULL
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE sila_web.StudioRequest SET State='failed',ErrorCode=@Code,ErrorMessage=@Message,
        LeaseToken=NULL,LeaseUntilUtc=NULL,DoneUtc=SYSUTCDATETIME()
    WHERE RequestID=@RequestID AND LeaseToken=@LeaseToken AND State='processing';
END
GO
-- The saved-report library. Answers one JSON object: the user's reports for list; for get/read, save,
-- share and restore the report as it now stands (current definition, identity and revisions; read adds the
-- users and groups it can be shared with); the mark for favourite; for sharing the users and groups a report
-- can be shared with, or with a report_id those it is shared with. A share keeps the chosen ids as their JSON
-- arrays; a restore saves an older revision's definition as the next revision. A book's print template
-- (report_name, sheet_id) keeps every saved layout (base64) as a revision: template_get answers the current one, or
-- the revision asked for, with the book's revisions (none saved: revision 0 and an empty layout); template_save
-- stores the next revision over the expected revision and hash (the first save keeps the designer's default as
-- revision 0); mutation_get tells whether the request already saved this book's template.
CREATE OR ALTER PROCEDURE sila_web.report_studio_library
    @UserNo bigint,@CanAdmin bit,@Action varchar(32),@Payload nvarchar(max),@RequestID uniqueidentifier
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @report bigint=NULLIF(TRY_CONVERT(bigint,JSON_VALUE(@Payload,'$.report_id')),0),@revision int,@definition nvarchar(max),@title nvarchar(200),@lookup nvarchar(max);
    DECLARE @me nvarchar(30)=N'%"'+CONVERT(nvarchar(20),@UserNo)+N'"%',@myGroup nvarchar(30)=N'%"'+ISNULL((SELECT TOP(1) CONVERT(nvarchar(20),GroupNo) FROM dbo.TblUser WHERE UserNo=@UserNo),N'')+N'"%';
    SET @lookup=N'"users":['+ISNULL((SELECT STRING_AGG(CONVERT(nvarchar(max),N'{"id":"'+CONVERT(nvarchar(20),UserNo)+N'","name":"'+STRING_ESCAPE(ISNULL(UserName,N''),'json')+N'"}'),N',')
                                     FROM dbo.TblUser),N'')
              +N'],"groups":['+ISNULL((SELECT STRING_AGG(CONVERT(nvarchar(max),N'{"id":"'+CONVERT(nvarchar(20),GroupNo)+N'","name":"'+STRING_ESCAPE(ISNULL(GroupName,N''),'json')+N'"}'),N',')
                                     FROM dbo.TblSecurity),N'')+N']';
    IF @Action='list'
    BEGIN
        SELECT N'{"reports":['+ISNULL(STRING_AGG(CONVERT(nvarchar(max),N'{"report_id":'+CONVERT(nvarchar(20),ReportID)+N',"revision":'+CONVERT(nvarchar(20),CurrentRevision)
                 +N',"title":"'+STRING_ESCAPE(ISNULL(Title,N''),'json')+N'","scope":"'+CASE WHEN OwnerUserNo=@UserNo THEN N'mine' WHEN SharedUsers LIKE @me OR SharedGroups LIKE @myGroup THEN N'shared' ELSE N'company' END
                 +N'","library":"saved","is_favourite":'+CASE WHEN IsFavourite=1 THEN N'true' ELSE N'false' END+N'}'),N','),N'')+N']}'
        FROM sila_web.StudioReport
        WHERE CurrentRevision>0 AND (@CanAdmin=1 OR ISNULL(OwnerUserNo,@UserNo)=@UserNo OR SharedUsers LIKE @me OR SharedGroups LIKE @myGroup);
        RETURN;
    END
    IF @Action='save'
    BEGIN
        SET @definition=JSON_QUERY(@Payload,'$.definition');
        SET @title=LEFT(JSON_VALUE(@Payload,'$.title'),200);
        IF @definition IS NULL THROW 51453,'REPORT_STUDIO_DEFINITION_MISSING',1;
        IF @report IS NULL
        BEGIN
            INSERT sila_web.StudioReport(CurrentRevision,OwnerUserNo,Title) VALUES(0,@UserNo,@title);
            SET @report=SCOPE_IDENTITY();
        END
        ELSE IF NOT EXISTS(SELECT 1 FROM sila_web.StudioReport WHERE ReportID=@report AND (@CanAdmin=1 OR ISNULL(OwnerUserNo,@UserNo)=@UserNo))
            THROW 51433,'WEB_PERMISSION_DENIED',1;
        SELECT @revision=CurrentRevision+1 FROM sila_web.StudioReport WITH(UPDLOCK) WHERE ReportID=@report;
        IF JSON_VALUE(@Payload,'$.expected_revision') IS NOT NULL AND TRY_CONVERT(int,JSON_VALUE(@Payload,'$.expected_revision'))<>@revision-1
            THROW 51454,'REPORT_STUDIO_REVISION_CHANGED',1;
        INSERT sila_web.StudioRevision(ReportID,Revision,DefinitionJson) VALUES(@report,@revision,@definition);
        UPDATE sila_web.StudioReport SET CurrentRevision=@revision,Title=ISNULL(@title,Title) WHERE ReportID=@report;
    END
    IF @Action='share'
    BEGIN
        UPDATE sila_web.StudioReport SET SharedUsers=ISNULL(JSON_QUERY(@Payload,'$.users'),N'[]'),SharedGroups=ISNULL(JSON_QUERY(@Payload,'$.groups'),N'[]')
        WHERE ReportID=@report AND (@CanAdmin=1 OR ISNULL(OwnerUserNo,@UserNo)=@UserNo);
        IF @@ROWCOUNT<>1 THROW 51452,'REPORT_STUDIO_NOT_FOUND',1;
    END
    IF @Action='restore'
    BEGIN
        SELECT @revision=s.CurrentRevision+1,@definition=r.DefinitionJson
        FROM sila_web.StudioReport s WITH(UPDLOCK) JOIN sila_web.StudioRevision r ON r.ReportID=s.ReportID AND r.Revision=TRY_CONVERT(int,JSON_VALUE(@Payload,'$.revision'))
        WHERE s.ReportID=@report AND (@CanAdmin=1 OR ISNULL(s.OwnerUserNo,@UserNo)=@UserNo);
        IF @definition IS NULL THROW 51452,'REPORT_STUDIO_NOT_FOUND',1;
        IF JSON_VALUE(@Payload,'$.expected_revision') IS NOT NULL AND TRY_CONVERT(int,JSON_VALUE(@Payload,'$.expected_revision'))<>@revision-1
            THROW 51454,'REPORT_STUDIO_REVISION_CHANGED',1;
        INSERT sila_web.StudioRevision(ReportID,Revision,DefinitionJson) VALUES(@report,@revision,@definition);
        UPDATE sila_web.StudioReport SET CurrentRevision=@revision WHERE ReportID=@report;
    END
    IF @Action IN('get','read','save','share','restore')
    BEGIN
        SELECT @revision=s.CurrentRevision,@definition=r.DefinitionJson,@title=s.Title
        FROM sila_web.StudioReport s JOIN sila_web.StudioRevision r ON r.ReportID=s.ReportID AND r.Revision=s.CurrentRevision
        WHERE s.ReportID=@report AND (@CanAdmin=1 OR ISNULL(s.OwnerUserNo,@UserNo)=@UserNo OR s.SharedUsers LIKE @me OR s.SharedGroups LIKE @myGroup);
        IF @definition IS NULL THROW 51452,'REPORT_STUDIO_NOT_FOUND',1;
        SELECT N'{"report_id":'+CONVERT(nvarchar(20),@report)+N',"revision":'+CONVERT(nvarchar(20),@revision)
              +N',"title":"'+STRING_ESCAPE(ISNULL(@title,N''),'json')+N'","definition":'+@definition
              +N',"report":{"report_id":'+CONVERT(nvarchar(20),@report)+N',"revision":'+CONVERT(nvarchar(20),@revision)+N'},"revisions":['
              +ISNULL((SELECT STRING_AGG(CONVERT(nvarchar(max),N'{"revision":'+CONVERT(nvarchar(20),Revision)+N'}'),N',') WITHIN GROUP (ORDER BY Revision DESC)
                       FROM sila_web.StudioRevision WHERE ReportID=@report),N'')+N']'+CASE WHEN @Action='read' THEN N','+@lookup ELSE N'' END+N'}';
        RETURN;
    END
    IF @Action='favorite'
    BEGIN
        UPDATE sila_web.StudioReport SET IsFavourite=CASE WHEN JSON_VALUE(@Payload,'$.is_favourite')='true' THEN 1 ELSE 0 END
        WHERE ReportID=@report AND (@CanAdmin=1 OR ISNULL(OwnerUserNo,@UserNo)=@UserNo);
        IF @@ROWCOUNT<>1 THROW 51452,'REPORT_STUDIO_NOT_FOUND',1;
        SELECT N'{"report_id":'+CONVERT(nvarchar(20),@report)+N'}';
        RETURN;
    END;
    IF @Action='sharing' AND @report IS NULL
    BEGIN
        SELECT N'{'+@lookup+N'}';
        RETURN;
    END;
    IF @Action='sharing'
    BEGIN
        SELECT N'{"users":'+ISNULL(SharedUsers,N'[]')+N',"groups":'+ISNULL(SharedGroups,N'[]')+N'}' FROM sila_web.StudioReport WHERE ReportID=@report;
        RETURN;
    END;
    DECLARE @name nvarchar(100)=JSON_VALUE(@Payload,'$.report_name'),@sheet bigint=TRY_CONVERT(bigint,JSON_VALUE(@Payload,'$.sheet_id')),
            @wanted int=TRY_CONVERT(int,JSON_VALUE(@Payload,'$.revision')),@layout nvarchar(max),@original nvarchar(max),@hash varchar(64);
    IF @Action='mutation_get'
    BEGIN
        SELECT N'{"found":'+CASE WHEN EXISTS(SELECT 1 FROM sila_web.StudioTemplate WHERE RequestID=@RequestID AND ReportName=@name AND SheetID=@sheet) THEN N'true' ELSE N'false' END+N'}';
        RETURN;
    END;
    IF @Action='template_save'
    BEGIN
        SELECT @layout=layout_xml,@original=original_layout_xml FROM OPENJSON(@Payload) WITH(layout_xml nvarchar(max),original_layout_xml nvarchar(max));
        IF @layout IS NULL THROW 51453,'REPORT_STUDIO_DEFINITION_MISSING',1;
        SELECT TOP(1) @revision=Revision,@hash=LayoutHash FROM sila_web.StudioTemplate WITH(UPDLOCK) WHERE ReportName=@name AND SheetID=@sheet ORDER BY Revision DESC;
        IF ISNULL(@revision,0)<>ISNULL(@wanted,-1) OR ISNULL(@hash,'')<>ISNULL(JSON_VALUE(@Payload,'$.expected_layout_hash'),'')
            THROW 51454,'REPORT_STUDIO_REVISION_CHANGED',1;
        IF @revision IS NULL AND @original IS NOT NULL
            INSERT sila_web.StudioTemplate(ReportName,SheetID,Revision,LayoutXml,LayoutHash) VALUES(@name,@sheet,0,@original,CONVERT(varchar(64),HASHBYTES('SHA2_256',@original),2));
        SET @revision=ISNULL(@revision,0)+1;
        INSERT sila_web.StudioTemplate(ReportName,SheetID,Revision,LayoutXml,LayoutHash,RequestID) VALUES(@name,@sheet,@revision,@layout,CONVERT(varchar(64),HASHBYTES('SHA2_256',@layout),2),@RequestID);
        SELECT N'{"report_name":"'+STRING_ESCAPE(@name,'json')+N'","sheet_id":'+CONVERT(nvarchar(20),@sheet)+N',"revision":'+CONVERT(nvarchar(20),@revision)+N'}';
        RETURN;
    END;
    IF @Action='template_get'
    BEGIN
        SELECT TOP(1) @revision=Revision,@layout=LayoutXml,@hash=LayoutHash FROM sila_web.StudioTemplate
        WHERE ReportName=@name AND SheetID=@sheet AND (@wanted IS NULL OR Revision=@wanted) ORDER BY Revision DESC;
        IF @wanted IS NOT NULL AND @layout IS NULL THROW 51452,'REPORT_STUDIO_NOT_FOUND',1;
        SELECT N'{"template":{"report_name":"'+STRING_ESCAPE(@name,'json')+N'","sheet_id":'+CONVERT(nvarchar(20),@sheet)+N',"revision":'+CONVERT(nvarchar(20),ISNULL(@revision,0))
              +N',"layout_hash":"'+ISNULL(@hash,'')+N'","layout_xml":"'+ISNULL(@layout,N'')+N'"},"revisions":['
              +ISNULL((SELECT STRING_AGG(CONVERT(nvarchar(max),N'{"revision":'+CONVERT(nvarchar(20),Revision)+N'}'),N',') WITHIN GROUP (ORDER BY Revision DESC)
                       FROM sila_web.StudioTemplate WHERE ReportName=@name AND SheetID=@sheet),N'')+N']}';
        RETURN;
    END;
    THROW 51450,'REPORT_STUDIO_ACTION_UNAVAILABLE',1;
END
GO
-- The names a studio report may filter on.
CREATE OR ALTER VIEW sila_web.v1_report_accounts
AS
SELECT t.TreeID,t.TreeName,t.TreeNum FROM dbo.TblTree t WHERE ISNULL(t.Del,0)=0;
GO
CREATE OR ALTER VIEW sila_web.v1_currencies
AS
SELECT c.CurrID,c.CurrName FROM dbo.TblCurrency c;
GO
CREATE OR ALTER VIEW sila_web.v1_report_branches
AS
SELECT CONVERT(bigint,b.BranchID) Id,CONVERT(nvarchar(200),b.BranchName) Name,CONVERT(nvarchar(30),b.BranchID) Number FROM dbo.TblBranch b;
GO
CREATE OR ALTER VIEW sila_web.v1_report_costcenters
AS
SELECT CONVERT(bigint,c.TreeCostID) Id,CONVERT(nvarchar(200),c.TreeCostName) Name,CONVERT(nvarchar(30),c.TreeCostNo) Number FROM dbo.TblTreeCost c;
GO
CREATE OR ALTER VIEW sila_web.v1_report_projects
AS
SELECT CONVERT(bigint,p.ProjectID) Id,CONVERT(nvarchar(200),p.ProjectName) Name,CONVERT(nvarchar(30),p.ProjectNo) Number FROM dbo.TblProject p;
GO
