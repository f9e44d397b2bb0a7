-- Makes bppLog.nbs
-- DATE, account (eventLog) and Subject (errorLog) are cased as FLogData and FErrorLog name their grid columns: Mono finds a grid column by its exact name.
CREATE TABLE eventLog (
ID INTEGER PRIMARY KEY AUTOINCREMENT,
[DATE] DATETIME,
account TEXT(255),
Result TEXT(255),
subject TEXT(255),
rtnOK Long,
rtnNG Long,
delOK Long,
delNG Long
);
CREATE TABLE errorLog (
ID INTEGER PRIMARY KEY AUTOINCREMENT,
ErrorCode Long,
[Date] DATETIME,
Subject TEXT(255),
[From] TEXT(255),
[To] TEXT(255),
Header MEMO,
Body MEMO
);
CREATE TABLE receiveLog (
MailNo Long,
ErrorCode TEXT(50),
HeaderFrom TEXT(255),
HeaderSubject TEXT(255),
HeaderDate TEXT(255),
HeaderType TEXT(50),
MailSize Long,
HeaderTo TEXT(255),
MessageID TEXT(255)
);
CREATE TABLE uidl (
Ruleid Long,
MsgNo Long,
Uidl TEXT(255)
);
CREATE TABLE last_uidl (
Ruleid Long,
MsgNo Long,
Uidl TEXT(255)
);
CREATE TABLE last_msgid (
MessageID TEXT(255)
);
