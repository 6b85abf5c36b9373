-- MT2353 仕入先店舗別仕入推移表: schema (PostgreSQL) and the messages the program shows.
-- Codes are integer (MAKER bigint), dates yyyyMMdd integer, amounts numeric.

CREATE TABLE SYSTM (KAISYA integer PRIMARY KEY, HAJIME integer NOT NULL DEFAULT 4, SIME integer NOT NULL DEFAULT 0);
CREATE TABLE SNAME (KAISYA integer NOT NULL, MAIN integer NOT NULL, SUB bigint NOT NULL, NM varchar(40) NOT NULL DEFAULT '',
                    NM2 varchar(40) NOT NULL DEFAULT '', VALUE1 numeric NOT NULL DEFAULT 0, VALUE2 numeric NOT NULL DEFAULT 0,
                    PRIMARY KEY (KAISYA, MAIN, SUB));
CREATE TABLE TENPO (KAISYA integer NOT NULL, CD integer NOT NULL, NM varchar(40) NOT NULL DEFAULT '',
                    GYOUTAICD integer NOT NULL DEFAULT 0, PRIMARY KEY (KAISYA, CD));
CREATE TABLE SIIRE (KAISYA integer NOT NULL, CD integer NOT NULL, NM varchar(40) NOT NULL DEFAULT '', PRIMARY KEY (KAISYA, CD));
CREATE TABLE TANTO (KAISYA integer NOT NULL, CD integer NOT NULL, NM varchar(40) NOT NULL DEFAULT '', PRIMARY KEY (KAISYA, CD));
CREATE TABLE BUMON (KAISYA integer NOT NULL, CD integer NOT NULL, NM varchar(40) NOT NULL DEFAULT '', PRIMARY KEY (KAISYA, CD));
CREATE TABLE MAKER (KAISYA integer NOT NULL, CD bigint NOT NULL, NM varchar(40) NOT NULL DEFAULT '', PRIMARY KEY (KAISYA, CD));
CREATE TABLE MSG (NO integer PRIMARY KEY, MSG varchar(200) NOT NULL);

-- One purchase line each: KOSU quantity, DKEI cost amount (下代), UKEI retail amount (上代).
CREATE TABLE SIRDATA (KAISYA integer NOT NULL, SIRDATE integer NOT NULL, TENPO integer NOT NULL DEFAULT 0,
                      SIIRE integer NOT NULL DEFAULT 0, DAIBUN integer NOT NULL DEFAULT 0, BUNRUI integer NOT NULL DEFAULT 0,
                      BUMON integer NOT NULL DEFAULT 0, MAKER bigint NOT NULL DEFAULT 0, KISETU integer NOT NULL DEFAULT 0,
                      COLOR integer NOT NULL DEFAULT 0, SIZE integer NOT NULL DEFAULT 0, TENPO1 integer NOT NULL DEFAULT 0,
                      KOSU numeric NOT NULL DEFAULT 0, DKEI numeric NOT NULL DEFAULT 0, UKEI numeric NOT NULL DEFAULT 0);
CREATE INDEX SIRDATA_IX ON SIRDATA (KAISYA, SIRDATE);

-- The purchase budget.
CREATE TABLE YOSAN (KAISYA integer NOT NULL, YOSDATE integer NOT NULL, TENPO integer NOT NULL DEFAULT 0,
                    SIIRE integer NOT NULL DEFAULT 0, S_DKEI numeric NOT NULL DEFAULT 0);

INSERT INTO SYSTM VALUES (1, 4, 0);

INSERT INTO MSG VALUES
 (15, '該当するデータがありません。'),
 (17, '入力に誤りがあります。修正してください。'),
 (20, 'ファイルの書込みに失敗しました。'),
 (21, 'ファイルの書出しを中止しました。'),
 (22, 'ファイルの種類が正しくありません。'),
 (24, '印刷を開始しました。'),
 (25, '印刷が終了しました。'),
 (26, 'ＣＳＶファイルを書出し中です。'),
 (27, 'ＣＳＶファイルの書出しが終了しました。'),
 (28, 'ＰＤＦ出力の準備中です。'),
 (29, 'ＰＤＦファイルを作成中です。'),
 (36, '担当者が登録されていません。'),
 (37, '集計中です。しばらくお待ちください。'),
 (90, '画面定義ファイルが読めません。');
