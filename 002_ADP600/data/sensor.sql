-- sensor.sdf: calibration, filters, linearisation and the optics/TEC settings of the sensor.
-- Filters are those classDigiFilters.initialise gives the model in instrument.sql (ADP660),
-- with its built-in title, position and steps; one calibration row per filter wavelength with
-- the defaults classcalibwavelen starts from (not yet calibrated).

CREATE TABLE calib (wavelength int,
 current_zero_date nvarchar(20), current_zero_user nvarchar(50), current_zero_batch nvarchar(50), current_zero_const float,
 current_span_date nvarchar(20), current_span_user nvarchar(50), current_span_batch nvarchar(50), current_span_details nvarchar(100),
 current_span_aim float, current_span_const float,
 undo_zero_date nvarchar(20), undo_zero_user nvarchar(50), undo_zero_batch nvarchar(50), undo_zero_const float,
 undo_span_date nvarchar(20), undo_span_user nvarchar(50), undo_span_batch nvarchar(50), undo_span_details nvarchar(100),
 undo_span_aim float, undo_span_const float,
 factory_zero_date nvarchar(20), factory_zero_user nvarchar(50), factory_zero_batch nvarchar(50), factory_zero_const float,
 factory_span_date nvarchar(20), factory_span_user nvarchar(50), factory_span_batch nvarchar(50), factory_span_details nvarchar(100),
 factory_span_aim float, factory_span_const float);
INSERT INTO calib SELECT column1,
 '--/--/-- --:--', '', '', 0, '--/--/-- --:--', '', '', '-', 60.95, 1,
 '--/--/-- --:--', '', '', 0, '--/--/-- --:--', '', '', '-', 60.95, 1,
 '--/--/-- --:--', '', '', 0, '--/--/-- --:--', '', '', '-', 60.95, 1
 FROM (VALUES (589), (546), (436), (405), (365), (325));

CREATE TABLE filters (wavelength int, title nvarchar(50), position int, steps smallint);
INSERT INTO filters VALUES
 (589, 'sodium', 0, 400),
 (546, 'mercury e (green)', -25, 500),
 (436, '', -50, 400),
 (405, '', -100, 500),
 (365, '', -125, 600),
 (325, '', -150, 800);

-- One flat table (no correction) per filter, as linearisation.initialise writes it.
CREATE TABLE multiwavelinearisation (i int PRIMARY KEY, wavelength float, data nvarchar(244));
INSERT INTO multiwavelinearisation SELECT column1, column2,
 '-180.0000,+000.0000;+000.0000,+000.0000;+180.0000,+000.0000'
 FROM (VALUES (0, 589), (1, 546), (2, 436), (3, 405), (4, 365), (5, 325));

-- classDigiPol.load/save keys with the defaults of classDigiPol and classDigiTEC.
CREATE TABLE config (lookup nvarchar(100) COLLATE NOCASE PRIMARY KEY, value nvarchar(255) COLLATE NOCASE);
INSERT INTO config (lookup, value) VALUES
 ('tecptoffset0', '-165'),
 ('tecptoffset1', '-165'),
 ('tecptaggr0', '192'),
 ('tecptaggr1', '192'),
 ('motorphasepol', '3000'),
 ('motorpulsefilter', '3000'),
 ('readingalgorithm', '0'),
 ('measset_stepavg', '1'),
 ('measset_acwblock', '50'),
 ('measset_cwblock', '30'),
 ('measset_backlash', '100');
