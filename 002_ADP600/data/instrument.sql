-- instrument.sdf: the instrument's identity (classinstrument.load/save).
-- servicehistory is not shipped: classMaintenance.load creates it with its first row (i=0)
-- when SELECT * fails, and an empty one would fail there on the missing fields.

CREATE TABLE information (lookup nvarchar(100) COLLATE NOCASE PRIMARY KEY, value nvarchar(255) COLLATE NOCASE);
-- ftdi*serialno: the FTDI serials as modpolarimeter.initialiseports compares them
-- (the EEPROM string up to its first zero byte).
INSERT INTO information (lookup, value) VALUES
 ('serialno', 'PY00001'),
 ('model', 'ADP660'),
 ('maxresol', '2'),
 ('cfrenabled', '1'),
 ('disabledkeypad', '0'),
 ('ftdipolserialno', 'POL0001'),
 ('ftditecserialno', 'TEC0001'),
 ('ftdirfidserialno', 'RFD0001'),
 ('useunscaledrange', '0'),
 ('modlist_count', '0');
