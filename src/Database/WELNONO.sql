-- The report module's schema on PostgreSQL: schema dbo, its tables, and the functions under the
-- procedure names the code calls (run as SELECT * FROM dbo.name(...)).
CREATE SCHEMA dbo;

CREATE TABLE dbo.SAM_tReportMenu (
    MnuID       varchar(30) PRIMARY KEY,
    ParentMnuID varchar(30),
    MnuDesc     varchar(100) NOT NULL,
    RptCode     varchar(30)
);

CREATE TABLE dbo.SAM_tListItem (
    Purpose   varchar(30) NOT NULL,
    ItemValue varchar(30) NOT NULL,
    ItemText  varchar(100) NOT NULL,
    PRIMARY KEY (Purpose, ItemValue)
);

CREATE TABLE dbo.SAM_tSequence (
    Purpose   varchar(30) PRIMARY KEY,
    LastValue bigint NOT NULL
);

CREATE TABLE dbo.SAM_tMenuProduct (
    MnuID  varchar(30) PRIMARY KEY,
    PrdID  varchar(30) NOT NULL,
    DPrdID varchar(30)
);

CREATE TABLE dbo.SAM_tPdcChequeDetls (
    PK_ID    serial PRIMARY KEY,
    BrID     varchar(30) NOT NULL,
    PrdID    varchar(30) NOT NULL,
    AcctID   varchar(30) NOT NULL,
    BankID   varchar(30) NOT NULL,
    ChqNo    varchar(30) NOT NULL,
    ChqDate  date NOT NULL,
    Amount   numeric(18, 2) NOT NULL,
    PrintFlg char(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE dbo.SAM_tDBSet (
    PK_ID    serial PRIMARY KEY,
    Value    varchar(100),
    Oprtn    varchar(10),
    Task     varchar(30),
    UsrID    varchar(30),
    DateTime varchar(30)
);

CREATE TABLE dbo.SAM_tRptMaster (
    RptCode     varchar(30) PRIMARY KEY,
    ReportTitle varchar(100) NOT NULL,
    ReportFile  varchar(200) NOT NULL,
    RptFormat   varchar(10) NOT NULL,
    IsDSReq     char(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE dbo.SAM_tRptRequest (
    PK_ID     serial PRIMARY KEY,
    UnqID     varchar(200),
    RptCode   varchar(30),
    RptOption varchar(30),
    ParamXml  text,
    CtdDt     timestamp NOT NULL DEFAULT now()
);

CREATE FUNCTION dbo.SAM_SSelectReportMenu()
RETURNS TABLE ("MnuID" varchar, "ParentMnuID" varchar, "MnuDesc" varchar, "RptCode" varchar) LANGUAGE sql AS $$
    SELECT MnuID, ParentMnuID, MnuDesc, RptCode FROM dbo.SAM_tReportMenu ORDER BY MnuID
$$;

CREATE FUNCTION dbo.SAM_SRtnListItem(p_Purpose text)
RETURNS TABLE ("ItemValue" varchar, "ItemText" varchar) LANGUAGE sql AS $$
    SELECT ItemValue, ItemText FROM dbo.SAM_tListItem WHERE Purpose = p_Purpose ORDER BY ItemValue
$$;

CREATE FUNCTION dbo.SAM_SGetNextValue(p_Purpose text)
RETURNS TABLE ("Value" bigint) LANGUAGE sql AS $$
    INSERT INTO dbo.SAM_tSequence AS s (Purpose, LastValue) VALUES (p_Purpose, 1)
    ON CONFLICT (Purpose) DO UPDATE SET LastValue = s.LastValue + 1
    RETURNING LastValue
$$;

CREATE FUNCTION dbo.SAM_SGetPrdID(p_MnuID text)
RETURNS TABLE ("PrdID" varchar, "DPrdID" varchar) LANGUAGE sql AS $$
    SELECT coalesce(max(PrdID), ''), coalesce(max(DPrdID), '') FROM dbo.SAM_tMenuProduct WHERE MnuID = p_MnuID
$$;

CREATE FUNCTION dbo.SAM_SGetNonPrintedPdc(p_BrID text, p_PrdID text, p_AcctID text, p_BankID text)
RETURNS TABLE ("PK_ID" integer, "ChqNo" varchar, "ChqDate" date, "Amount" numeric) LANGUAGE sql AS $$
    SELECT PK_ID, ChqNo, ChqDate, Amount FROM dbo.SAM_tPdcChequeDetls
    WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID AND BankID = p_BankID AND PrintFlg = 'N'
    ORDER BY ChqDate, PK_ID
$$;

CREATE FUNCTION dbo.SAM_SUpdNonPrintedPdc(p_PKID text)
RETURNS TABLE ("PK_ID" integer) LANGUAGE sql AS $$
    UPDATE dbo.SAM_tPdcChequeDetls SET PrintFlg = 'Y' WHERE PK_ID = p_PKID::integer RETURNING PK_ID
$$;

CREATE FUNCTION dbo.SAM_SInsDBSet(p_Value text, p_Oprtn text, p_Task text, p_UsrID text, p_DateTime text)
RETURNS TABLE ("PK_ID" integer) LANGUAGE sql AS $$
    INSERT INTO dbo.SAM_tDBSet (Value, Oprtn, Task, UsrID, DateTime)
    VALUES (p_Value, p_Oprtn, p_Task, p_UsrID, p_DateTime) RETURNING PK_ID
$$;

CREATE FUNCTION dbo.SAM_SGetRptFrmt(p_RptCode text)
RETURNS TABLE ("RptFormat" varchar) LANGUAGE sql AS $$
    SELECT RptFormat FROM dbo.SAM_tRptMaster WHERE RptCode = p_RptCode
$$;

CREATE FUNCTION dbo.SAM_SGetIsDSReq(p_RptCode text)
RETURNS TABLE ("isDSreq" char) LANGUAGE sql AS $$
    SELECT IsDSReq FROM dbo.SAM_tRptMaster WHERE RptCode = p_RptCode
$$;

CREATE FUNCTION dbo.SAM_SGetRptInput(p_UnqID text, p_RptCode text, p_Option text, p_ParamXml text)
RETURNS TABLE ("ReportTitle" varchar, "ReportFile" varchar) LANGUAGE sql AS $$
    INSERT INTO dbo.SAM_tRptRequest (UnqID, RptCode, RptOption, ParamXml) VALUES (p_UnqID, p_RptCode, p_Option, p_ParamXml);
    SELECT ReportTitle, ReportFile FROM dbo.SAM_tRptMaster WHERE RptCode = p_RptCode
$$;

CREATE FUNCTION dbo.SAM_SGetRptFile(p_RptCode text)
RETURNS TABLE ("ReportFile" varchar) LANGUAGE sql AS $$
    SELECT ReportFile FROM dbo.SAM_tRptMaster WHERE RptCode = p_RptCode
$$;
