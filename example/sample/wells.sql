CREATE TABLE PumpingWells (OBJECTID Integer, IDENT Integer, DemandID Integer, BufferID String, MOD_AreaID String, SHAPE String, Shape_Length Double, Shape_Area Double);
INSERT INTO PumpingWells VALUES (1, 1, 101, '2_1', '2', 'POINT (200 200)', 0, 0);
INSERT INTO PumpingWells VALUES (2, 2, 101, '2_2', '2', 'POINT (1200 300)', 0, 0);
INSERT INTO PumpingWells VALUES (3, 3, 102, '5_1', '5', 'POINT (5000 5000)', 0, 0);
