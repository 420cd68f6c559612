-- Creation script of the product database. Batches are separated by GO at the end of a line.
IF DB_ID(N'EMailSender') IS NOT NULL
BEGIN
    ALTER DATABASE [EMailSender] SET SINGLE_USER WITH ROLLBACK IMMEDIATE
    DROP DATABASE [EMailSender]
END
GO
CREATE DATABASE [EMailSender]
GO
USE [EMailSender]
GO
CREATE SCHEMA [OM]
GO
CREATE TABLE [OM].[SystemPreferences]
(
    [pref_key] nvarchar(128) NOT NULL PRIMARY KEY,
    [pref_value] nvarchar(max) NULL
)
GO
INSERT INTO [OM].[SystemPreferences] ([pref_key], [pref_value]) VALUES (N'LicenseValue', NULL)
GO
CREATE PROCEDURE [dbo].[LicenseManager]
    @registrationName nvarchar(max),
    @registrationCode nvarchar(max),
    @licenseInfo varbinary(max) OUTPUT,
    @errorDescription nvarchar(max) OUTPUT
AS
BEGIN
    -- Stands in for the licence logic, which this script does not hold: every registration is
    -- refused and no licence is returned.
    SET @licenseInfo = NULL
    SET @errorDescription = N'Регистрация отклонена: проверка лицензии недоступна'
END
GO
