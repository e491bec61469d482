-- SK5034 発注進行表: the tables the program reads. PostgreSQL stands in for the Oracle server.
-- Dates are yyyymmdd integers, as the program passes them.
DROP TABLE IF EXISTS tsiire, thacyu, mkisetu, mmaker, msiire, mtenpo, mbumon, mmsg, msystm;

-- システム: 期首の月と締日 (0 or 31: the calendar month end)
CREATE TABLE msystm (
    kaisya  integer PRIMARY KEY,
    hajime  integer NOT NULL,
    sime    integer NOT NULL
);

CREATE TABLE mmsg (
    msg_no  integer PRIMARY KEY,
    msg     varchar(200) NOT NULL
);

-- 部門 with its 大分類 (dbnri) and 分類 (bunri)
CREATE TABLE mbumon (
    kaisya   integer NOT NULL,
    bumon    integer NOT NULL,
    bumon_nm varchar(40) NOT NULL,
    dbnri    integer NOT NULL,
    bunri    integer NOT NULL,
    PRIMARY KEY (kaisya, bumon)
);

CREATE TABLE mtenpo  (tenpo  integer PRIMARY KEY, tenpo_nm  varchar(40) NOT NULL);
CREATE TABLE msiire  (siire  integer PRIMARY KEY, siire_nm  varchar(40) NOT NULL);
CREATE TABLE mmaker  (maker  integer PRIMARY KEY, maker_nm  varchar(40) NOT NULL);
CREATE TABLE mkisetu (kisetu integer PRIMARY KEY, kisetu_nm varchar(40) NOT NULL);

-- 発注: one order line. tonyu_date 投入予定日, seihin_date 製品上がり日, siend_date 仕入終了日 (null: not finished)
CREATE TABLE thacyu (
    hacyu_no    serial PRIMARY KEY,
    tenpo       integer NOT NULL,
    dbnri       integer NOT NULL,
    bunri       integer NOT NULL,
    bumon       integer NOT NULL,
    siire       integer NOT NULL,
    maker       integer NOT NULL,
    class_cd    integer NOT NULL DEFAULT 0,
    syohin      bigint  NOT NULL DEFAULT 0,
    tanto       integer NOT NULL DEFAULT 0,
    tokui       integer NOT NULL DEFAULT 0,
    report      integer NOT NULL DEFAULT 0,
    regi        integer NOT NULL DEFAULT 0,
    hinban      varchar(15) NOT NULL,
    color       integer NOT NULL DEFAULT 0,
    size_cd     integer NOT NULL DEFAULT 0,
    kisetu      integer NOT NULL,
    hinkubn     integer NOT NULL,
    tonyu_date  integer NOT NULL,
    seihin_date integer NOT NULL,
    siend_date  integer,
    dkei        numeric(12) NOT NULL,
    ukei        numeric(12) NOT NULL
);

-- 仕入: one supply line. sir_date 仕入日
CREATE TABLE tsiire (
    siire_no    serial PRIMARY KEY,
    tenpo       integer NOT NULL,
    dbnri       integer NOT NULL,
    bunri       integer NOT NULL,
    bumon       integer NOT NULL,
    siire       integer NOT NULL,
    maker       integer NOT NULL,
    class_cd    integer NOT NULL DEFAULT 0,
    syohin      bigint  NOT NULL DEFAULT 0,
    tanto       integer NOT NULL DEFAULT 0,
    tokui       integer NOT NULL DEFAULT 0,
    report      integer NOT NULL DEFAULT 0,
    regi        integer NOT NULL DEFAULT 0,
    hinban      varchar(15) NOT NULL,
    color       integer NOT NULL DEFAULT 0,
    size_cd     integer NOT NULL DEFAULT 0,
    kisetu      integer NOT NULL,
    hinkubn     integer NOT NULL,
    sir_date    integer NOT NULL,
    dkei        numeric(12) NOT NULL,
    ukei        numeric(12) NOT NULL
);
