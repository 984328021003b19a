-- 給与データベース（PostgreSQL）のマイナンバー関連テーブル
-- SF003: マイナンバー設定（格納デバイスは格納ファイルのパス）
CREATE TABLE SF003 (
    ID integer PRIMARY KEY,
    格納デバイス varchar(255),
    権限パスワード varchar(50),
    KEY1 integer,
    KEY2 integer,
    KEY3 integer,
    法人番号 varchar(13),
    識別ID integer
);

-- SF004: アクセスログ
CREATE TABLE SF004 (
    端末名 varchar(50),
    社員CD integer,
    操作内容 varchar(100),
    操作日時 timestamp
);

-- SF005: マイナンバー管理（登録済みの種別）
CREATE TABLE SF005 (
    社員SQ integer PRIMARY KEY,
    配偶者FLG integer,
    扶養FLG1 integer,
    扶養FLG2 integer,
    扶養FLG3 integer,
    扶養FLG4 integer,
    扶養FLG5 integer,
    扶養FLG6 integer,
    扶養FLG7 integer,
    扶養FLG8 integer,
    扶養FLG9 integer
);

INSERT INTO SF003 VALUES (1, 'mynumber.db', '', 0, 0, 0, '', NULL);
