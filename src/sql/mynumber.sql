-- マイナンバー格納ファイル（SQLite）
-- DbNum: 社員SQ ごとのマイナンバー（自身、配偶者、扶養1～9）
CREATE TABLE DbNum (
    SQ INTEGER PRIMARY KEY,
    マイナンバー1 TEXT,
    マイナンバー2 TEXT,
    マイナンバー3 TEXT,
    配偶者_マイナンバー1 TEXT,
    配偶者_マイナンバー2 TEXT,
    配偶者_マイナンバー3 TEXT,
    扶養1_マイナンバー1 TEXT,
    扶養1_マイナンバー2 TEXT,
    扶養1_マイナンバー3 TEXT,
    扶養2_マイナンバー1 TEXT,
    扶養2_マイナンバー2 TEXT,
    扶養2_マイナンバー3 TEXT,
    扶養3_マイナンバー1 TEXT,
    扶養3_マイナンバー2 TEXT,
    扶養3_マイナンバー3 TEXT,
    扶養4_マイナンバー1 TEXT,
    扶養4_マイナンバー2 TEXT,
    扶養4_マイナンバー3 TEXT,
    扶養5_マイナンバー1 TEXT,
    扶養5_マイナンバー2 TEXT,
    扶養5_マイナンバー3 TEXT,
    扶養6_マイナンバー1 TEXT,
    扶養6_マイナンバー2 TEXT,
    扶養6_マイナンバー3 TEXT,
    扶養7_マイナンバー1 TEXT,
    扶養7_マイナンバー2 TEXT,
    扶養7_マイナンバー3 TEXT,
    扶養8_マイナンバー1 TEXT,
    扶養8_マイナンバー2 TEXT,
    扶養8_マイナンバー3 TEXT,
    扶養9_マイナンバー1 TEXT,
    扶養9_マイナンバー2 TEXT,
    扶養9_マイナンバー3 TEXT
);

-- DbCtl: 発行済みSQ と識別ID
CREATE TABLE DbCtl (
    ID INTEGER PRIMARY KEY,
    発行済みSQ INTEGER,
    識別ID INTEGER
);

INSERT INTO DbCtl VALUES (1, 0, NULL);
