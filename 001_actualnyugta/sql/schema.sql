-- The tables and procedures that actual_nyugta uses: the login database SolrovikAdmin and the
-- company database ActualCeg (the name stands in admLoggedComputer.DBName).
CREATE DATABASE SolrovikAdmin;
GO
USE SolrovikAdmin;
CREATE TABLE [dbo].[admLoggedComputer] (
    [ComputerName] nvarchar(150) NOT NULL PRIMARY KEY,
    [LoginDate] datetime NULL,
    [UserID] int NULL,
    [CegID] int NULL,
    [DBName] nvarchar(128) NULL,
    [RaktarID] int NULL
);
GO
CREATE DATABASE ActualCeg;
GO
USE ActualCeg;
CREATE TABLE [dbo].[AdmParameter] (
    [ID] int NOT NULL PRIMARY KEY,
    [ParameterGroupID] int NOT NULL,
    [ParameterName] nvarchar(50) NOT NULL,
    [Value] nvarchar(250) NULL,
    [orderNo] int NULL
);
CREATE TABLE [dbo].[kerAfa] (
    [AfaID] int IDENTITY(1,1) PRIMARY KEY,
    [AfaKulcs] decimal(5,2) NOT NULL,
    [PenztargepAfakod] varchar(5) NULL
);
CREATE TABLE [dbo].[kerCikk] (
    [CikkID] int IDENTITY(1,1) PRIMARY KEY,
    [Cikkszam] nvarchar(30) NOT NULL,
    [CikkNev1] nvarchar(100) NOT NULL,
    [VonalKod] varchar(30) NULL,
    [AfaID] int NOT NULL REFERENCES kerAfa (AfaID),
    [CikkAr1] money NULL,
    [CikkAr2] money NULL,
    [CikkAr3] money NULL,
    [CikkAr4] money NULL,
    [CikkAr5] money NULL
);
CREATE TABLE [dbo].[kerCikkKapcs] (
    [CikkKapcsID] int IDENTITY(1,1) PRIMARY KEY,
    [CikkID] int NOT NULL REFERENCES kerCikk (CikkID),
    [KapcsTipus] int NOT NULL,
    [CikkszamV] varchar(30) NOT NULL
);
CREATE TABLE [dbo].[repCikkAkciosAr] (
    [CikkAkciosArID] int IDENTITY(1,1) PRIMARY KEY,
    [CikkID] int NOT NULL REFERENCES kerCikk (CikkID),
    [Devizanem] varchar(3) NOT NULL,
    [ArOszlop] int NOT NULL,
    [Ar] money NOT NULL
);
CREATE TABLE [dbo].[kerPenztargepFej] (
    [PenztargepFejID] int IDENTITY(1,1) PRIMARY KEY,
    [NyugtaSorszam] varchar(20) NOT NULL,
    [PenztargepKod] varchar(20) NOT NULL,
    [IsStorno] bit NOT NULL,
    [ComputerName] varchar(150) NULL,
    [FizmodKod] varchar(20) NULL,
    [UserID] int NULL,
    [IsError] bit NOT NULL DEFAULT 0,
    [IsKesz] bit NOT NULL DEFAULT 0
);
CREATE TABLE [dbo].[kerPenztargepFizmod] (
    [PenztargepFizmodID] int IDENTITY(1,1) PRIMARY KEY,
    [PenztargepFejID] int NOT NULL REFERENCES kerPenztargepFej (PenztargepFejID),
    [FizmodKod] varchar(20) NOT NULL,
    [BruttoOsszeg] money NOT NULL
);
CREATE TABLE [dbo].[kerPenztargepSor] (
    [PenztargepSorID] int IDENTITY(1,1) PRIMARY KEY,
    [PenztargepFejID] int NOT NULL REFERENCES kerPenztargepFej (PenztargepFejID),
    [Sorszam] int NOT NULL,
    [CikkID] int NULL REFERENCES kerCikk (CikkID),
    [Mennyiseg] float NOT NULL,
    [Egysegar] float NOT NULL,
    [IsStorno] bit NOT NULL
);
GO
CREATE PROCEDURE [dbo].[Kr_InsPenztargepFej]
    @PenztargepFejID int OUTPUT, @NyugtaSorszam varchar(20), @PenztargepKod varchar(20), @PenztrgepStorno bit,
    @ComputerName varchar(150), @FizmodKod varchar(20), @UserId int
AS
BEGIN
    INSERT INTO kerPenztargepFej (NyugtaSorszam, PenztargepKod, IsStorno, ComputerName, FizmodKod, UserID)
        VALUES (@NyugtaSorszam, @PenztargepKod, @PenztrgepStorno, @ComputerName, @FizmodKod, @UserId);
    SET @PenztargepFejID = SCOPE_IDENTITY();
END
GO
CREATE PROCEDURE [dbo].[Kr_InsPenztargepFizmod]
    @PenztargepFizmodID int OUTPUT, @PenztargepFejID int, @FizmodKod varchar(20), @BruttoOsszeg money
AS
BEGIN
    INSERT INTO kerPenztargepFizmod (PenztargepFejID, FizmodKod, BruttoOsszeg) VALUES (@PenztargepFejID, @FizmodKod, @BruttoOsszeg);
    SET @PenztargepFizmodID = SCOPE_IDENTITY();
END
GO
CREATE PROCEDURE [dbo].[Kr_InsPenztargepTetel]
    @PenztargepSorID int OUTPUT, @PenztargepFejID int, @Sorszam int, @CikkID int, @Mennyiseg float, @Egysegar float, @IsStorno bit
AS
BEGIN
    INSERT INTO kerPenztargepSor (PenztargepFejID, Sorszam, CikkID, Mennyiseg, Egysegar, IsStorno)
        VALUES (@PenztargepFejID, @Sorszam, @CikkID, @Mennyiseg, @Egysegar, @IsStorno);
    SET @PenztargepSorID = SCOPE_IDENTITY();
END
GO
