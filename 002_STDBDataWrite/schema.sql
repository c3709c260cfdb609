-- データベースのスキーマ(clsSqlmdl が読み書きする4テーブル)。
-- SQL Server と SQLite(stubs の SQL Server Express スタンドイン)の両方で実行できる形で書く。

-- パネルメーカー
CREATE TABLE M_パネルメーカー (
    パネルメーカーコード NVARCHAR(4) NOT NULL PRIMARY KEY,
    パネルメーカー名称 NVARCHAR(50) NOT NULL
);

-- パネル情報(列順は clsSqlmdl.UpdatePanelKatasiki の INSERT の順)
CREATE TABLE M_パネル情報 (
    パネル形式 NVARCHAR(50) NOT NULL PRIMARY KEY,
    パネルメーカーコード NVARCHAR(4) NOT NULL,
    短絡電流 REAL NULL,
    開放電圧 REAL NULL,
    直列抵抗 REAL NULL,
    曲線因子 REAL NULL
);

-- 顧客情報(列順は clsSqlmdl.UpdateKokyaku の INSERT の順)
CREATE TABLE M_顧客情報 (
    顧客番号 NVARCHAR(4) NOT NULL PRIMARY KEY,
    顧客名称 NVARCHAR(50) NOT NULL,
    顧客仮名名称 NVARCHAR(50) NOT NULL,
    設置場所 NVARCHAR(100) NOT NULL,
    設置日 NVARCHAR(10) NULL,
    郵便番号 NVARCHAR(8) NOT NULL,
    住所 NVARCHAR(100) NOT NULL,
    電話番号１ NVARCHAR(20) NOT NULL,
    電話番号２ NVARCHAR(20) NOT NULL,
    メールアドレス NVARCHAR(100) NOT NULL,
    パネルメーカーコード NVARCHAR(4) NOT NULL,
    パネル型式 NVARCHAR(50) NULL,
    パワコンメーカー NVARCHAR(50) NOT NULL,
    登録日 NVARCHAR(10) NOT NULL
);

-- 計測管理(ＣＳＶファイルは CSV ファイルのバイト列そのもの)
CREATE TABLE T_計測管理 (
    顧客番号 NVARCHAR(4) NOT NULL,
    計測日 NVARCHAR(10) NOT NULL,
    ファイル名称 NVARCHAR(100) NOT NULL,
    ＣＳＶファイル IMAGE NULL,
    種別 NVARCHAR(2) NOT NULL,
    登録日 NVARCHAR(10) NOT NULL,
    PRIMARY KEY (顧客番号, 計測日, ファイル名称)
);
