-- FTManager.mdb, the hub's configuration (CMgrConfig), its history (FoxHub CDataProjectHistory) and the
-- records a bot could not resolve (CSession.UpdateRecord).
CREATE TABLE tblBots (
  BotID INTEGER PRIMARY KEY AUTOINCREMENT,
  BotComputerName TEXT(255), WindowsUser LONG, WindowsUsername TEXT(255), Notes MEMO);
CREATE TABLE tblMachinePorts (
  MachinePortID INTEGER PRIMARY KEY AUTOINCREMENT,
  BotID LONG, BotComputerName TEXT(255), PortNumber LONG);
CREATE TABLE tblJobs (
  JobID INTEGER PRIMARY KEY AUTOINCREMENT,
  JobName TEXT(255), JobType LONG, ProjectPath MEMO, DatabasePath MEMO, Notes MEMO, StartupTaskID LONG);
CREATE TABLE tblJobBots (
  JobBotID INTEGER PRIMARY KEY AUTOINCREMENT, JobID LONG, BotID LONG);
CREATE TABLE tblQueueItems (
  QueueItemID INTEGER PRIMARY KEY AUTOINCREMENT,
  Nickname TEXT(255), JobID TEXT(50), JobType LONG, ProjectPath MEMO, DataPath MEMO, RunAfterTask BIT,
  SourceType LONG, TriggerItemID LONG, ScheduleItemID LONG, TriggerFilepath MEMO, CreateDate TEXT(50),
  StartDate TEXT(50), LastRunState TEXT(50), RunState LONG, CompletedDate TEXT(50), DeleteDate TEXT(50),
  RetValue BIT, ErrorCode TEXT(50), ErrorText MEMO);
CREATE TABLE tblQueueItemBots (
  QueueItemBotID INTEGER PRIMARY KEY AUTOINCREMENT, QueueItemID LONG, BotID LONG);
CREATE TABLE tblAssignedRecords (
  AssignedRecordID INTEGER PRIMARY KEY AUTOINCREMENT, QueueItemID LONG, RecordNumber LONG, BotID LONG);
CREATE TABLE tblScheduleItems (
  ScheduleID INTEGER PRIMARY KEY AUTOINCREMENT,
  ScheduleItemName TEXT(255), ScheduleType LONG, ScheduleItemType LONG, ScheduledTriggerType LONG,
  RecurrenceRule LONG, EndType LONG, StartDateTime DATETIME, EndDateTime DATETIME,
  Sunday BIT, Monday BIT, Tuesday BIT, Wednesday BIT, Thursday BIT, Friday BIT, Saturday BIT,
  NumberOfMinutes TEXT(50), NumberOfHours TEXT(50), NumberOfDays TEXT(50), NumberOfWeeks TEXT(50),
  NumberOfRuns TEXT(50), Notes MEMO, Active BIT);
CREATE TABLE tblScheduleItemJobs (
  ScheduleItemJobID INTEGER PRIMARY KEY AUTOINCREMENT, ScheduleID LONG, JobID LONG, JobName TEXT(255));
CREATE TABLE tblTriggers (
  TriggerItemID INTEGER PRIMARY KEY AUTOINCREMENT,
  TriggerItemName TEXT(255), TriggerType LONG, Disabled BIT, Notes MEMO, CreateTimeDate DATETIME,
  FolderToLookIn MEMO, FolderToMoveTo MEMO, FilesToLookFor MEMO, IdleTriggerTime LONG, IdleTriggerTimeType LONG);
CREATE TABLE tblTriggerJobs (
  TriggerJobID INTEGER PRIMARY KEY AUTOINCREMENT, TriggerItemID LONG, JobID LONG, JobName TEXT(255));
CREATE TABLE tblEmailAccount (
  EmailAccountID INTEGER PRIMARY KEY AUTOINCREMENT,
  Letter TEXT(50), Email TEXT(255), Password MEMO, Purpose LONG, DisplayName TEXT(255),
  SMTPServer TEXT(255), SMTPPort TEXT(10), SMTPSSL BIT, IMAPServer TEXT(255), IMAPPort TEXT(10), IMAPSSL BIT,
  Note MEMO, RequireAuth BIT, SendAlerts BIT, AlertsCC MEMO, AlertsTo MEMO);
CREATE TABLE tblMgrHistoryItems (
  HistoryItemID INTEGER PRIMARY KEY AUTOINCREMENT,
  CreateDate TEXT(50), Data MEMO, FinalState LONG, JobType LONG, SourceType LONG, Name TEXT(255),
  Project MEMO, StartDate TEXT(50), StoppedDate TEXT(50), PercentComplete TEXT(50));
CREATE TABLE tblMgrHistoryItemBots (
  HistoryItemBotID INTEGER PRIMARY KEY AUTOINCREMENT, HistoryItemID LONG, BotComputerName TEXT(255));
CREATE TABLE BotUnresolvedRecords (
  FieldValuesKey INTEGER PRIMARY KEY AUTOINCREMENT, JobID TEXT(50), RecordNumber LONG, ProjectID TEXT(255));
CREATE TABLE BotUnresolvedRecordFields (
  FieldID INTEGER PRIMARY KEY AUTOINCREMENT, FieldValuesKey LONG, FieldName TEXT(255), FieldValue MEMO);
