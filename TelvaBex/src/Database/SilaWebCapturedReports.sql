-- A captured report's lines can each carry their own document file: the print job that makes
-- it names the share link and line it fills.
IF COL_LENGTH(N'sila_web.PrintJob',N'ShareLinkID') IS NULL ALTER TABLE sila_web.PrintJob ADD ShareLinkID bigint NULL;
GO
IF COL_LENGTH(N'sila_web.PrintJob',N'ShareLineRowNo') IS NULL ALTER TABLE sila_web.PrintJob ADD ShareLineRowNo int NULL;
GO
IF COL_LENGTH(N'sila_web.ShareLinkLine',N'Pdf') IS NULL ALTER TABLE sila_web.ShareLinkLine ADD Pdf varbinary(max) NULL;
GO
IF COL_LENGTH(N'sila_web.ShareLinkLine',N'FileName') IS NULL ALTER TABLE sila_web.ShareLinkLine ADD FileName nvarchar(200) NULL;
GO
