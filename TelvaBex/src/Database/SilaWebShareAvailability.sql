-- Share links that open from anywhere: the desktop relays live links to Sila's cloud and
-- brings back their views. Off unless the company turns it on.
IF COL_LENGTH(N'sila_web.Settings',N'ShareRelayEnabled') IS NULL ALTER TABLE sila_web.Settings ADD ShareRelayEnabled bit NOT NULL CONSTRAINT DF_SilaWebSettings_Relay DEFAULT 0;
GO
IF COL_LENGTH(N'sila_web.Settings',N'ShareRelayBase') IS NULL ALTER TABLE sila_web.Settings ADD ShareRelayBase nvarchar(400) NULL;
GO
IF COL_LENGTH(N'sila_web.Settings',N'ShareRelayState') IS NULL ALTER TABLE sila_web.Settings ADD ShareRelayState nvarchar(200) NULL;
GO
IF COL_LENGTH(N'sila_web.Settings',N'ShareRelayUtc') IS NULL ALTER TABLE sila_web.Settings ADD ShareRelayUtc datetime2(0) NULL;
GO
IF COL_LENGTH(N'sila_web.Settings',N'ShareRelayViewCursor') IS NULL ALTER TABLE sila_web.Settings ADD ShareRelayViewCursor bigint NOT NULL CONSTRAINT DF_SilaWebSettings_RelayCursor DEFAULT 0;
GO
IF COL_LENGTH(N'sila_web.ShareLink',N'RelayState') IS NULL ALTER TABLE sila_web.ShareLink ADD RelayState varchar(20) NULL;
GO
IF COL_LENGTH(N'sila_web.ShareLink',N'RelayAttempts') IS NULL ALTER TABLE sila_web.ShareLink ADD RelayAttempts int NOT NULL CONSTRAINT DF_SilaWebShareLink_RelayAttempts DEFAULT 0;
GO
IF COL_LENGTH(N'sila_web.ShareLink',N'RelayError') IS NULL ALTER TABLE sila_web.ShareLink ADD RelayError nvarchar(60) NULL;
GO
IF OBJECT_ID(N'sila_web.ShareView',N'U') IS NULL
CREATE TABLE sila_web.ShareView(
    ViewId bigint NOT NULL CONSTRAINT PK_SilaWebShareView PRIMARY KEY,
    TokenHash varbinary(32) NULL,
    ViewedUtc datetime2(0) NULL,
    Device nvarchar(10) NULL);
GO
CREATE OR ALTER PROCEDURE sila_web.v1_share_relay_switch
    @Enabled bit,@Actor bigint
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE sila_web.Settings SET ShareRelayEnabled=@Enabled,ShareRelayBase=CASE WHEN @Enabled=1 THEN ShareRelayBase END WHERE Id=1;
    UPDATE sila_web.ShareLink SET RelayState=CASE WHEN @Enabled=1 THEN 'pending' END,RelayAttempts=0,RelayError=NULL
    WHERE RevokedUtc IS NULL AND ExpiresUtc>SYSUTCDATETIME();
    INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(@Actor,CASE WHEN @Enabled=1 THEN N'share_relay_on' ELSE N'share_relay_off' END,N'1');
END
GO
-- The links waiting to be relayed, and their lines.
CREATE OR ALTER PROCEDURE sila_web.v1_share_relay_batch
    @Max int
AS
BEGIN
    SET NOCOUNT ON;
    SELECT TOP(@Max) l.ShareLinkID INTO #relay FROM sila_web.ShareLink l
    WHERE l.RelayState IN('pending','json') AND l.RevokedUtc IS NULL AND l.ExpiresUtc>SYSUTCDATETIME()
    ORDER BY l.ShareLinkID;
    SELECT l.ShareLinkID,LOWER(CONVERT(varchar(64),l.TokenHash,2)) TokenHash,l.Kind,l.RelayState,l.ExpiresUtc,
           ISNULL(l.PrivacyGeneration,0) Generation,CONVERT(bit,CASE WHEN l.Pdf IS NULL THEN 0 ELSE 1 END) HasPdf,
           CONVERT(bigint,ISNULL(DATALENGTH(l.Pdf),0)) PdfBytes,l.FinancialSnapshotReady,l.FromDate,l.ToDate,l.PartyName,
           l.CurrencyName,l.OpeningBalance,l.TotalDebit,l.TotalCredit,l.ClosingBalance,l.Note,l.LinesTruncated,l.DocumentNo,
           l.DocumentDate,l.Total,l.Discount,l.Net,l.Paid,l.Remaining,
           LOWER(CONVERT(varchar(64),b.LogoHash,2)) LogoHash,
           CONVERT(varchar(20),CASE WHEN l.Kind='statement' AND l.FinancialSnapshotReady=0 THEN 'waiting' ELSE 'ready' END) AvailabilityState
    FROM sila_web.ShareLink l JOIN #relay r ON r.ShareLinkID=l.ShareLinkID LEFT JOIN sila_web.Branding b ON b.Id=1
    ORDER BY l.ShareLinkID;
    SELECT x.ShareLinkID,x.RowNo,x.LineDate,x.Title,x.Detail,x.FinancialDebit Debit,x.FinancialCredit Credit,x.Amount,
           x.Quantity,x.Unit,x.Price,CONVERT(bit,CASE WHEN x.Family IN('invoice','receipt') AND ISNULL(x.DocumentID,0)>0 THEN 1 ELSE 0 END) Openable
    FROM sila_web.ShareLinkLine x JOIN #relay r ON r.ShareLinkID=x.ShareLinkID
    ORDER BY x.ShareLinkID,x.RowNo;
    DROP TABLE #relay;
END
GO
CREATE OR ALTER PROCEDURE sila_web.v1_share_relay_mark
    @ShareLinkID bigint,@Expect varchar(20),@State varchar(20),@Error nvarchar(60)=NULL,@PdfDone bit=0
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE sila_web.ShareLink SET RelayState=@State,RelayError=@Error,
        RelayAttempts=CASE WHEN @Error IS NULL THEN 0 ELSE RelayAttempts+1 END
    WHERE ShareLinkID=@ShareLinkID AND ISNULL(RelayState,'')=ISNULL(@Expect,'');
END
GO
CREATE OR ALTER PROCEDURE sila_web.v1_share_relay_views
    @ViewId bigint,@TokenHash varbinary(32)=NULL,@ViewedUtc datetime2(0)=NULL,@Device nvarchar(10)=NULL
AS
BEGIN
    SET NOCOUNT ON;
    IF @TokenHash IS NOT NULL AND NOT EXISTS(SELECT 1 FROM sila_web.ShareView WHERE ViewId=@ViewId)
        INSERT sila_web.ShareView(ViewId,TokenHash,ViewedUtc,Device) VALUES(@ViewId,@TokenHash,@ViewedUtc,@Device);
    UPDATE sila_web.Settings SET ShareRelayViewCursor=@ViewId WHERE Id=1 AND ShareRelayViewCursor<@ViewId;
END
GO
-- A line of a live statement link that can be opened: its document must have a file.
CREATE OR ALTER PROCEDURE sila_web.v1_public_share_open_line
    @TokenHash varbinary(32),@RowNo int
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS(SELECT 1 FROM sila_web.ShareLink l JOIN sila_web.ShareLinkLine x ON x.ShareLinkID=l.ShareLinkID AND x.RowNo=@RowNo
                  WHERE l.TokenHash=@TokenHash AND l.Kind='statement' AND l.RevokedUtc IS NULL AND l.ExpiresUtc>SYSUTCDATETIME()
                    AND x.Family IN('invoice','receipt') AND ISNULL(x.DocumentID,0)>0)
        THROW 51481,'WEB_SHARE_LINE_UNAVAILABLE',1;
    SELECT x.RowNo,x.Family,x.SheetID,x.DocumentID,CONVERT(bit,CASE WHEN x.Pdf IS NULL THEN 0 ELSE 1 END) HasPdf
    FROM sila_web.ShareLink l JOIN sila_web.ShareLinkLine x ON x.ShareLinkID=l.ShareLinkID AND x.RowNo=@RowNo
    WHERE l.TokenHash=@TokenHash;
END
GO
