-- syslog.sdf: the event log (classsyslog), empty; the instrument fills it.
CREATE TABLE syslog (i bigint, type tinyint, datetime datetime, username nvarchar(50) COLLATE NOCASE,
 text nvarchar(255) COLLATE NOCASE, exported tinyint, comment nvarchar(255) COLLATE NOCASE);
