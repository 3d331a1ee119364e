-- What a first start needs: the messages, one company's system row and one staff.
INSERT INTO msgmf (msgno, msg) VALUES
 (20, 'エラーが発生しました。'),
 (21, 'キャンセルしました。'),
 (22, '指定されたファイルは使用できません。'),
 (23, 'ファイルの種類が違います。'),
 (24, '印刷中です。'),
 (25, '印刷しました。'),
 (26, 'ＣＳＶ書出し中です。'),
 (27, 'ＣＳＶ書出しが終了しました。'),
 (28, 'ＰＤＦ書出し中です。'),
 (29, 'ＰＤＦ書出しを開始します。'),
 (90, '画面定義ファイルが読めません。終了します。');

INSERT INTO systmmf (kaisya, sirlock, hasu, sidengyo) VALUES (1, 20261130, 0, 0);

INSERT INTO tantomf (kaisya, cd, name, password, level) VALUES (1, 1, '担当者１', 0, 9);
