-- FTConfiguration.mdb, the users (CUsers, CAppSecurity) and their preferences (CFTOPrefs).
-- Table and column names are FOXConstants' ConUsersTbl, ConPID and ConPassword. AccessCode holds the
-- account fields separated by "|" (see CAppSecurity); ProfileType is the user's profile kind.
CREATE TABLE Users (
  ProfileID INTEGER PRIMARY KEY AUTOINCREMENT,
  Username TEXT(255) NOT NULL, ProfileType LONG DEFAULT 0, AccessCode MEMO);
CREATE TABLE UserPrefs (
  ProfileID LONG NOT NULL, PrefID LONG NOT NULL, PrefDataType LONG DEFAULT 0, PrefValue MEMO,
  PRIMARY KEY (ProfileID, PrefID));
