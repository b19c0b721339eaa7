-- MT2352 仕入先店舗別仕入詳細表: PostgreSQL schema, with the messages the program shows and one
-- system row. Run it in the program's database as its owner (see README.md).

CREATE TABLE M_MSG (
    MSGNO   integer PRIMARY KEY,
    MSG     varchar(200) NOT NULL
);

-- 期首 (first month of the fiscal year) and 締日 (monthly cut-off day, 0: month end) per company.
CREATE TABLE M_SYSTM (
    KAISYA  integer PRIMARY KEY,
    HAJIME  integer NOT NULL,
    SIME    integer NOT NULL
);

-- その他名: names and values by company, MAIN (kind) and SUB (code). MAIN 51: 業態, MAIN 999 SUB 40: store lock.
CREATE TABLE M_SNAME (
    KAISYA  integer,
    MAIN    integer,
    SUB     bigint,
    NM      varchar(40),
    NM2     varchar(40),
    VALUE1  numeric(15) DEFAULT 0,
    VALUE2  numeric(15) DEFAULT 0,
    PRIMARY KEY (KAISYA, MAIN, SUB)
);

CREATE TABLE M_TENPO (
    KAISYA  integer,
    TENPO   integer,
    NM      varchar(40) NOT NULL,
    GYOUTAI integer NOT NULL DEFAULT 0,
    PRIMARY KEY (KAISYA, TENPO)
);

CREATE TABLE M_SIIRE (KAISYA integer, SIIRE integer, NM varchar(40) NOT NULL, PRIMARY KEY (KAISYA, SIIRE));
CREATE TABLE M_BUMON (KAISYA integer, BUMON integer, NM varchar(40) NOT NULL, PRIMARY KEY (KAISYA, BUMON));
CREATE TABLE M_MAKER (KAISYA integer, MAKER bigint, NM varchar(40) NOT NULL, PRIMARY KEY (KAISYA, MAKER));
CREATE TABLE M_KISETU (KAISYA integer, KISETU integer, NM varchar(40) NOT NULL, PRIMARY KEY (KAISYA, KISETU));

-- Purchase summary: one row per booking date (YYYYMMDD), store, supplier and filter keys.
CREATE TABLE URTZM (
    KDATE       integer NOT NULL,
    TENPO       integer NOT NULL,
    SIIRE       integer NOT NULL,
    DBNRI       integer NOT NULL DEFAULT 0,     -- 大分類
    BUNRI       integer NOT NULL DEFAULT 0,     -- 分類
    BUMON       integer NOT NULL DEFAULT 0,     -- 部門
    MAKER       bigint  NOT NULL DEFAULT 0,     -- メーカー
    KISETU      integer NOT NULL DEFAULT 0,     -- 季節
    HTENPO      integer NOT NULL DEFAULT 0,     -- 払出店舗
    NTENPO      integer NOT NULL DEFAULT 0,     -- 入庫店舗
    NBUSYO      integer NOT NULL DEFAULT 0,     -- 入庫部署
    SIR_KOSU    numeric(15) NOT NULL DEFAULT 0, -- 仕入
    SIR_DKEI    numeric(15) NOT NULL DEFAULT 0,
    SIR_UKEI    numeric(15) NOT NULL DEFAULT 0,
    SIR_H_KOSU  numeric(15) NOT NULL DEFAULT 0, -- 返品
    SIR_H_DKEI  numeric(15) NOT NULL DEFAULT 0,
    SIR_H_UKEI  numeric(15) NOT NULL DEFAULT 0,
    SIR_N_DKEI  numeric(15) NOT NULL DEFAULT 0, -- 値引
    SIR_B_UKEI  numeric(15) NOT NULL DEFAULT 0, -- 売価変更
    YOS_S_DKEI  numeric(15) NOT NULL DEFAULT 0  -- 原価予算
);
CREATE INDEX urtzm_idx_1 ON URTZM (KDATE, SIIRE, TENPO);

INSERT INTO M_SYSTM VALUES (1, 4, 0);

INSERT INTO M_MSG VALUES
    (15, '対象データがありません。'),
    (17, '入力に誤りがあります。確認してください。'),
    (20, 'ファイルの書き出しに失敗しました。'),
    (21, 'ファイルの選択が取り消されました。'),
    (22, 'ファイルの種類が違います。'),
    (24, '印字中です。しばらくお待ちください。'),
    (25, '印字が終わりました。'),
    (26, 'ＣＳＶファイルを作成しています。'),
    (27, 'ＣＳＶファイルを作成しました。'),
    (28, 'ＰＤＦファイルの出力先を選んでください。'),
    (29, 'ＰＤＦファイルを作成しています。'),
    (37, 'データを集計しています。しばらくお待ちください。'),
    (90, '画面定義ファイルが読み込めません。');
