Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' CONV/DATA テーブルファイルの書き込み(SaveCnv*Tbl)と読み込み(Set*Tbl)。
''' 1テーブル1ファイル(UTF-8 の CSV、全項目を "" で囲む)、1行1レコード、項目は構造体のメンバー順。
''' </summary>
Public Class clsDataAccess

    ''' <summary>
    ''' Each name is joined to sPath by plain concatenation, so every sPath passed in must already
    ''' end with a folder separator.
    ''' </summary>
    Private Const MAKER_TBL As String = "MakerTbl.csv"
    Private Const PANEL_TBL As String = "PanelTbl.csv"
    Private Const KOKYAKU_TBL As String = "KokyakuTbl.csv"
    Private Const SOKUTEI_TBL As String = "SokuteiTbl.csv"

#Region " 書き込み "

    ''' <summary>パネルメーカーテーブル書き込み</summary>
    Public Function SaveCnvMakerTbl(ByVal sPath As String, ByVal sArrMaker As ArrayList) As Boolean
        ' The order of this array is the column order of the file; SetMakerTbl reads the same
        ' positions by index, so the two must change together.
        Return SaveTbl(Of clsDefine.PANEL_MAKER)(sPath, MAKER_TBL, sArrMaker, _
            Function(u) {u.sPanelMaker, u.sPanelMakerName})
    End Function

    ''' <summary>パネル情報テーブル書き込み</summary>
    Public Function SaveCnvPanelTbl(ByVal sPath As String, ByVal sArrPanel As ArrayList) As Boolean
        ' Format "R" with the invariant culture writes a value that Single.Parse in SetPanelTbl
        ' reads back exactly, with a period as decimal mark whatever the machine's culture; 0.25
        ' is written as 0.25, never 0,25.
        Return SaveTbl(Of clsDefine.PANEL)(sPath, PANEL_TBL, sArrPanel, _
            Function(u) {u.sPanelKata, u.sPanelMaker, _
                         u.fTanraku.ToString("R", CultureInfo.InvariantCulture), _
                         u.fKaihou.ToString("R", CultureInfo.InvariantCulture), _
                         u.fTyokuretu.ToString("R", CultureInfo.InvariantCulture), _
                         u.fKyokusen.ToString("R", CultureInfo.InvariantCulture)})
    End Function

    ''' <summary>顧客情報テーブル書き込み</summary>
    Public Function SaveCnvKokyakuTbl(ByVal sPath As String, ByVal sArrKokyaku As ArrayList) As Boolean
        ' Fourteen columns, read back as indexes 0 to 13 in SetKokyakuTbl.
        Return SaveTbl(Of clsDefine.KOKYAKU)(sPath, KOKYAKU_TBL, sArrKokyaku, _
            Function(u) {u.sKokyakuNo, u.sKokyakuName, u.sKanaName, u.sSetti, u.sSettibi, u.sYuubin, u.sJyuusyo, _
                         u.sTel1, u.sTel2, u.sMail, u.sPanelMaker, u.sPanelKata, u.sPawakonMaker, u.sTourokubi})
    End Function

    ''' <summary>計測管理テーブル書き込み</summary>
    Public Function SaveCnvSokuteiTbl(ByVal sPath As String, ByVal sArrSokutei As ArrayList) As Boolean
        Return SaveTbl(Of clsDefine.KEISOKU_DATA)(sPath, SOKUTEI_TBL, sArrSokutei, _
            Function(u) {u.sCode, u.sKeisokubi, u.sFileName, u.sSyubetu})
    End Function

    ''' <summary>フォルダー sPath(末尾 \)にファイル sFile を作り、sArrTbl を1行1レコードで書く。</summary>
    Private Function SaveTbl(Of T)(ByVal sPath As String, ByVal sFile As String, ByVal sArrTbl As ArrayList, _
                                   ByVal toFields As Func(Of T, String())) As Boolean
        Try
            ' Makes sPath and any missing parent folders; an existing folder is left as it is.
            Directory.CreateDirectory(sPath)
            ' False overwrites any earlier file; Encoding.UTF8 writes a byte order mark at its
            ' start.
            Using sw As New StreamWriter(sPath & sFile, False, Encoding.UTF8)
                ' Each item is cast to T, so an item of another type throws; any error from here
                ' on returns False with the file already emptied and only the rows before it
                ' written.
                For Each uRecord As T In sArrTbl
                    ' s & "" turns Nothing into an empty field, and each quote is doubled inside
                    ' the enclosing quotes: the name B,"社_ becomes "B,""社_", its comma kept inside
                    ' the field.
                    sw.WriteLine(String.Join(",", toFields(uRecord).Select(Function(s) """" & Replace(s & "", """", """""") & """")))
                Next
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region " 読み込み "

    ''' <summary>パネルメーカーテーブル読み込み</summary>
    Public Function SetMakerTbl(ByVal sPath As String, ByVal sArrMaker As ArrayList) As Boolean
        Return SetTbl(sPath, MAKER_TBL, sArrMaker, _
            Function(f) New clsDefine.PANEL_MAKER With {.sPanelMaker = f(0), .sPanelMakerName = f(1)})
    End Function

    ''' <summary>パネル情報テーブル読み込み</summary>
    Public Function SetPanelTbl(ByVal sPath As String, ByVal sArrPanel As ArrayList) As Boolean
        Return SetTbl(sPath, PANEL_TBL, sArrPanel, _
            Function(f) New clsDefine.PANEL With {.sPanelKata = f(0), .sPanelMaker = f(1), _
                .fTanraku = Single.Parse(f(2), CultureInfo.InvariantCulture), _
                .fKaihou = Single.Parse(f(3), CultureInfo.InvariantCulture), _
                .fTyokuretu = Single.Parse(f(4), CultureInfo.InvariantCulture), _
                .fKyokusen = Single.Parse(f(5), CultureInfo.InvariantCulture)})
    End Function

    ''' <summary>顧客情報テーブル読み込み</summary>
    Public Function SetKokyakuTbl(ByVal sPath As String, ByVal sArrKokyaku As ArrayList) As Boolean
        Return SetTbl(sPath, KOKYAKU_TBL, sArrKokyaku, _
            Function(f) New clsDefine.KOKYAKU With {.sKokyakuNo = f(0), .sKokyakuName = f(1), .sKanaName = f(2), _
                .sSetti = f(3), .sSettibi = f(4), .sYuubin = f(5), .sJyuusyo = f(6), .sTel1 = f(7), .sTel2 = f(8), _
                .sMail = f(9), .sPanelMaker = f(10), .sPanelKata = f(11), .sPawakonMaker = f(12), .sTourokubi = f(13)})
    End Function

    ''' <summary>計測管理テーブル読み込み</summary>
    Public Function SetSokuteiTbl(ByVal sPath As String, ByVal sArrSokutei As ArrayList) As Boolean
        Return SetTbl(sPath, SOKUTEI_TBL, sArrSokutei, _
            Function(f) New clsDefine.KEISOKU_DATA With {.sCode = f(0), .sKeisokubi = f(1), .sFileName = f(2), .sSyubetu = f(3)})
    End Function

    ''' <summary>
    ''' フォルダー sPath のファイル sFile を読み、sArrTbl を空にしてから1行1レコードで入れる。
    ''' ファイルが読めなければ False(sArrTbl はそのまま)。
    ''' </summary>
    Private Function SetTbl(ByVal sPath As String, ByVal sFile As String, ByVal sArrTbl As ArrayList, _
                            ByVal toRecord As Func(Of String(), Object)) As Boolean
        ' All rows are collected before sArrTbl is touched, so a file that cannot be opened or
        ' parsed leaves the caller's list unchanged.
        Dim sRows As New List(Of String())

        Try
            ' A missing file or a malformed quoted line throws here and gives False.
            Using parser As New TextFieldParser(sPath & sFile, Encoding.UTF8)
                parser.SetDelimiters(",")
                parser.HasFieldsEnclosedInQuotes = True
                ' Spaces around a value are kept exactly as written.
                parser.TrimWhiteSpace = False
                ' TextFieldParser skips blank lines, so an empty file yields no rows and still
                ' returns True.
                While Not parser.EndOfData
                    sRows.Add(parser.ReadFields())
                End While
            End Using
        Catch ex As Exception
            Return False
        End Try

        sArrTbl.Clear()
        For Each sFields As String() In sRows
            ' toRecord runs outside the Try: a row with too few fields or a panel value
            ' Single.Parse rejects throws to the caller, with sArrTbl already cleared and holding
            ' only the earlier rows.
            sArrTbl.Add(toRecord(sFields))
        Next
        Return True
    End Function

#End Region

#Region " 最大コード "

    ''' <summary>パネルメーカーコードの最大値。空のリストは "0000"。</summary>
    Public Function GetMakerMaxCode(ByRef sCode As String, ByVal sArrMaker As ArrayList) As Boolean
        ' Items that are not PANEL_MAKER make Cast throw; otherwise the result is always True.
        sCode = MaxCode(sArrMaker.Cast(Of clsDefine.PANEL_MAKER).Select(Function(u) u.sPanelMaker))
        Return True
    End Function

    ''' <summary>顧客番号の最大値。空のリストは "0000"。</summary>
    Public Function GetKokyakuMaxCode(ByRef sCode As String, ByVal sArrKokyaku As ArrayList) As Boolean
        sCode = MaxCode(sArrKokyaku.Cast(Of clsDefine.KOKYAKU).Select(Function(u) u.sKokyakuNo))
        Return True
    End Function

    ''' <summary>コードの最大値(DB の MAX と同じく文字列として比較)。</summary>
    Private Function MaxCode(ByVal sCodes As IEnumerable(Of String)) As String
        ' Starting at "0000" gives the empty-list result and means no code ordering at or below
        ' "0000" is ever returned.
        Dim sMax As String = "0000"
        For Each sCode As String In sCodes
            ' Ordinal comparison matches numeric order only for zero-padded codes of equal length:
            ' "0012" beats "0003", but "999" would beat "1000" because '9' sorts after '1'.
            If String.CompareOrdinal(sCode, sMax) > 0 Then
                sMax = sCode
            End If
        Next
        Return sMax
    End Function

#End Region

End Class
