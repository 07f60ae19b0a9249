-- libraryscales.sdf: the scale library offered by Setup > Reading > Scales > From Library
-- (classscales.loadlibraryscales/loadlibraryscale). One entry per named scale equation the code
-- handles (classmethods.scaleequation, optics SCALEI_ codes 102-107); same columns as CONFIG.SDF.
CREATE TABLE scales (
 name nvarchar(50) COLLATE NOCASE, dform int, id nvarchar(10) COLLATE NOCASE,
 const_A float, const_B float, const_C float, const_D float, const_E float, const_F float,
 equation float, offset float, codeno nvarchar(20) COLLATE NOCASE,
 rangemin float, rangemax float, rangeminri float, rangemaxri float, i int);
INSERT INTO scales VALUES
 ('specif. rotation', 52, 'sr', 0, 1, 0, 0, 0, 0, 102, 0, 'L102', 0, 100, 0, 0, 0),
 ('conc. (g/cm3)', 52, 'gc', 0, 1, 0, 0, 0, 0, 103, 0, 'L103', 0, 100, 0, 0, 1),
 ('purity', 52, 'pu', 0, 1, 0, 0, 0, 0, 104, 0, 'L104', 0, 100, 0, 0, 2),
 ('% inv sucrose', 52, 'is', 0, 1, 0, 0, 0, 0, 105, 0, 'L105', 0, 100, 0, 0, 3),
 ('% change', 52, '%c', 0, 1, 0, 0, 0, 0, 106, 0, 'L106', 0, 100, 0, 0, 4),
 ('specif. rotation-m', 52, 'sm', 0, 1, 0, 0, 0, 0, 107, 0, 'L107', 0, 100, 0, 0, 5);
