-- Seed for trying the program on the SQL Server stand-in; it stands in for data that the ERP keeps.
-- HOST_NAME() is this machine's name, standing in for the ERP's login of this computer.
USE SolrovikAdmin;
INSERT INTO admLoggedComputer (ComputerName, LoginDate, UserID, CegID, DBName, RaktarID)
    VALUES (HOST_NAME(), '2026-01-05 08:00:00', 7, 1, 'ActualCeg', 1);
GO
USE ActualCeg;
-- Group 353: the register's port, speed and quantity decimals. The ID of VONALKOD_AROSZLOP picks
-- the price column (2: CikkAr2).
INSERT INTO AdmParameter (ID, ParameterGroupID, ParameterName, Value, orderNo) VALUES
    (1, 353, 'PGEP_PORT', '3', 1),
    (2, 100, 'VONALKOD_AROSZLOP', '2', 1),
    (3, 353, 'PGEP_SEBESSEG', '115200', 2),
    (4, 353, 'PGEP_TIZEDESEK_SZAMA', '2', 3);
-- VAT rates and their register codes; the 27% rate of code 9 is outside the register's 1-5.
INSERT INTO kerAfa (AfaKulcs, PenztargepAfakod) VALUES (27, '1'), (5, '2'), (18, '3'), (27, '9');
-- Net prices in CikkAr2; the register gets them with VAT, rounded.
INSERT INTO kerCikk (Cikkszam, CikkNev1, VonalKod, AfaID, CikkAr1, CikkAr2, CikkAr3, CikkAr4, CikkAr5) VALUES
    ('K-0001', 'Kenyér 1 kg', '5991234000011', 2, 390, 400, 410, 420, 430),
    ('T-0002', 'Tej 2,8% 1 l', '5991234000028', 1, 230, 236.22, 240, 250, 260),
    ('A-0003', 'Alma piros 1 kg', '5991234000035', 3, 300, 330, 340, 350, 360),
    ('A-0004', 'Alma zöld 1 kg', '5991234000035', 3, 300, 350, 340, 350, 360),
    ('S-0005', 'Sör 0,5 l', '5991234000042', 4, 200, 220, 230, 240, 250),
    ('C-0006', 'Csoki 100 g', NULL, 1, 300, 314.96, 320, 330, 340),
    ('V-0007', 'Víz 1,5 l', '4711', 1, 100, 118.11, 120, 130, 140);
-- Article 6 is reached only through its linked barcode; article 7's barcode is scanned as 0004711.
INSERT INTO kerCikkKapcs (CikkID, KapcsTipus, CikkszamV) VALUES (6, 5, '2000000000060');
-- An action price in the barcode price column for article 2 (milk): 196.85 net.
INSERT INTO repCikkAkciosAr (CikkID, Devizanem, ArOszlop, Ar) VALUES (2, 'HUF', 2, 196.85);
GO
