CREATE TABLE PumpingWells (IDENT Integer, DemandID Integer, BufferID String, MOD_AreaID String);
INSERT INTO PumpingWells VALUES (1, 101, '02_1', '2');
INSERT INTO PumpingWells VALUES (2, 101, '02_2', '2');
INSERT INTO PumpingWells VALUES (3, 102, '05_1', '5');
