-- FTGlobals.mdb, the site-wide options (CGlobals.ReadGlobals): AuthMethod (a
-- genmAuthenticationMethods number), RequireLogins, BlockUnlockAction, BlockTextMessageAction (0/1).
CREATE TABLE Options (OptionName TEXT(64) PRIMARY KEY, OptionValue TEXT(255));
