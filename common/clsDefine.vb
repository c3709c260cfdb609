''' <summary>
''' 共通定義。両ツールに同じファイルをコンパイルする(名前空間は各プロジェクトのルート名前空間)。
''' </summary>
Public Class clsDefine

    ''' <summary>顧客仮名名称の行(ｱ行～ﾜ行)ごとの LIKE パターン。clsSqlmdl.GetKokyakuName が添字 0～9 で使う。</summary>
    Public ReadOnly P_KANA_PARA() As String = {"[ｱ-ｵ]%", "[ｶ-ｺ]%", "[ｻ-ｿ]%", "[ﾀ-ﾄ]%", "[ﾅ-ﾉ]%", _
                                              "[ﾊ-ﾎ]%", "[ﾏ-ﾓ]%", "[ﾔ-ﾖ]%", "[ﾗ-ﾛ]%", "[ﾜ-ﾝ]%"}

    'パネルメーカー
    Public Structure PANEL_MAKER
        Public sPanelMaker As String            'パネルメーカーコード
        Public sPanelMakerName As String        'パネルメーカー名称
    End Structure

    'パネル情報
    Public Structure PANEL
        Public sPanelKata As String             'パネル形式
        Public sPanelMaker As String            'パネルメーカーコード
        Public fTanraku As Single               '短絡電流
        Public fKaihou As Single                '開放電圧
        Public fTyokuretu As Single             '直列抵抗
        Public fKyokusen As Single              '曲線因子
    End Structure

    '顧客情報
    Public Structure KOKYAKU
        Public sKokyakuNo As String             '顧客番号
        Public sKokyakuName As String           '顧客名称
        Public sKanaName As String              '顧客仮名名称
        Public sSetti As String                 '設置場所
        Public sSettibi As String               '設置日
        Public sYuubin As String                '郵便番号
        Public sJyuusyo As String               '住所
        Public sTel1 As String                  '電話番号１
        Public sTel2 As String                  '電話番号２
        Public sMail As String                  'メールアドレス
        Public sPanelMaker As String            'パネルメーカーコード
        Public sPanelKata As String             'パネル型式
        Public sPawakonMaker As String          'パワコンメーカー
        Public sTourokubi As String             '登録日
    End Structure

    '計測管理(CONVファイル用)
    Public Structure KEISOKU_DATA
        Public sCode As String                  '顧客番号
        Public sKeisokubi As String             '計測日
        Public sFileName As String              'ファイル名称
        Public sSyubetu As String               '種別
    End Structure

    '計測管理(一覧表示用)
    Public Structure KEISOKU
        Public sCode As String                  '顧客番号
        Public sKeisokubi As String             '計測日
        Public sFileName As String              'ファイル名称
        Public sKanjiName As String             '顧客名称
        Public sSyubetu As String               '種別
        Public sKanaName As String              '顧客仮名名称
        Public sKatasiki As String              'パネル型式
        Public sPanelMaker As String            'パネルメーカーコード
    End Structure

    '比較の基準となる計測
    Public Structure SENTAKU
        Public sKokyakuCode As String           '顧客番号
        Public sKeisokubi As String             '計測日
        Public sFileName As String              'ファイル名称
        Public sKatasiki As String              'パネル型式
        Public sSyubetu As String               '種別
    End Structure

End Class
