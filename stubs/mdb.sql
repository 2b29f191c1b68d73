-- Stand-in for the voting system's Access database (the MDB): schema and sample rows of the tables
-- that SynchroClient reads and writes, loaded into an SQLite file (see stubs/OleDb.vb). Dates are
-- 'yyyy-MM-dd HH:mm:ss' text. The 執行日 is today, and the sample times are some hours before now. 投票情報's columns are in the order of the CSV that is sent and received.
CREATE TABLE 選挙情報 (選挙ID INTEGER, 執行日 DATETIME);
CREATE TABLE 選挙人台帳 (個人番号 INTEGER, 投票区コード TEXT);
CREATE TABLE SENCOM (c_id TEXT, c_key TEXT, c_ad TEXT);
CREATE TABLE 汎用マスタ (ID TEXT, CodeI INTEGER, DataI INTEGER, DataS TEXT);
CREATE TABLE 投票情報 (
  個人番号 INTEGER, 名簿区分 TEXT, 執行日 DATETIME, 選挙ID INTEGER, 処理ID INTEGER, 取消日時 DATETIME, 受付区分 TEXT, 投票状態 TEXT,
  投票事由 TEXT, 名簿対照処理日時 DATETIME, 名簿対照処理端末 TEXT, 投票日 DATETIME, 投票方法 TEXT, 投票結果 TEXT, 投票場所 TEXT, 投票処理日時 DATETIME,
  投票処理端末 TEXT, 不在請求日 DATETIME, 不在請求方法 TEXT, 不在請求者区分 TEXT, 不在交付日 DATETIME, 不在交付方法 TEXT, 不在交付場所 TEXT, 不在交付処理日時 DATETIME,
  不在交付処理端末 TEXT, 不在受理日 DATETIME, 不在受理方法 TEXT, 不在受理結果 TEXT, 不在受理場所 TEXT, 不在受理処理日時 DATETIME, 不在受理処理端末 TEXT, 不在証明書発行 INTEGER,
  投票立会人１ TEXT, 投票立会人２ TEXT, 代理事由 TEXT, 代理補助者氏名１ TEXT, 代理補助者氏名２ TEXT, 返票事由 TEXT, 返票受付日 DATETIME, 返票受付場所 TEXT,
  返票受付処理日時 DATETIME, 返票受付処理端末 TEXT, 拒否理由 TEXT, 不在施設番号 TEXT, 不在交付一括処理ID INTEGER, 不在受理一括処理ID INTEGER, 不在返票一括処理ID INTEGER, カウンタ INTEGER,
  滞在地転送先郵便番号 TEXT, 滞在地転送先住所１ TEXT, 滞在地転送先住所２ TEXT, UpdateTime DATETIME, UpdateUser TEXT, 送信日時 DATETIME, 変更日時 DATETIME, 発表日時 DATETIME,
  発表送信日時 DATETIME, バーコード TEXT,
  PRIMARY KEY (個人番号, 名簿区分, 執行日, 選挙ID, 処理ID)
);

INSERT INTO 選挙情報 VALUES (1, date('now', 'localtime') || ' 00:00:00');
INSERT INTO 選挙人台帳 VALUES (1001, '001'), (1002, '001'), (1003, '001'), (1004, '001'), (1005, '001');
INSERT INTO SENCOM VALUES ('00', '02', '3');
INSERT INTO 汎用マスタ VALUES ('WKU00', 17, 1, 'zip0634');

-- unsent rows in state '7'
INSERT INTO 投票情報 (個人番号, 名簿区分, 執行日, 選挙ID, 処理ID, 投票状態, 投票場所, 変更日時, バーコード)
  VALUES (1001, '1', date('now', 'localtime') || ' 00:00:00', 1, 1, '7', '第一投票所', datetime('now', 'localtime', '-3 hours'), 'B1001'),
         (1002, '1', date('now', 'localtime') || ' 00:00:00', 1, 1, '7', '第一投票所', NULL, 'B1002');
-- changed after it was sent
INSERT INTO 投票情報 (個人番号, 名簿区分, 執行日, 選挙ID, 処理ID, 投票状態, 送信日時, 変更日時, バーコード)
  VALUES (1003, '1', date('now', 'localtime') || ' 00:00:00', 1, 1, '7', datetime('now', 'localtime', '-2 hours'), datetime('now', 'localtime', '-1 hours'), 'B1003');
-- another state (1), sent; and a state '7' row already sent and unchanged
INSERT INTO 投票情報 (個人番号, 名簿区分, 執行日, 選挙ID, 処理ID, 投票状態, 送信日時, 変更日時, バーコード)
  VALUES (1004, '1', date('now', 'localtime') || ' 00:00:00', 1, 1, '1', datetime('now', 'localtime', '-2 hours'), NULL, 'B1004'),
         (1005, '1', date('now', 'localtime') || ' 00:00:00', 1, 1, '7', datetime('now', 'localtime', '-2 hours'), datetime('now', 'localtime', '-4 hours'), 'B1005');
-- cancelled today, not yet sent
INSERT INTO 投票情報 (個人番号, 名簿区分, 執行日, 選挙ID, 処理ID, 取消日時, 投票状態, 変更日時, バーコード)
  VALUES (1006, '1', date('now', 'localtime') || ' 00:00:00', 1, 2, datetime('now', 'localtime', '-1 hours'), '1',
          datetime('now', 'localtime', '-1 hours'), 'B1006');
