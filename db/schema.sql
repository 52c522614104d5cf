-- The tables that the controls and the DAL in stubs/ use; plain DDL that SQL Server and PostgreSQL both take.
CREATE TABLE actPayTrl (
    acmYear int NOT NULL,
    acmNo int,
    acmNo1 smallint,
    acmTrlNo int,
    acpTrlNo int NOT NULL,
    acpPayYear int,
    acpPayNo int,
    acpPayNoPrv int,
    acpTrlDepCode varchar(20),
    acpTrlDepName varchar(50),
    acpTrlEmpCode varchar(20),
    acpTrlEmpName varchar(50),
    acpTrlRankCode varchar(20),
    acpTrlRankName varchar(50),
    acpTrlRankLevelCode varchar(20),
    acpTrlRankLevelName varchar(50),
    acpTrlDateCount int,
    acpTrlDateMemo varchar(100),
    acpTrlBillCnt int,
    acpTrlMemo varchar(200),
    acpTrlSubMemo varchar(200),
    acpTrlMoney decimal(14,2),
    PRIMARY KEY (acmYear, acpTrlNo)
);

CREATE TABLE actPayDtlTrl (
    acmYear int NOT NULL,
    acpTrlNo int NOT NULL,
    acdNo int NOT NULL,
    acmNo int,
    acmNo1 smallint,
    acpPayYear int,
    acpPayNoPrv int,
    acmTrlNo int,
    acdTrlTAir decimal(14,2),
    acdTrlThsrc decimal(14,2),
    acdTrlTCar decimal(14,2),
    acdTrlMetro decimal(14,2),
    acdTrlTRail decimal(14,2),
    acdTrlTBoats decimal(14,2),
    acdTrlStay decimal(14,2),
    acdTrlFMisce decimal(14,2),
    acdTrlAllowanceCrnMoney decimal(14,2),
    acdTrlFAgency decimal(14,2),
    acdTrlFInsurance decimal(14,2),
    acdTrlFAssign decimal(14,2),
    acdTrlFEntertain decimal(14,2),
    acdTrlFOther decimal(14,2),
    acdMoney decimal(14,2),
    PRIMARY KEY (acmYear, acpTrlNo, acdNo)
);

CREATE TABLE actPayTrlExchangeRate (
    acmYear int NOT NULL,
    acmTrlNo int NOT NULL,
    acpTrlNo int NOT NULL,
    aceNo int NOT NULL,
    aceCrnCode varchar(10),
    aceCrnName varchar(20),
    aceMoney decimal(12,4),
    PRIMARY KEY (acmYear, acmTrlNo, acpTrlNo, aceNo)
);
