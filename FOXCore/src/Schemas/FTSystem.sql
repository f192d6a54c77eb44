-- FTSystem.mdb, the history log (CHistoryLogger) and the running sessions.
CREATE TABLE SessionHistory (
  SessionHistoryID INTEGER PRIMARY KEY AUTOINCREMENT,
  SessionID TEXT(50), LicenseType LONG, Workstation TEXT(255), Domain TEXT(255), IPAddress TEXT(50),
  AppUsername TEXT(255), WindowsUsername TEXT(255), Application TEXT(255), Version TEXT(50),
  OSName TEXT(255), OSVersion TEXT(255), BrowserName TEXT(255), BrowserVersion TEXT(50),
  SessionStartTime DATETIME, SessionEndTime DATETIME);
CREATE TABLE History (
  HistoryID INTEGER PRIMARY KEY AUTOINCREMENT,
  SessionHistoryID LONG, EventType LONG, Timestamp DATETIME, EventID LONG,
  EventDescription MEMO, EventDetail1 MEMO, EventDetail2 MEMO);
CREATE TABLE Sessions (
  SessionID INTEGER PRIMARY KEY AUTOINCREMENT,
  SessionHistoryID LONG, Workstation TEXT(255), Domain TEXT(255), IPAddress TEXT(50),
  AppUsername TEXT(255), WindowsUsername TEXT(255), Application TEXT(255), Version TEXT(50),
  OSName TEXT(255), OSVersion TEXT(255), BrowserName TEXT(255), BrowserVersion TEXT(50),
  SessionStartTime DATETIME, LastReported DATETIME, Project TEXT(255), CurrentTask TEXT(255),
  Database TEXT(255), RunStatus TEXT(50), RecsRemaining LONG, SpeedPerMin DOUBLE, TimeRemaining TEXT(50));
