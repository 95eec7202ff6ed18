-- The web stock lookup is offered per licensed feature: the rows the desktop publishes
-- (expiry dates, currencies) start as not available until the licence says otherwise.
IF NOT EXISTS(SELECT 1 FROM sila_web.FeatureLicense WHERE Feature='expiry') INSERT sila_web.FeatureLicense(Feature,Available) VALUES('expiry',0);
GO
IF NOT EXISTS(SELECT 1 FROM sila_web.FeatureLicense WHERE Feature='currency') INSERT sila_web.FeatureLicense(Feature,Available) VALUES('currency',0);
GO
