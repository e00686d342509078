-- Run on WAESB after the initial transfer: no session stays open and no user keeps a login name
-- from before the move (the logins are created afterwards in "Logins anlegen").
UPDATE dbo.SnLog SET IsActive=0 WHERE IsActive=1
GO
UPDATE dbo.Usr SET SqlSrvUserName=NULL
GO
