Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' CONV/DATA テーブルファイルの書き込み(SaveCnv*Tbl)と読み込み(Set*Tbl)。
''' 1テーブル1ファイル(UTF-8 の CSV、全項目を "" で囲む)、1行1レコード、項目は構造体のメンバー順。
''' </summary>
Public Class clsDataAccess

    Private Const MAKER_TBL As String = "MakerTbl.csv"
    Private Const PANEL_TBL As String = "PanelTbl.csv"
    Private Const KOKYAKU_TBL As String = "KokyakuTbl.csv"
    Private Const SOKUTEI_TBL As String = "SokuteiTbl.csv"

#Region " 書き込み "

    ''' <summary>パネルメーカーテーブル書き込み</summary>
    Public Function SaveCnvMakerTbl(ByVal sPath As String, ByVal sArrMaker As ArrayList) As Boolean
        Dim sRows As New List(Of String())
        For Each uMaker As clsDefine.PANEL_MAKER In sArrMaker
            sRows.Add({uMaker.sPanelMaker, uMaker.sPanelMakerName})
        Next
        Return SaveTbl(sPath, MAKER_TBL, sRows)
    End Function

    ''' <summary>パネル情報テーブル書き込み</summary>
    Public Function SaveCnvPanelTbl(ByVal sPath As String, ByVal sArrPanel As ArrayList) As Boolean
        Dim sRows As New List(Of String())
        For Each uPanel As clsDefine.PANEL In sArrPanel
            sRows.Add({uPanel.sPanelKata, uPanel.sPanelMaker, _
                       uPanel.fTanraku.ToString("R", CultureInfo.InvariantCulture), _
                       uPanel.fKaihou.ToString("R", CultureInfo.InvariantCulture), _
                       uPanel.fTyokuretu.ToString("R", CultureInfo.InvariantCulture), _
                       uPanel.fKyokusen.ToString("R", CultureInfo.InvariantCulture)})
        Next
        Return SaveTbl(sPath, PANEL_TBL, sRows)
    End Function

    ''' <summary>顧客情報テーブル書き込み</summary>
    Public Function SaveCnvKokyakuTbl(ByVal sPath As String, ByVal sArrKokyaku As ArrayList) As Boolean
        Dim sRows As New List(Of String())
        For Each uKokyaku As clsDefine.KOKYAKU In sArrKokyaku
            With uKokyaku
                sRows.Add({.sKokyakuNo, .sKokyakuName, .sKanaName, .sSetti, .sSettibi, .sYuubin, .sJyuusyo, _
                           .sTel1, .sTel2, .sMail, .sPanelMaker, .sPanelKata, .sPawakonMaker, .sTourokubi})
            End With
        Next
        Return SaveTbl(sPath, KOKYAKU_TBL, sRows)
    End Function

    ''' <summary>計測管理テーブル書き込み</summary>
    Public Function SaveCnvSokuteiTbl(ByVal sPath As String, ByVal sArrSokutei As ArrayList) As Boolean
        Dim sRows As New List(Of String())
        For Each uSokutei As clsDefine.KEISOKU_DATA In sArrSokutei
            sRows.Add({uSokutei.sCode, uSokutei.sKeisokubi, uSokutei.sFileName, uSokutei.sSyubetu})
        Next
        Return SaveTbl(sPath, SOKUTEI_TBL, sRows)
    End Function

    ''' <summary>フォルダー sPath(末尾 \)にファイル sFile を作り、sRows を1行1レコードで書く。</summary>
    Private Function SaveTbl(ByVal sPath As String, ByVal sFile As String, ByVal sRows As List(Of String())) As Boolean
        Dim sLine As New StringBuilder

        Try
            Directory.CreateDirectory(sPath)
            Using sw As New StreamWriter(sPath & sFile, False, Encoding.UTF8)
                For Each sFields As String() In sRows
                    sLine.Clear()
                    For iCnt As Integer = 0 To sFields.Length - 1
                        If iCnt > 0 Then
                            sLine.Append(",")
                        End If
                        sLine.Append("""" & Replace(sFields(iCnt) & "", """", """""") & """")
                    Next
                    sw.WriteLine(sLine.ToString())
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
        Dim sRows As List(Of String()) = ReadTbl(sPath, MAKER_TBL)
        Dim uMaker As clsDefine.PANEL_MAKER

        If sRows Is Nothing Then
            Return False
        End If
        sArrMaker.Clear()
        For Each sFields As String() In sRows
            uMaker.sPanelMaker = sFields(0)
            uMaker.sPanelMakerName = sFields(1)
            sArrMaker.Add(uMaker)
        Next
        Return True
    End Function

    ''' <summary>パネル情報テーブル読み込み</summary>
    Public Function SetPanelTbl(ByVal sPath As String, ByVal sArrPanel As ArrayList) As Boolean
        Dim sRows As List(Of String()) = ReadTbl(sPath, PANEL_TBL)
        Dim uPanel As clsDefine.PANEL

        If sRows Is Nothing Then
            Return False
        End If
        sArrPanel.Clear()
        For Each sFields As String() In sRows
            uPanel.sPanelKata = sFields(0)
            uPanel.sPanelMaker = sFields(1)
            uPanel.fTanraku = Single.Parse(sFields(2), CultureInfo.InvariantCulture)
            uPanel.fKaihou = Single.Parse(sFields(3), CultureInfo.InvariantCulture)
            uPanel.fTyokuretu = Single.Parse(sFields(4), CultureInfo.InvariantCulture)
            uPanel.fKyokusen = Single.Parse(sFields(5), CultureInfo.InvariantCulture)
            sArrPanel.Add(uPanel)
        Next
        Return True
    End Function

    ''' <summary>顧客情報テーブル読み込み</summary>
    Public Function SetKokyakuTbl(ByVal sPath As String, ByVal sArrKokyaku As ArrayList) As Boolean
        Dim sRows As List(Of String()) = ReadTbl(sPath, KOKYAKU_TBL)
        Dim uKokyaku As clsDefine.KOKYAKU

        If sRows Is Nothing Then
            Return False
        End If
        sArrKokyaku.Clear()
        For Each sFields As String() In sRows
            With uKokyaku
                .sKokyakuNo = sFields(0)
                .sKokyakuName = sFields(1)
                .sKanaName = sFields(2)
                .sSetti = sFields(3)
                .sSettibi = sFields(4)
                .sYuubin = sFields(5)
                .sJyuusyo = sFields(6)
                .sTel1 = sFields(7)
                .sTel2 = sFields(8)
                .sMail = sFields(9)
                .sPanelMaker = sFields(10)
                .sPanelKata = sFields(11)
                .sPawakonMaker = sFields(12)
                .sTourokubi = sFields(13)
            End With
            sArrKokyaku.Add(uKokyaku)
        Next
        Return True
    End Function

    ''' <summary>計測管理テーブル読み込み</summary>
    Public Function SetSokuteiTbl(ByVal sPath As String, ByVal sArrSokutei As ArrayList) As Boolean
        Dim sRows As List(Of String()) = ReadTbl(sPath, SOKUTEI_TBL)
        Dim uSokutei As clsDefine.KEISOKU_DATA

        If sRows Is Nothing Then
            Return False
        End If
        sArrSokutei.Clear()
        For Each sFields As String() In sRows
            uSokutei.sCode = sFields(0)
            uSokutei.sKeisokubi = sFields(1)
            uSokutei.sFileName = sFields(2)
            uSokutei.sSyubetu = sFields(3)
            sArrSokutei.Add(uSokutei)
        Next
        Return True
    End Function

    ''' <summary>フォルダー sPath のファイル sFile の全レコードを読む。読めなければ Nothing。</summary>
    Private Function ReadTbl(ByVal sPath As String, ByVal sFile As String) As List(Of String())
        Dim sRows As New List(Of String())

        Try
            Using parser As New TextFieldParser(sPath & sFile, Encoding.UTF8)
                parser.SetDelimiters(",")
                parser.HasFieldsEnclosedInQuotes = True
                parser.TrimWhiteSpace = False
                While Not parser.EndOfData
                    sRows.Add(parser.ReadFields())
                End While
            End Using
            Return sRows
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region " 最大コード "

    ''' <summary>パネルメーカーコードの最大値。空のリストは "0000"。</summary>
    Public Function GetMakerMaxCode(ByRef sCode As String, ByVal sArrMaker As ArrayList) As Boolean
        sCode = "0000"
        For Each uMaker As clsDefine.PANEL_MAKER In sArrMaker
            If String.CompareOrdinal(uMaker.sPanelMaker, sCode) > 0 Then
                sCode = uMaker.sPanelMaker
            End If
        Next
        Return True
    End Function

    ''' <summary>顧客番号の最大値。空のリストは "0000"。</summary>
    Public Function GetKokyakuMaxCode(ByRef sCode As String, ByVal sArrKokyaku As ArrayList) As Boolean
        sCode = "0000"
        For Each uKokyaku As clsDefine.KOKYAKU In sArrKokyaku
            If String.CompareOrdinal(uKokyaku.sKokyakuNo, sCode) > 0 Then
                sCode = uKokyaku.sKokyakuNo
            End If
        Next
        Return True
    End Function

#End Region

End Class
