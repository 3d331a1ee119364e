-- H0391MH 仕入CSV取込: tables read and written by the program
CREATE TABLE msgmf (
    msgno   integer PRIMARY KEY,
    msg     varchar(200) NOT NULL
);

CREATE TABLE systmmf (
    kaisya   integer PRIMARY KEY,
    sirlock  integer NOT NULL DEFAULT 0,      -- 仕入ロック日 yyyyMMdd
    hasu     integer NOT NULL DEFAULT 0,      -- 端数処理 0:四捨五入 1:切捨て 2:切上げ
    sidengyo integer NOT NULL DEFAULT 0       -- 伝票行数 (0 = 100)
);

CREATE TABLE snamemf (
    kaisya  integer NOT NULL,
    main    integer NOT NULL,
    sub     integer NOT NULL,
    name    varchar(40) NOT NULL DEFAULT '',
    value1  numeric(12,2) NOT NULL DEFAULT 0,
    value2  numeric(12,2) NOT NULL DEFAULT 0,
    PRIMARY KEY (kaisya, main, sub)
);

CREATE TABLE tenpomf (
    kaisya  integer NOT NULL,
    cd      integer NOT NULL,
    name    varchar(40) NOT NULL DEFAULT '',
    PRIMARY KEY (kaisya, cd)
);

CREATE TABLE makermf (
    kaisya  integer NOT NULL,
    cd      integer NOT NULL,
    name    varchar(40) NOT NULL DEFAULT '',
    PRIMARY KEY (kaisya, cd)
);

CREATE TABLE classmf (
    kaisya  integer NOT NULL,
    cd      integer NOT NULL,
    name    varchar(40) NOT NULL DEFAULT '',
    PRIMARY KEY (kaisya, cd)
);

CREATE TABLE hinbanmf (
    kaisya  integer NOT NULL,
    maker   integer NOT NULL,
    hinban  varchar(15) NOT NULL,
    name    varchar(40) NOT NULL DEFAULT '',
    PRIMARY KEY (kaisya, maker, hinban)
);

CREATE TABLE tantomf (
    kaisya   integer NOT NULL,
    cd       bigint NOT NULL,
    name     varchar(40) NOT NULL DEFAULT '',
    password integer NOT NULL DEFAULT 0,
    level    integer NOT NULL DEFAULT 0,
    PRIMARY KEY (kaisya, cd)
);

CREATE TABLE siiremf (
    kaisya  integer NOT NULL,
    cd      integer NOT NULL,
    name    varchar(40) NOT NULL DEFAULT '',
    cyouai  integer NOT NULL DEFAULT 0,       -- 帳合先
    sougaku integer NOT NULL DEFAULT 0,       -- 0:税抜単価 1:税込単価
    PRIMARY KEY (kaisya, cd)
);

CREATE TABLE bumonmf (
    kaisya  integer NOT NULL,
    cd      integer NOT NULL,
    name    varchar(40) NOT NULL DEFAULT '',
    sirtax  integer NOT NULL DEFAULT 0,       -- 仕入課税区分
    taxno   integer NOT NULL DEFAULT 1,       -- 消費税マスターNO
    PRIMARY KEY (kaisya, cd)
);

CREATE TABLE taxmf (
    kaisya  integer NOT NULL,
    cd      integer NOT NULL,
    zdate   integer NOT NULL DEFAULT 0,       -- 税率変更日 yyyyMMdd (0 = なし)
    ritu1   numeric(5,2) NOT NULL DEFAULT 0,  -- 変更日前の税率 %
    ritu2   numeric(5,2) NOT NULL DEFAULT 0,  -- 変更日以降の税率 %
    PRIMARY KEY (kaisya, cd)
);

CREATE TABLE syohnmf (
    kaisya     integer NOT NULL,
    tenpo      integer NOT NULL,
    cd         bigint NOT NULL,
    name       varchar(40) NOT NULL DEFAULT '',
    siire      integer NOT NULL DEFAULT 0,
    tanto      bigint NOT NULL DEFAULT 0,
    maker      integer NOT NULL DEFAULT 0,
    bumon      integer NOT NULL DEFAULT 0,
    itak       integer NOT NULL DEFAULT 0,
    hinban     varchar(15) NOT NULL DEFAULT '',
    colono     integer NOT NULL DEFAULT 0,
    sizeno     integer NOT NULL DEFAULT 0,
    kisetu     integer NOT NULL DEFAULT 0,
    color      varchar(10) NOT NULL DEFAULT '',
    ssize      varchar(10) NOT NULL DEFAULT '',
    sirtax     integer NOT NULL DEFAULT 0,
    budumi_p   numeric(12,2) NOT NULL DEFAULT 0,
    budumi_kin numeric(12,2) NOT NULL DEFAULT 0,
    dkin       numeric(12,2) NOT NULL DEFAULT 0,
    dkins      numeric(12,2) NOT NULL DEFAULT 0,
    ukin       numeric(12,2) NOT NULL DEFAULT 0,
    ukins      numeric(12,2) NOT NULL DEFAULT 0,
    sdkin      numeric(12,2) NOT NULL DEFAULT 0,
    sdkins     numeric(12,2) NOT NULL DEFAULT 0,
    PRIMARY KEY (kaisya, tenpo, cd)
);

-- 仕入伝票（キー・トレール）
CREATE TABLE sitzt (
    kaisya  integer NOT NULL,
    s_date  integer NOT NULL,
    tenpo   integer NOT NULL,
    kubn    integer NOT NULL,
    siire   integer NOT NULL,
    seq     integer NOT NULL,
    ddate   integer NOT NULL,
    denp    integer NOT NULL,
    cyouai  integer NOT NULL,
    tanto   bigint NOT NULL,
    tnmtno  integer NOT NULL,
    pgmid   varchar(10) NOT NULL,
    tkosu   numeric(14,2) NOT NULL,
    tdkei   numeric(14,2) NOT NULL,
    tdkeis  numeric(14,2) NOT NULL,
    tdkein  numeric(14,2) NOT NULL,
    tukei   numeric(14,2) NOT NULL,
    tukeis  numeric(14,2) NOT NULL,
    tukein  numeric(14,2) NOT NULL,
    szei_taisyo_d  numeric(14,2) NOT NULL,
    szei_taisyo_u  numeric(14,2) NOT NULL,
    szei_taisyo_sd numeric(14,2) NOT NULL,
    uzei_taisyo_d  numeric(14,2) NOT NULL,
    uzei_taisyo_u  numeric(14,2) NOT NULL,
    hzei_taisyo_d  numeric(14,2) NOT NULL,
    hzei_taisyo_u  numeric(14,2) NOT NULL,
    nebiki  numeric(14,2) NOT NULL,
    soryo   numeric(14,2) NOT NULL,
    taxkin  numeric(14,2) NOT NULL,
    tsdkei  numeric(14,2) NOT NULL,
    tsdkeis numeric(14,2) NOT NULL,
    tsdkein numeric(14,2) NOT NULL,
    PRIMARY KEY (kaisya, s_date, tenpo, kubn, siire, seq)
);

-- 仕入伝票（明細）
CREATE TABLE sitzm (
    kaisya  integer NOT NULL,
    s_date  integer NOT NULL,
    tenpo   integer NOT NULL,
    kubn    integer NOT NULL,
    siire   integer NOT NULL,
    seq     integer NOT NULL,
    gyo     integer NOT NULL,
    tanto   bigint NOT NULL,
    maker   integer NOT NULL,
    bumon   integer NOT NULL,
    jan     bigint NOT NULL,
    tokubai integer NOT NULL,
    hahou   integer NOT NULL,
    itak    integer NOT NULL,
    taxkubn integer NOT NULL,
    zkosin  integer NOT NULL,
    kosu    numeric(12,2) NOT NULL,
    dkin    numeric(14,4) NOT NULL,
    dkins   numeric(14,4) NOT NULL,
    dkinn   numeric(14,4) NOT NULL,
    ukin    numeric(14,4) NOT NULL,
    ukins   numeric(14,4) NOT NULL,
    ukinn   numeric(14,4) NOT NULL,
    dkei    numeric(14,2) NOT NULL,
    dkeis   numeric(14,2) NOT NULL,
    dkein   numeric(14,2) NOT NULL,
    ukei    numeric(14,2) NOT NULL,
    ukeis   numeric(14,2) NOT NULL,
    ukein   numeric(14,2) NOT NULL,
    hinban  varchar(15) NOT NULL,
    colono  integer NOT NULL,
    sizeno  integer NOT NULL,
    kisetu  integer NOT NULL,
    coloname varchar(10) NOT NULL,
    sizename varchar(10) NOT NULL,
    budumi_p    numeric(12,2) NOT NULL,
    budumi_pkin numeric(14,4) NOT NULL,
    budumi_pkei numeric(14,2) NOT NULL,
    budumi_kin  numeric(12,2) NOT NULL,
    budumi_kei  numeric(14,2) NOT NULL,
    sdkin   numeric(14,4) NOT NULL,
    sdkins  numeric(14,4) NOT NULL,
    sdkinn  numeric(14,4) NOT NULL,
    sdkei   numeric(14,2) NOT NULL,
    sdkeis  numeric(14,2) NOT NULL,
    sdkein  numeric(14,2) NOT NULL,
    err     integer NOT NULL,
    PRIMARY KEY (kaisya, s_date, tenpo, kubn, siire, seq, gyo)
);
