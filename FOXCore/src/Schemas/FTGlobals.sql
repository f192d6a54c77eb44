-- FTGlobals.mdb, the site-wide options (CGlobals.ReadGlobals, CWorkstation.ReadWorkstationSettings):
-- AuthMethod (a genmAuthenticationMethods number), RequireLogins, BlockUnlockAction,
-- BlockTextMessageAction, UseMsgLog, UseOfficeforExcel, UseAccessDSN (0/1) and AccessDSN.
CREATE TABLE Options (OptionName TEXT(64) PRIMARY KEY, OptionValue TEXT(255));
