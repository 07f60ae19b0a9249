-- CONFIG.SDF: settings, methods, scales, temperature compensations, users and user types.
-- Rows are what a first start needs, as classmethods/classscales/classtcs/classusers
-- .initialise would write them. classconfig's own keys are left to its loadfromdatabase.

CREATE TABLE config (lookup nvarchar(100) COLLATE NOCASE PRIMARY KEY, value nvarchar(255) COLLATE NOCASE);
INSERT INTO config (lookup, value) VALUES
 ('users_protectionlevel', '1'),
 ('users_selectiontype', '0'),
 ('users_pinlength', '3'),
 ('users_maxage', '0'),
 ('users_rememberlastuser', '0'),
 ('users_prohibitrecycling', '0'),
 ('users_userlockout', '0'),
 ('users_fastchange', '0'),
 ('users_pinresetonly', '0'),
 ('users_keeploggedin', '0'),
 ('users_netauthserverdomain', 'LDAP://global'),
 ('users_netauthserverip', '127.0.0.1'),
 ('users_netauthsharedpass', 'password'),
 ('methods_usemethods', '0'),
 ('methods_selected', '0'),
 ('methods_hidenom', '0'),
 ('methods_selectmeth', '0'),
 ('service_recommendedservicefrequency', '0');

-- Read by an explicit column list (classmethods.loadfromdatabase); i is the key add() computes.
CREATE TABLE methods (
 name nvarchar(50) COLLATE NOCASE, active tinyint, scale nvarchar(50) COLLATE NOCASE, tc nvarchar(50) COLLATE NOCASE,
 settemp float, resol tinyint, stab_mode tinyint, stab_parameter tinyint, stab_value float, stab_noof tinyint,
 limits_0_parameter tinyint, limits_0_lower float, limits_0_upper float,
 limits_1_parameter tinyint, limits_1_lower float, limits_1_upper float,
 limits_2_parameter tinyint, limits_2_lower float, limits_2_upper float,
 eqconst_0 float, eqconst_1 float, eqconst_2 float, eqconst_3 float, eqconst_4 float, eqconst_5 float,
 secmode tinyint, secscale nvarchar(50) COLLATE NOCASE, sectc nvarchar(50) COLLATE NOCASE, secresol tinyint,
 resoltemp int, multi float, tubelength float, range int, wavelength int, scans int, i int);
-- Preset methods 0 (normal) and 1 (span); limit slots unset (99).
INSERT INTO methods VALUES
 ('normal', 1, 'angular (°a)', 'none', 20, 1, 0, 0, 0, 0, 99, 0, 0, 99, 0, 0, 99, 0, 0,
  0, 0, 0, 0, 0, 0, 0, 'angular (°a)', 'none', 2, 1, 1, 2, 3, 589, 1, 0),
 ('span', 1, 'angular (°a)', 'none', 20, 1, 0, 0, 0.00001, 5, 99, 0, 0, 99, 0, 0, 99, 0, 0,
  0, 0, 0, 0, 0, 0, 0, 'angular (°a)', 'none', 2, 1, 1, 2, 3, 589, 1, 1);

-- SELECT * order matters (classscales.loadfromdatabase).
CREATE TABLE scales (
 name nvarchar(50) COLLATE NOCASE, dform int, id nvarchar(10) COLLATE NOCASE,
 const_A float, const_B float, const_C float, const_D float, const_E float, const_F float,
 equation float, offset float, codeno nvarchar(20) COLLATE NOCASE,
 rangemin float, rangemax float, rangeminri float, rangemaxri float, i int);
INSERT INTO scales VALUES
 ('angular (°a)', 52, '°a', 0, 1, 0, 0, 0, 0, 100, 0, '', 0, 100, 0, 0, 0),
 ('iss (°z)', 52, '°z', 0, 2.888, 0, 0, 0, 0, 101, 0, '', 0, 100, 0, 0, 1);

-- SELECT * order matters (classtcs.loadfromdatabase).
CREATE TABLE tcs (
 name nvarchar(50) COLLATE NOCASE, id nvarchar(10) COLLATE NOCASE,
 const_A float, const_B float, const_C float, const_D float, const_E float, const_F float,
 equation float, codeno nvarchar(20) COLLATE NOCASE, i int);
INSERT INTO tcs VALUES
 ('none', 'nc', 0, 0, 0, 0, 0, 0, 0, '', 0),
 ('sugar', 'sc', 0, 0, 0, 0, 0, 0, 0, '', 1),
 ('quartz', 'qc', 0, 0, 0, 0, 0, 0, 0, '', 2);

-- SELECT * order matters (classusers.loadfromdatabase).
CREATE TABLE users (
 i int, name nvarchar(50) COLLATE NOCASE, actualname nvarchar(50) COLLATE NOCASE, usertype nvarchar(50) COLLATE NOCASE,
 pin nvarchar(50), tagid nvarchar(20) COLLATE NOCASE, active tinyint, prevpins nvarchar(1000),
 dob datetime, lastpinchange datetime, failedlogins tinyint, lockedoutinfo nvarchar(255) COLLATE NOCASE);
-- The default members of classusers.initialisemembers at protection level low (PIN length 3).
INSERT INTO users VALUES
 (0, 'unknown user', 'Unknown user', 'none', '', '', 1, '', datetime('now', 'localtime'), datetime('now', 'localtime'), 0, ''),
 (1, 'engineer', 'Engineer', 'engineer', '<engineer-pin>', '', 1, '', datetime('now', 'localtime'), datetime('now', 'localtime'), 0, ''),
 (2, 'administrator', 'Administrator', 'administrator', '000', '', 1, '', datetime('now', 'localtime'), datetime('now', 'localtime'), 0, ''),
 (3, 'calibrator', 'Calibrator', 'calibrator', '355', '', 1, '', datetime('now', 'localtime'), datetime('now', 'localtime'), 0, ''),
 (4, 'operator', 'Operator', 'operator', '123', '', 1, '', datetime('now', 'localtime'), datetime('now', 'localtime'), 0, '');

-- SELECT * reads i, name, rights, approval (classusers.loadfromdatabase); active is written by addtype.
CREATE TABLE usertypes (i int, name nvarchar(50) COLLATE NOCASE, rights tinyint, approval tinyint, active tinyint);
-- Rights: READ 1, CHANGEMETHOD 2, EDITMETHOD 4, ZERO 8, SPAN 16, DATA 32, SETUP 64, MAINTENANCE 128.
-- Approval: none 0, submitter 1, reviewer 2, approver 3.
INSERT INTO usertypes VALUES
 (0, 'none', 0, 0, 0),
 (1, 'engineer', 255, 0, 0),
 (2, 'administrator', 255, 3, 0),
 (3, 'calibrator', 63, 2, 0),
 (4, 'operator', 11, 1, 0);
