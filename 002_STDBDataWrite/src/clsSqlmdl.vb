' Wraps the SQL the program runs against one local SQL Server database, grouped by table: M_顧客情報,
' M_パネルメーカー, M_パネル情報 and T_計測管理. Each public method builds a statement by string concatenation,
' quoting text through EscSql, and passes it to the single clsDbAccess object made in the
' constructor: GetDataSet for reads, NoQueExecuteNonQuerySC for writes. Results come back as a
' Boolean plus ByRef values, arrays or ArrayLists. A failed GetDataSet call always copies clsDBO's
' LastErrInf and ErrMsg into this object's public fields. The Update methods count matching rows
' to choose INSERT or UPDATE, and the RecoverCSV methods write stored file contents back to disk.
Imports System.Data.SqlClient
Imports System.IO

Public Class clsSqlmdl

    ''' <summary>
    ''' LastErrInf and ErrMsg hold error details copied from clsDBO after a failed call. Nothing in
    ''' this class clears them, so after a later successful call they still hold the last failure.
    ''' They are only meaningful right after a method reports failure, and even then some write
    ''' paths report through sMsg instead.
    ''' </summary>
    Public LastErrInf As String
    Public ErrMsg As String
    ''' <summary>
    ''' The one data access object shared by every method. Its connection settings are fixed in the
    ''' constructor, so every query and write goes to the same database.
    ''' </summary>
    Private clsDBO As clsDbAccess

    ''' <summary>
    ''' Sets the connection before anything else can run: a local SQL Express instance that attaches
    ''' a database file by path and uses Windows integrated security. Every method depends on these
    ''' settings, so an instance must come from this constructor before use. The DBMSTyep value is
    ''' handed to clsDbAccess as it stands.
    ''' </summary>
    Public Sub New()
        clsDBO = New clsDbAccess
        With clsDBO
            .DbConnectionStr = "Data Source=.\SQLEXPRESS;AttachDbFilename=C:\TRACE_PC\MSSQL\TRACE_PC.mdf;Initial Catalog=TRACE_PC;Integrated Security=True"
            .DBMSTyep = "1"
        End With
    End Sub

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a '...' literal in the built SQL. For
    ''' example ab'c becomes ab''c, which SQL Server reads back as ab'c. It leaves LIKE wildcards
    ''' such as % and _ alone, so values placed after LIKE keep their pattern meaning.
    ''' </summary>
    Private Function EscSql(ByVal sValue As String) As String
        EscSql = Replace(sValue, "'", "''")
    End Function

#Region "関数 - 顧客 "
    '------------------------------------------------------------------------------------------------------------------
    '   顧客用SQL実行関数群
    '------------------------------------------------------------------------------------------------------------------
    Public Function GetKokyakuMaxCode(ByRef sCode As String) As Boolean
        ' Reads the largest 顧客番号 into sCode. MAX without GROUP BY yields exactly one row when the
        ' query succeeds, so the row check passes and the method returns True. On an empty table
        ' that row holds NULL and sCode becomes "0000". sCode is left unchanged, and False is
        ' returned, only when GetDataSet fails.
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim bRet As Boolean

        bRet = False

        sSQL = "SELECT MAX(顧客番号) AS 顧客番号 "
        sSQL = sSQL & "FROM M_顧客情報 "
        sSQL = sSQL & "ORDER BY 顧客番号 "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                If IsDBNull(dsDataSet.Tables(0).Rows(0).Item("顧客番号")) = True Then
                    sCode = "0000"
                Else
                    ' The value is converted to String implicitly, so the column reaches the
                    ' caller as text in its default string form.
                    sCode = dsDataSet.Tables(0).Rows(0).Item("顧客番号")
                End If
                bRet = True
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetKokyakuMaxCode = bRet
    End Function


    ''' <summary>
    ''' Appends "顧客番号,顧客名称" strings to sArrLst for each customer whose 顧客仮名名称 matches the LIKE
    ''' pattern that clsDefine.P_KANA_PARA gives for iIdx, sorted by 顧客仮名名称. sArrLst must already
    ''' exist and is not cleared, so a caller reusing a list mixes old and new entries. The method
    ''' returns True whenever the query runs, with or without matches, and False only when
    ''' GetDataSet fails.
    ''' </summary>
    Public Function GetKokyakuName(ByVal iIdx As Integer, _
                                  ByRef sArrLst As ArrayList) As Boolean

        Dim tDefine As New clsDefine
        Dim dsDataSet As New DataSet
        Dim sSQL As String, sPName As String
        Dim iCount As Integer, bRet As Boolean

        bRet = False
        ' The returned text is used as a LIKE pattern, so any % or _ in it acts as a wildcard.
        ' EscSql only doubles its quotes.
        sPName = tDefine.P_KANA_PARA(iIdx)
        sSQL = "SELECT 顧客番号, 顧客名称 "
        sSQL = sSQL & "FROM M_顧客情報 "
        sSQL = sSQL & "WHERE 顧客仮名名称 LIKE '" & EscSql(sPName) & "' "
        ' For iIdx 9 only, a second LIKE is ORed in so that names beginning with ｦ are listed too.
        ' No parentheses group the two conditions, so a condition appended later with AND would
        ' bind only to this OR branch.
        If iIdx = 9 Then
            sSQL = sSQL & " OR 顧客仮名名称 LIKE 'ｦ%' "
        End If
        sSQL = sSQL & "ORDER BY 顧客仮名名称"

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    ' Each entry joins code and name with a comma. A caller splitting on the first
                    ' comma gets the code first, but a name that itself contains a comma adds more
                    ' parts.
                    sArrLst.Add(dsDataSet.Tables(0).Rows(iCount).Item("顧客番号") & "," & dsDataSet.Tables(0).Rows(iCount).Item("顧客名称"))
                Next
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
            ' Jumps past the line that sets bRet, so the method returns False.
            GoTo GetKokyakuName_Exit
        End If

        bRet = True
GetKokyakuName_Exit:
        GetKokyakuName = bRet
    End Function


    ''' <summary>
    ''' Fills the passed KOKYAKU from the M_顧客情報 row whose 顧客番号 equals tKokyaku.sKokyakuNo. The
    ''' parameter is ByRef because the same value carries the key in and the fields out. With no
    ''' matching row the method returns False and leaves tKokyaku as it was given.
    ''' </summary>
    Public Function GetKokyakuInf(ByRef tKokyaku As clsDefine.KOKYAKU) As Boolean
        Dim tDefine As New clsDefine
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim bRet As Boolean

        bRet = False
        sSQL = "SELECT * "
        sSQL = sSQL & "FROM M_顧客情報 "
        sSQL = sSQL & "WHERE 顧客番号 = '" & EscSql(tKokyaku.sKokyakuNo) & "'"

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                tKokyaku.sKokyakuNo = dsDataSet.Tables(0).Rows(0).Item("顧客番号")
                tKokyaku.sKokyakuName = dsDataSet.Tables(0).Rows(0).Item("顧客名称")
                tKokyaku.sKanaName = dsDataSet.Tables(0).Rows(0).Item("顧客仮名名称")
                tKokyaku.sSetti = dsDataSet.Tables(0).Rows(0).Item("設置場所")
                ' Only 設置日 is tested for DBNull and mapped to an empty string. This mirrors
                ' UpdateKokyaku, which writes NULL for a blank sSettibi, so a saved blank date
                ' reads back as blank. Every other column is assigned directly and needs a
                ' non-NULL value.
                If Not IsDBNull(dsDataSet.Tables(0).Rows(0).Item("設置日")) Then
                    tKokyaku.sSettibi = dsDataSet.Tables(0).Rows(0).Item("設置日")
                Else
                    tKokyaku.sSettibi = ""
                End If
                tKokyaku.sYuubin = dsDataSet.Tables(0).Rows(0).Item("郵便番号")
                tKokyaku.sJyuusyo = dsDataSet.Tables(0).Rows(0).Item("住所")
                tKokyaku.sTel1 = dsDataSet.Tables(0).Rows(0).Item("電話番号１")
                tKokyaku.sTel2 = dsDataSet.Tables(0).Rows(0).Item("電話番号２")
                tKokyaku.sMail = dsDataSet.Tables(0).Rows(0).Item("メールアドレス")
                tKokyaku.sPanelMaker = dsDataSet.Tables(0).Rows(0).Item("パネルメーカーコード")
                tKokyaku.sPanelKata = dsDataSet.Tables(0).Rows(0).Item("パネル型式")
                tKokyaku.sPawakonMaker = dsDataSet.Tables(0).Rows(0).Item("パワコンメーカー")
                tKokyaku.sTourokubi = dsDataSet.Tables(0).Rows(0).Item("登録日")
                bRet = True
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetKokyakuInf = bRet
    End Function


    ''' <summary>
    ''' Saves a customer as an upsert keyed on 顧客番号: a COUNT query decides between INSERT and
    ''' UPDATE, then one statement runs. sMsg is cleared on entry and gets a fixed message when the
    ''' count yields no row or the write fails. When the count query itself fails, sMsg stays empty
    ''' and the details go to LastErrInf and ErrMsg instead.
    ''' </summary>
    Public Function UpdateKokyaku(ByVal tKokyaku As clsDefine.KOKYAKU, ByRef sMsg As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String, sType As String
        Dim iCount As Integer, bRet As Boolean

        bRet = False
        sMsg = ""
        sType = ""
        sSQL = "SELECT COUNT(*) AS 件数 "
        sSQL = sSQL & "FROM M_顧客情報 "
        sSQL = sSQL & "WHERE 顧客番号 = '" & EscSql(tKokyaku.sKokyakuNo) & "'"

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    ' COUNT(*) returns one row, so this loop runs once, and a count above 0 means
                    ' the key exists. For example, a count of 1 gives "UPDATE" and a count of 0
                    ' gives "INSERT".
                    If dsDataSet.Tables(0).Rows(iCount).Item("件数") > 0 Then
                        sType = "UPDATE"
                    Else
                        sType = "INSERT"
                    End If

                Next
            Else
                ' If the count result has no row, a fixed message is set and nothing is written.
                sMsg = "顧客情報 登録時エラー"
                GoTo UpdateKokyaku_Exit
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
            GoTo UpdateKokyaku_Exit
        End If

        ' Reaching this point means the loop ran at least once, so sType is either "INSERT" or
        ' "UPDATE". If it were still empty, no branch would run and the method would return False
        ' with an empty sMsg.
        Select Case sType
            Case "INSERT"

                ' The INSERT names no columns, so its 14 values, sKokyakuNo through sTourokubi in
                ' the order below, must match the table's column order exactly. A column added to
                ' M_顧客情報 would make this statement fail.
                sSQL = "INSERT INTO M_顧客情報 " & _
                        "VALUES( "
                sSQL = sSQL & "'" & EscSql(tKokyaku.sKokyakuNo) & "', "
                sSQL = sSQL & "'" & EscSql(tKokyaku.sKokyakuName) & "', "
                sSQL = sSQL & "'" & EscSql(tKokyaku.sKanaName) & "',"
                sSQL = sSQL & "'" & EscSql(tKokyaku.sSetti) & "',"
                ' A blank or whitespace-only 設置日 is stored as SQL NULL rather than an empty
                ' string. sSettibi must not be Nothing, because Trim is called on it.
                If tKokyaku.sSettibi.Trim <> "" Then
                    sSQL = sSQL & "'" & EscSql(tKokyaku.sSettibi) & "',"
                Else
                    sSQL = sSQL & "NULL,"
                End If
                sSQL = sSQL & "'" & EscSql(tKokyaku.sYuubin) & "',"
                sSQL = sSQL & "'" & EscSql(tKokyaku.sJyuusyo) & "',"
                sSQL = sSQL & "'" & EscSql(tKokyaku.sTel1) & "',"
                sSQL = sSQL & "'" & EscSql(tKokyaku.sTel2) & "',"
                sSQL = sSQL & "'" & EscSql(tKokyaku.sMail) & "',"
                sSQL = sSQL & "'" & EscSql(tKokyaku.sPanelMaker) & "',"
                sSQL = sSQL & "'" & EscSql(tKokyaku.sPanelKata) & "',"
                sSQL = sSQL & "'" & EscSql(tKokyaku.sPawakonMaker) & "',"
                sSQL = sSQL & "'" & EscSql(tKokyaku.sTourokubi) & "')"

                ' A failed write reports only through sMsg. LastErrInf and ErrMsg are not copied
                ' on this path.
                If clsDBO.NoQueExecuteNonQuerySC(sSQL) = True Then
                    bRet = True
                Else
                    sMsg = "顧客情報 新規登録時、エラー発生"
                End If

            Case "UPDATE"
                ' The UPDATE rewrites every column except the key. That includes 登録日, which takes
                ' whatever sTourokubi holds, so a caller must pass the stored date to keep it
                ' unchanged.
                sSQL = "UPDATE M_顧客情報 SET "
                sSQL = sSQL & "顧客名称 = '" & EscSql(tKokyaku.sKokyakuName) & "', "
                sSQL = sSQL & "顧客仮名名称 = '" & EscSql(tKokyaku.sKanaName) & "', "
                sSQL = sSQL & "設置場所 = '" & EscSql(tKokyaku.sSetti) & "', "
                If tKokyaku.sSettibi.Trim <> "" Then
                    sSQL = sSQL & "設置日 = '" & EscSql(tKokyaku.sSettibi) & "',"
                Else
                    sSQL = sSQL & "設置日 = NULL,"
                End If
                sSQL = sSQL & "郵便番号 = '" & EscSql(tKokyaku.sYuubin) & "', "
                sSQL = sSQL & "住所 = '" & EscSql(tKokyaku.sJyuusyo) & "', "
                sSQL = sSQL & "電話番号１ = '" & EscSql(tKokyaku.sTel1) & "', "
                sSQL = sSQL & "電話番号２ = '" & EscSql(tKokyaku.sTel2) & "', "
                sSQL = sSQL & "メールアドレス = '" & EscSql(tKokyaku.sMail) & "', "
                sSQL = sSQL & "パネルメーカーコード = '" & EscSql(tKokyaku.sPanelMaker) & "', "
                sSQL = sSQL & "パネル型式 = '" & EscSql(tKokyaku.sPanelKata) & "', "
                sSQL = sSQL & "パワコンメーカー = '" & EscSql(tKokyaku.sPawakonMaker) & "', "
                sSQL = sSQL & "登録日 = '" & EscSql(tKokyaku.sTourokubi) & "' "
                sSQL = sSQL & "WHERE 顧客番号 = '" & EscSql(tKokyaku.sKokyakuNo) & "'"

                If clsDBO.NoQueExecuteNonQuerySC(sSQL) = True Then
                    bRet = True
                Else
                    sMsg = "顧客情報 更新時、エラー発生"
                End If

        End Select

UpdateKokyaku_Exit:
        UpdateKokyaku = bRet
    End Function


    ''' <summary>
    ''' Deletes the M_顧客情報 row for sKokyakuCode. The statement touches only that table, so T_計測管理
    ''' rows with the same 顧客番号 are not removed by it.
    ''' </summary>
    Public Function DeleteKokyakuInf(ByVal sKokyakuCode As String) As Boolean

        Dim sSQL As String, bRet As Boolean
        bRet = False

        sSQL = "DELETE FROM  M_顧客情報 "
        sSQL = sSQL & "WHERE 顧客番号 = '" & EscSql(sKokyakuCode) & "'"

        If clsDBO.NoQueExecuteNonQuerySC(sSQL) Then
            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        DeleteKokyakuInf = bRet
    End Function
#End Region

#Region "関数 - パネルメーカー"
    '------------------------------------------------------------------------------------------------------------------
    '   パネルメーカー用SQL実行関数群
    '------------------------------------------------------------------------------------------------------------------
    Public Function SetPanelMakerName(ByRef sArrLst As ArrayList) As Boolean

        ' Appends "パネルメーカーコード,パネルメーカー名称" strings for each maker, sorted by code, to an existing
        ' list that is not cleared first. It returns True whenever the query runs, including on an
        ' empty table. GetPanelInf and GetPanelInfAll, by contrast, return False when no rows come
        ' back.
        Dim tDefine As New clsDefine
        Dim dsDataSet As New DataSet
        Dim sSQL As String, sPName As String
        Dim iCount As Integer, bRet As Boolean

        bRet = False
        sSQL = "SELECT パネルメーカーコード, パネルメーカー名称 "
        sSQL = sSQL & "FROM M_パネルメーカー "
        sSQL = sSQL & "ORDER BY パネルメーカーコード"

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    sArrLst.Add(dsDataSet.Tables(0).Rows(iCount).Item("パネルメーカーコード") & "," & dsDataSet.Tables(0).Rows(iCount).Item("パネルメーカー名称"))
                Next
            End If
            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        SetPanelMakerName = bRet
    End Function


    ''' <summary>
    ''' Reports whether any maker already has exactly the name sPanelName. False covers both "not
    ''' found" and a failed query. Only the error fields, which are set in the second case alone,
    ''' tell the two apart.
    ''' </summary>
    Public Function ChkMakerPanelName(ByVal sPanelName As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim iCount As Integer, bRet As Boolean

        bRet = False
        sSQL = "SELECT COUNT(*) AS 件数 "
        sSQL = sSQL & "FROM M_パネルメーカー "
        sSQL = sSQL & "WHERE パネルメーカー名称 = '" & EscSql(sPanelName) & "'"

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    If dsDataSet.Tables(0).Rows(iCount).Item("件数") > 0 Then
                        bRet = True
                    End If
                Next
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        ChkMakerPanelName = bRet
    End Function


    ''' <summary>
    ''' Applies the same rule as GetKokyakuMaxCode to M_パネルメーカー: one MAX row, "0000" when the table
    ''' is empty, and False only when the query fails.
    ''' </summary>
    Public Function GetPanelMakerMaxCode(ByRef sCode As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim bRet As Boolean

        bRet = False

        sSQL = "SELECT MAX(パネルメーカーコード) AS パネルメーカーコード "
        sSQL = sSQL & "FROM M_パネルメーカー "
        sSQL = sSQL & "ORDER BY パネルメーカーコード "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                If IsDBNull(dsDataSet.Tables(0).Rows(0).Item("パネルメーカーコード")) = True Then
                    sCode = "0000"
                Else
                    sCode = dsDataSet.Tables(0).Rows(0).Item("パネルメーカーコード")
                End If
                bRet = True
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetPanelMakerMaxCode = bRet
    End Function


    ''' <summary>
    ''' Upserts a maker keyed on パネルメーカーコード, with the same count-then-write steps and sMsg rules as
    ''' UpdateKokyaku. The INSERT passes two values with no column list, code first and name second,
    ''' so the table must have exactly those two columns in that order.
    ''' </summary>
    Public Function UpdatePanelMaker(ByVal sPanelCode As String, ByVal sPanelName As String, ByRef sMsg As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String, sType As String
        Dim iCount As Integer, bRet As Boolean

        bRet = False
        sMsg = ""
        sType = ""
        sSQL = "SELECT COUNT(*) AS 件数 "
        sSQL = sSQL & "FROM M_パネルメーカー "
        sSQL = sSQL & "WHERE パネルメーカーコード = '" & EscSql(sPanelCode) & "'"

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    If dsDataSet.Tables(0).Rows(iCount).Item("件数") > 0 Then
                        sType = "UPDATE"
                    Else
                        sType = "INSERT"
                    End If
                Next
            Else
                sMsg = "コード登録チェック時エラー"
                GoTo UpdatePanelMaker_Exit
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
            GoTo UpdatePanelMaker_Exit
        End If

        Select Case sType
            Case "INSERT"
                sSQL = "INSERT INTO M_パネルメーカー " & _
                                "VALUES( '"
                sSQL = sSQL & EscSql(sPanelCode) & "','" & EscSql(sPanelName) & "')"

                If clsDBO.NoQueExecuteNonQuerySC(sSQL) Then
                    bRet = True
                Else
                    sMsg = "パネルメーカー 新規登録時、エラー発生"
                End If

            Case "UPDATE"

                sSQL = "UPDATE M_パネルメーカー SET "
                sSQL = sSQL & "パネルメーカー名称 = '" & EscSql(sPanelName) & "' "
                sSQL = sSQL & "WHERE パネルメーカーコード = '" & EscSql(sPanelCode) & "'"

                If clsDBO.NoQueExecuteNonQuerySC(sSQL) Then
                    bRet = True
                Else
                    sMsg = "パネルメーカー 更新時、エラー発生"
                End If

        End Select

UpdatePanelMaker_Exit:
        UpdatePanelMaker = bRet
    End Function
#End Region

#Region "関数 - パネル"
    '------------------------------------------------------------------------------------------------------------------
    '   パネル用SQL実行関数群
    '------------------------------------------------------------------------------------------------------------------
    Public Function GetPanelMakerName(ByVal sPanelCode As String, _
                                      ByRef sMakerName As String) As Boolean

        ' Looks up one maker's name by code. With no matching row it returns False and leaves
        ' sMakerName unchanged, the same result as a failed query except that the error fields are
        ' not set.
        Dim tDefine As New clsDefine
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim bRet As Boolean

        bRet = False
        sSQL = "SELECT パネルメーカー名称 "
        sSQL = sSQL & "FROM M_パネルメーカー "
        sSQL = sSQL & "WHERE パネルメーカーコード = '" & EscSql(sPanelCode) & "'"

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                sMakerName = dsDataSet.Tables(0).Rows(0).Item("パネルメーカー名称")
                bRet = True
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetPanelMakerName = bRet
    End Function


    ''' <summary>
    ''' Upserts one panel model in M_パネル情報, keyed on パネル形式, with the same count-then-write pattern
    ''' as UpdateKokyaku. The UPDATE branch changes only the four numeric columns. In this class,
    ''' the maker code of an existing model is changed only through ChangePanelMaker.
    ''' </summary>
    Public Function UpdatePanelKatasiki(ByVal PanelInf As clsDefine.PANEL, ByRef sMsg As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String, sType As String
        Dim iCount As Integer, bRet As Boolean

        bRet = False
        sMsg = ""
        sType = ""
        sSQL = "SELECT COUNT(*) AS 件数 "
        sSQL = sSQL & "FROM M_パネル情報 "
        sSQL = sSQL & "WHERE パネル形式 = '" & EscSql(PanelInf.sPanelKata) & "'"

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    If dsDataSet.Tables(0).Rows(iCount).Item("件数") > 0 Then
                        sType = "UPDATE"
                    Else
                        sType = "INSERT"
                    End If
                Next
            Else
                sMsg = "パネル型式 登録時エラー"
                GoTo UpdatePanelKatasiki_Exit
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
            GoTo UpdatePanelKatasiki_Exit
        End If

        Select Case sType
            Case "INSERT"
                sSQL = "INSERT INTO M_パネル情報 " & _
                                "VALUES( '"
                ' The INSERT has no column list, so the order is model, maker code, then the four
                ' numbers. The numbers go in unquoted, converted by VB's default number-to-string
                ' rules, which follow the current culture. For example, fTanraku 8.5 and fKaihou
                ' 37 put "8.5,37," into the VALUES list.
                sSQL = sSQL & EscSql(PanelInf.sPanelKata) & "','" & EscSql(PanelInf.sPanelMaker) & "',"
                sSQL = sSQL & PanelInf.fTanraku & "," & PanelInf.fKaihou & "," & _
                        PanelInf.fTyokuretu & "," & PanelInf.fKyokusen & ")"

                If clsDBO.NoQueExecuteNonQuerySC(sSQL) Then
                    bRet = True
                Else
                    sMsg = "パネル情報 新規登録時、エラー発生"
                End If

            Case "UPDATE"

                sSQL = "UPDATE M_パネル情報 SET "
                sSQL = sSQL & "短絡電流 = " & PanelInf.fTanraku & ", "
                sSQL = sSQL & "開放電圧 = " & PanelInf.fKaihou & ", "
                sSQL = sSQL & "直列抵抗 = " & PanelInf.fTyokuretu & ", "
                sSQL = sSQL & "曲線因子 = " & PanelInf.fKyokusen & " "
                sSQL = sSQL & "WHERE パネル形式 = '" & EscSql(PanelInf.sPanelKata) & "'"

                If clsDBO.NoQueExecuteNonQuerySC(sSQL) Then
                    bRet = True
                Else
                    sMsg = "パネル情報 更新時、エラー発生"
                End If

        End Select

UpdatePanelKatasiki_Exit:
        UpdatePanelKatasiki = bRet
    End Function


    ''' <summary>
    ''' Moves one model from maker sFromCode to sToCode. The WHERE clause requires both the model
    ''' and its current code to match, so a model stored under a different code is left unchanged.
    ''' </summary>
    Public Function ChangePanelMaker(ByVal sPanelKata As String, _
                                    ByVal sFromCode As String, _
                                    ByVal sToCode As String) As Boolean

        Dim sSQL As String, bRet As Boolean
        bRet = False

        sSQL = "UPDATE M_パネル情報 SET "
        sSQL = sSQL & "パネルメーカーコード = '" & EscSql(sToCode) & "' "
        sSQL = sSQL & "WHERE パネル形式 = '" & EscSql(sPanelKata) & "' AND "
        sSQL = sSQL & "パネルメーカーコード = '" & EscSql(sFromCode) & "'"

        If clsDBO.NoQueExecuteNonQuerySC(sSQL) Then
            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        ChangePanelMaker = bRet
    End Function


    ''' <summary>
    ''' The argument is matched against パネル形式, so exactly the rows for that model are deleted.
    ''' </summary>
    Public Function DeletePanelInf(ByVal sPanelCode As String) As Boolean

        Dim sSQL As String, bRet As Boolean
        bRet = False

        sSQL = "DELETE FROM  M_パネル情報 "
        sSQL = sSQL & "WHERE パネル形式 = '" & EscSql(sPanelCode) & "'"

        If clsDBO.NoQueExecuteNonQuerySC(sSQL) Then
            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        DeletePanelInf = bRet
    End Function


    ''' <summary>
    ''' Collects every model of one maker into tPanelInf, growing the array with ReDim Preserve per
    ''' row, and returns the number filled in iCount. For example, three matching rows fill
    ''' tPanelInf(0) to tPanelInf(2) and set iCount to 3. With no rows the method returns False and
    ''' iCount is 0, but tPanelInf is not touched, so check the result or iCount before reading the
    ''' array.
    ''' </summary>
    Public Function GetPanelInf(ByVal sMakerCode As String, _
                                ByRef tPanelInf() As clsDefine.PANEL, _
                                ByRef iCount As Integer) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim iCount2 As Integer, bRet As Boolean

        bRet = False
        sSQL = "SELECT * FROM M_パネル情報 "
        sSQL = sSQL & "WHERE パネルメーカーコード ='" & EscSql(sMakerCode) & "'"
        ' Reset before the query so that a failed query and an empty result both report a count of
        ' 0.
        iCount = 0
        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                For iCount2 = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    ReDim Preserve tPanelInf(iCount)
                    With tPanelInf(iCount)
                        .sPanelKata = dsDataSet.Tables(0).Rows(iCount2).Item("パネル形式")
                        .sPanelMaker = dsDataSet.Tables(0).Rows(iCount2).Item("パネルメーカーコード")
                        ' A NULL numeric column becomes -1. All three PANEL readers here use -1
                        ' this way (GetPanelInf, GetPanelInfKatasiki, GetPanelInfAll), so code
                        ' reading these fields must treat -1 as "no value".
                        If IsDBNull(dsDataSet.Tables(0).Rows(iCount2).Item("短絡電流")) Then
                            .fTanraku = -1
                        Else
                            .fTanraku = dsDataSet.Tables(0).Rows(iCount2).Item("短絡電流")
                        End If
                        If IsDBNull(dsDataSet.Tables(0).Rows(iCount2).Item("開放電圧")) Then
                            .fKaihou = -1
                        Else
                            .fKaihou = dsDataSet.Tables(0).Rows(iCount2).Item("開放電圧")
                        End If
                        If IsDBNull(dsDataSet.Tables(0).Rows(iCount2).Item("直列抵抗")) Then
                            .fTyokuretu = -1
                        Else
                            .fTyokuretu = dsDataSet.Tables(0).Rows(iCount2).Item("直列抵抗")
                        End If
                        If IsDBNull(dsDataSet.Tables(0).Rows(iCount2).Item("曲線因子")) Then
                            .fKyokusen = -1
                        Else
                            .fKyokusen = dsDataSet.Tables(0).Rows(iCount2).Item("曲線因子")
                        End If
                        iCount = iCount + 1
                        bRet = True
                    End With
                Next
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetPanelInf = bRet
    End Function


    ''' <summary>
    ''' Reads one model by パネル形式 into tPanelInf, taking only the first row if several match. With no
    ''' row it returns False and leaves tPanelInf unchanged.
    ''' </summary>
    Public Function GetPanelInfKatasiki(ByVal sPanelCode As String, _
                                ByRef tPanelInf As clsDefine.PANEL) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim bRet As Boolean

        bRet = False
        sSQL = "SELECT * FROM M_パネル情報 "
        sSQL = sSQL & "WHERE パネル形式 ='" & EscSql(sPanelCode) & "'"

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                With tPanelInf
                    .sPanelKata = dsDataSet.Tables(0).Rows(0).Item("パネル形式")
                    .sPanelMaker = dsDataSet.Tables(0).Rows(0).Item("パネルメーカーコード")
                    If IsDBNull(dsDataSet.Tables(0).Rows(0).Item("短絡電流")) Then
                        .fTanraku = -1
                    Else
                        .fTanraku = dsDataSet.Tables(0).Rows(0).Item("短絡電流")
                    End If
                    If IsDBNull(dsDataSet.Tables(0).Rows(0).Item("開放電圧")) Then
                        .fKaihou = -1
                    Else
                        .fKaihou = dsDataSet.Tables(0).Rows(0).Item("開放電圧")
                    End If
                    If IsDBNull(dsDataSet.Tables(0).Rows(0).Item("直列抵抗")) Then
                        .fTyokuretu = -1
                    Else
                        .fTyokuretu = dsDataSet.Tables(0).Rows(0).Item("直列抵抗")
                    End If
                    If IsDBNull(dsDataSet.Tables(0).Rows(0).Item("曲線因子")) Then
                        .fKyokusen = -1
                    Else
                        .fKyokusen = dsDataSet.Tables(0).Rows(0).Item("曲線因子")
                    End If
                    bRet = True
                End With
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetPanelInfKatasiki = bRet
    End Function

    ''' <summary>
    ''' Appends one PANEL per row of M_パネル情報 to sPanelInfList. The loop runs from the last row to
    ''' the first, so the list holds rows in the reverse of the order the query returned. The query
    ''' has no ORDER BY, so that base order is not fixed by this code. An empty table returns False
    ''' and leaves the list as it was.
    ''' </summary>
    Public Function GetPanelInfAll(ByRef sPanelInfList As ArrayList) As Boolean
        Dim dsDataSet As New DataSet
        ' tPanel is declared without New yet filled field by field, which works only for a value
        ' type. Add then stores a boxed copy, so refilling tPanel on the next pass does not alter
        ' entries already in the list.
        Dim tPanel As clsDefine.PANEL
        Dim sSQL As String
        Dim iCount As Integer, bRet As Boolean

        bRet = False
        sSQL = "SELECT * FROM M_パネル情報 "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                For iCount = dsDataSet.Tables(0).Rows.Count - 1 To 0 Step -1
                    With tPanel
                        .sPanelKata = dsDataSet.Tables(0).Rows(iCount).Item("パネル形式")
                        .sPanelMaker = dsDataSet.Tables(0).Rows(iCount).Item("パネルメーカーコード")
                        If IsDBNull(dsDataSet.Tables(0).Rows(iCount).Item("短絡電流")) Then
                            .fTanraku = -1
                        Else
                            .fTanraku = dsDataSet.Tables(0).Rows(iCount).Item("短絡電流")
                        End If
                        If IsDBNull(dsDataSet.Tables(0).Rows(iCount).Item("開放電圧")) Then
                            .fKaihou = -1
                        Else
                            .fKaihou = dsDataSet.Tables(0).Rows(iCount).Item("開放電圧")
                        End If
                        If IsDBNull(dsDataSet.Tables(0).Rows(iCount).Item("直列抵抗")) Then
                            .fTyokuretu = -1
                        Else
                            .fTyokuretu = dsDataSet.Tables(0).Rows(iCount).Item("直列抵抗")
                        End If
                        If IsDBNull(dsDataSet.Tables(0).Rows(iCount).Item("曲線因子")) Then
                            .fKyokusen = -1
                        Else
                            .fKyokusen = dsDataSet.Tables(0).Rows(iCount).Item("曲線因子")
                        End If
                    End With
                    sPanelInfList.Add(tPanel)
                Next
                bRet = True
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetPanelInfAll = bRet
    End Function

#End Region

#Region "関数 - 計測管理 "
    '------------------------------------------------------------------------------------------------------------------
    '   計測管理用SQL実行関数群
    '------------------------------------------------------------------------------------------------------------------
    Public Function ChkKeisokuKanri(ByVal sDir As String, sName As String, ByRef sKokyakuName As String) As Boolean
        ' Tells whether a measurement with 計測日 sDir and ファイル名称 sName is registered, and returns
        ' its customer's name through sKokyakuName. The correlated subquery fetches the name for
        ' each row. If several measurements match, the loop keeps the name from the last one.
        ' sKokyakuName is untouched when nothing matches.
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim iCount As Integer, bRet As Boolean

        bRet = False

        sSQL = "SELECT 顧客番号 , "
        sSQL = sSQL & "(SELECT 顧客名称 FROM M_顧客情報 WHERE T_計測管理.顧客番号 = M_顧客情報.顧客番号) AS 顧客名称 "
        sSQL = sSQL & "FROM T_計測管理 "
        sSQL = sSQL & "WHERE 計測日 = '" & EscSql(sDir) & "' AND ファイル名称 = '" & EscSql(sName) & "' "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    ' A measurement whose customer was deleted has no name.
                    If IsDBNull(dsDataSet.Tables(0).Rows(iCount).Item("顧客名称")) Then
                        sKokyakuName = ""
                    Else
                        sKokyakuName = dsDataSet.Tables(0).Rows(iCount).Item("顧客名称")
                    End If
                    bRet = True
                Next
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        ChkKeisokuKanri = bRet
    End Function


    ''' <summary>
    ''' Registers a measurement file. SQL Server reads the file at the startup folder's
    ''' ..\CSV\sDir\sName through OPENROWSET(BULK ..., SINGLE_BLOB), which returns the whole content
    ''' as one BulkColumn value, and inserts it with the other columns in one statement. The
    ''' database server process opens that path, not this program, so the server's account must be
    ''' able to reach it. On failure, this is the only method here that also shows ErrMsg in a
    ''' message box.
    ''' </summary>
    Public Function MakeKeisokuKanriData(ByVal sKanriNo As String, ByVal sDir As String, sName As String) As Boolean
        Dim sSQL As String, bRet As Boolean, sType As String
        Dim sPath As String, sPath2 As String

        bRet = False
        sPath = Application.StartupPath & "\..\CSV\"
        sPath2 = sPath & sDir & "\" & sName
        ' 種別 is the two characters starting eight from the end of the file name. For a
        ' 16-character name that is Substring(8, 2), the characters at zero-based positions 8 and
        ' 9. A name shorter than eight characters makes Substring throw.
        sType = sName.Substring(sName.Length - 8, 2)

        sSQL = "INSERT INTO T_計測管理 (顧客番号, 計測日, ファイル名称, ＣＳＶファイル, 種別, 登録日) "
        sSQL = sSQL & "SELECT "
        sSQL = sSQL & "'" & EscSql(sKanriNo) & "' AS 顧客番号, "
        sSQL = sSQL & "'" & EscSql(sDir) & "' AS 計測日, "
        sSQL = sSQL & "'" & EscSql(sName) & "' AS ファイル名称, "
        sSQL = sSQL & "BULKCOLUMN AS ＣＳＶファイル, "
        sSQL = sSQL & "'" & EscSql(sType) & "' AS 種別, "
        ' 登録日 is today's date in yyyy/MM/dd form. In a .NET custom format the "/" is replaced by
        ' the current culture's date separator.
        sSQL = sSQL & "'" & Today.ToString("yyyy/MM/dd") & "' AS 登録日 "
        sSQL = sSQL & "FROM OPENROWSET(BULK N'" & EscSql(sPath2) & "',SINGLE_BLOB) AS ＣＳＶファイル"

        If clsDBO.NoQueExecuteNonQuerySC(sSQL) = True Then
            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
            MsgBox(ErrMsg)
        End If

        MakeKeisokuKanriData = bRet
    End Function


    ''' <summary>
    ''' Returns every 計測日 and ファイル名称 of one customer as two parallel arrays, sorted by date then
    ''' file name, so sDate(i) and sName(i) describe the same row. Both arrays grow with ReDim
    ''' Preserve and end with one element per row. With no rows they are left as passed in and the
    ''' method still returns True.
    ''' </summary>
    Public Function GetKeisokuKanriKok(ByVal sKanriNo As String, ByRef sDate() As String, ByRef sName() As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim iCount As Integer, bRet As Boolean, iCount2 As Integer

        bRet = False
        sSQL = "SELECT 計測日 ,ファイル名称 "
        sSQL = sSQL & "FROM T_計測管理 "
        sSQL = sSQL & "WHERE 顧客番号 = '" & EscSql(sKanriNo) & "' "
        sSQL = sSQL & "ORDER BY 計測日, ファイル名称"

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                ' iCount2 always equals iCount in this loop; it serves as the index into the
                ' output arrays.
                iCount2 = 0
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    ReDim Preserve sDate(iCount2)
                    ReDim Preserve sName(iCount2)
                    sDate(iCount2) = dsDataSet.Tables(0).Rows(iCount).Item("計測日")
                    sName(iCount2) = dsDataSet.Tables(0).Rows(iCount).Item("ファイル名称")
                    iCount2 = iCount2 + 1
                Next
            End If
            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetKeisokuKanriKok = bRet
    End Function


    ''' <summary>
    ''' Deletes the single measurement identified by customer, date and file name together; all
    ''' three must match. The ByRef string parameters are only read.
    ''' </summary>
    Public Function DeleteKeisokuKanri(ByVal sKanriNo As String, ByRef sDate As String, ByRef sFileName As String) As Boolean
        Dim bRet As Boolean, sSQL As String
        bRet = False

        sSQL = "DELETE FROM T_計測管理 "
        sSQL = sSQL & "WHERE 顧客番号 = '" & EscSql(sKanriNo) & "' AND "
        sSQL = sSQL & "計測日 = '" & EscSql(sDate) & "' AND "
        sSQL = sSQL & "ファイル名称 = '" & EscSql(sFileName) & "' "

        If clsDBO.NoQueExecuteNonQuerySC(sSQL) = True Then
            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        DeleteKeisokuKanri = bRet
    End Function


    ''' <summary>
    ''' Returns True when a measurement with this 計測日 and ファイル名称 exists for any customer. Unlike
    ''' ChkKeisokuKanri it returns no customer name. A failed query also returns False.
    ''' </summary>
    Public Function chkTourokuSumi(ByVal sDir As String, sName As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim iCount As Integer, bRet As Boolean

        bRet = False
        sSQL = "SELECT COUNT(*) AS 件数 "
        sSQL = sSQL & "FROM T_計測管理 "
        sSQL = sSQL & "WHERE 計測日 = '" & EscSql(sDir) & "' AND "
        sSQL = sSQL & "ファイル名称 = '" & EscSql(sName) & "' "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    If dsDataSet.Tables(0).Rows(iCount).Item("件数") > 0 Then
                        bRet = True
                    End If
                Next
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        chkTourokuSumi = bRet
    End Function


    ''' <summary>
    ''' Marks in sarkeisoku the months that have measurements. For each matching 計測日, the two
    ''' characters at zero-based positions 6 and 7 are parsed as a number v, and element v-1 is set
    ''' to "●". An empty sCode searches all customers; otherwise only that one is searched.
    ''' sMonthPtn is used as a LIKE pattern. Elements are only set, never cleared, so the caller
    ''' must reset the array and size it for every v that can occur.
    ''' </summary>
    Public Function GetKeisokuMonth(ByVal sCode As String, _
                                ByVal sMonthPtn As String, _
                                ByRef sarkeisoku() As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String, sTemp1 As String, sTemp2 As String, sWk As String
        Dim iCount As Integer, iMonth As Integer, bRet As Boolean

        bRet = False
        If sCode = "" Then
            sTemp1 = "WHERE 計測日 LIKE '" & EscSql(sMonthPtn) & "' "
        Else
            sTemp1 = "WHERE 顧客番号 = '" & EscSql(sCode) & "' AND " & _
                     "計測日 LIKE '" & EscSql(sMonthPtn) & "' "
        End If

        sTemp2 = "SELECT 計測日 "
        sTemp2 = sTemp2 & "FROM T_計測管理 "
        sTemp2 = sTemp2 & sTemp1
        sTemp2 = sTemp2 & "ORDER BY 計測日"

        If clsDBO.GetDataSet(sTemp2, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then

                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    sWk = dsDataSet.Tables(0).Rows(iCount).Item("計測日")
                    ' For example, if those two characters are "03", CInt gives 3 and element 2 is
                    ' marked. Several measurements in one month simply set the same element again.
                    iMonth = CInt(sWk.Substring(6, 2))
                    sarkeisoku(iMonth - 1) = "●"
                Next

            End If

            bRet = True

        Else

            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg

        End If

        GetKeisokuMonth = bRet
    End Function


    ''' <summary>
    ''' Produces the same output as GetKeisokuKanriKok but without ORDER BY, so the order of the
    ''' pairs is whatever the server returns.
    ''' </summary>
    Public Function GetKeisokuKanri(ByVal sKanriNo As String, ByRef sDate() As String, ByRef sName() As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim iCount As Integer, bRet As Boolean, iCount2 As Integer

        bRet = False
        sSQL = "SELECT 計測日 ,ファイル名称 "
        sSQL = sSQL & "FROM T_計測管理 "
        sSQL = sSQL & "WHERE 顧客番号 = '" & EscSql(sKanriNo) & "' "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                iCount2 = 0
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    ReDim Preserve sDate(iCount2)
                    ReDim Preserve sName(iCount2)
                    sDate(iCount2) = dsDataSet.Tables(0).Rows(iCount).Item("計測日")
                    sName(iCount2) = dsDataSet.Tables(0).Rows(iCount).Item("ファイル名称")
                    iCount2 = iCount2 + 1
                Next
            End If
            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetKeisokuKanri = bRet
    End Function


    ''' <summary>
    ''' Returns code, date and file name as three parallel arrays for every measurement whose 計測日
    ''' compares at or before sSiteibi, sorted by customer code only. sSiteibi goes in as a quoted
    ''' literal. When no row matches, the arrays keep their old contents and the result is still
    ''' True.
    ''' </summary>
    Public Function GetKeisokuKanriDate(ByVal sSiteibi As String, ByRef sCode() As String, ByRef sDate() As String, ByRef sName() As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim iCount As Integer, bRet As Boolean, iCount2 As Integer

        bRet = False
        sSQL = "SELECT 顧客番号, 計測日 ,ファイル名称 "
        sSQL = sSQL & "FROM T_計測管理 "
        sSQL = sSQL & "WHERE 計測日 <= '" & EscSql(sSiteibi) & "' "
        sSQL = sSQL & "ORDER BY 顧客番号 "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                iCount2 = 0
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    ReDim Preserve sCode(iCount2)
                    ReDim Preserve sDate(iCount2)
                    ReDim Preserve sName(iCount2)
                    sCode(iCount2) = dsDataSet.Tables(0).Rows(iCount).Item("顧客番号")
                    sDate(iCount2) = dsDataSet.Tables(0).Rows(iCount).Item("計測日")
                    sName(iCount2) = dsDataSet.Tables(0).Rows(iCount).Item("ファイル名称")
                    iCount2 = iCount2 + 1
                Next
            End If
            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetKeisokuKanriDate = bRet
    End Function


    ''' <summary>
    ''' Returns True when the customer has at least one measurement in T_計測管理, and False when there
    ''' are none or when the query fails.
    ''' </summary>
    Public Function CheckKeisokuKanri(ByVal sKanriNo As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String
        Dim iCount As Integer, bRet As Boolean

        bRet = False
        sSQL = "SELECT COUNT(*) AS 件数 "
        sSQL = sSQL & "FROM T_計測管理 "
        sSQL = sSQL & "WHERE 顧客番号 = '" & EscSql(sKanriNo) & "' "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                If dsDataSet.Tables(0).Rows(0).Item("件数") > 0 Then
                    bRet = True
                End If
            End If
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        CheckKeisokuKanri = bRet
    End Function


    ''' <summary>
    ''' Returns joined measurement and customer details in one of two modes. A non-blank sKanriNo
    ''' lists that customer's measurements by date and file name; otherwise a non-blank sDate lists
    ''' every measurement on that date, ordered by 顧客仮名名称. One of the two must be non-blank, and
    ''' neither may be Nothing, because Trim is called on them. The INNER JOIN drops measurements
    ''' whose 顧客番号 has no row in M_顧客情報. When nothing matches, the array is untouched.
    ''' </summary>
    Public Function GetKeisokuKanriSyousai(ByVal sKanriNo As String, _
                                           ByVal sDate As String, _
                                           ByRef tKeisoku() As clsDefine.KEISOKU) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String, sTemp As String
        Dim iCount As Integer, iCount2 As Integer, bRet As Boolean

        sTemp = ""
        bRet = False
        If sKanriNo.Trim <> "" Then
            ' Clearing sDate makes the customer mode win when both arguments are given, because
            ' the date test below then finds sDate blank and leaves sTemp as built here.
            sDate = ""
            sTemp = "T_計測管理.顧客番号 = '" & EscSql(sKanriNo) & "' "
            sTemp = sTemp & "ORDER BY 計測日, ファイル名称 "
        End If
        If sDate.Trim <> "" Then
            sTemp = "T_計測管理.計測日 = '" & EscSql(sDate) & "' "
            sTemp = sTemp & "ORDER BY 顧客仮名名称 "
        End If

        sSQL = "SELECT T_計測管理.顧客番号 AS 顧客番号, "
        sSQL = sSQL & "T_計測管理.計測日 AS 計測日, "
        sSQL = sSQL & "T_計測管理.ファイル名称 AS ファイル名称, "
        sSQL = sSQL & "T_計測管理.種別 AS 種別, "
        sSQL = sSQL & "M_顧客情報.顧客名称 AS 顧客名称, "
        sSQL = sSQL & "M_顧客情報.顧客仮名名称 AS 顧客仮名名称, "
        sSQL = sSQL & "M_顧客情報.パネル型式 AS パネル型式, "
        sSQL = sSQL & "M_顧客情報.パネルメーカーコード AS パネルメーカーコード "
        sSQL = sSQL & "FROM T_計測管理 "
        sSQL = sSQL & "INNER JOIN dbo.M_顧客情報 "
        sSQL = sSQL & "ON T_計測管理.顧客番号 = M_顧客情報.顧客番号 "
        sSQL = sSQL & "WHERE "
        sSQL = sSQL & sTemp

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                iCount2 = 0
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    ReDim Preserve tKeisoku(iCount2)
                    tKeisoku(iCount2).sCode = dsDataSet.Tables(0).Rows(iCount).Item("顧客番号")
                    tKeisoku(iCount2).sKeisokubi = dsDataSet.Tables(0).Rows(iCount).Item("計測日")
                    tKeisoku(iCount2).sFileName = dsDataSet.Tables(0).Rows(iCount).Item("ファイル名称")
                    tKeisoku(iCount2).sKanjiName = dsDataSet.Tables(0).Rows(iCount).Item("顧客名称")
                    tKeisoku(iCount2).sSyubetu = dsDataSet.Tables(0).Rows(iCount).Item("種別")
                    tKeisoku(iCount2).sKanaName = dsDataSet.Tables(0).Rows(iCount).Item("顧客仮名名称")
                    ' Only パネル型式 is tested for NULL. When it is NULL, both model and maker become
                    ' empty; when it is present, the maker code is read without its own NULL test.
                    If IsDBNull(dsDataSet.Tables(0).Rows(iCount).Item("パネル型式")) Then
                        tKeisoku(iCount2).sKatasiki = ""
                        tKeisoku(iCount2).sPanelMaker = ""
                    Else
                        tKeisoku(iCount2).sKatasiki = dsDataSet.Tables(0).Rows(iCount).Item("パネル型式")
                        tKeisoku(iCount2).sPanelMaker = dsDataSet.Tables(0).Rows(iCount).Item("パネルメーカーコード")
                    End If
                    iCount2 = iCount2 + 1
                Next
            End If
            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetKeisokuKanriSyousai = bRet
    End Function


    ''' <summary>
    ''' Lists measurements to compare with a reference measurement described by tKihon: same 種別, on
    ''' customers whose パネル型式 equals tKihon.sKatasiki, and limited to customer tKihon.sKokyakuCode
    ''' when chkKokyaku is checked. Rows are first gathered in tKei, then copied to tKeisoku without
    ''' the reference row itself, matched on code, 計測日 and ファイル名称. For example, four rows that
    ''' include the reference give a three-element tKeisoku. If nothing remains, tKeisoku is left as
    ''' passed in, and the result is still True.
    ''' </summary>
    Public Function GetKeisokuKanriHikaku(ByVal chkKokyaku As CheckBox, ByVal tKihon As clsDefine.SENTAKU, ByRef tKeisoku() As clsDefine.KEISOKU) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String, sTemp As String
        Dim iCount As Integer, iCount2 As Integer, bRet As Boolean
        Dim tKei(0) As clsDefine.KEISOKU, iCount3 As Integer

        sTemp = ""
        bRet = False

        sSQL = ""
        sSQL = sSQL & "SELECT "
        sSQL = sSQL & "AA.顧客番号, "
        sSQL = sSQL & "T_計測管理.計測日, "
        sSQL = sSQL & "T_計測管理.ファイル名称, "
        sSQL = sSQL & "T_計測管理.種別, "
        sSQL = sSQL & "AA.パネル型式, "
        sSQL = sSQL & "AA.パネルメーカーコード,"
        sSQL = sSQL & "AA.顧客名称, "
        sSQL = sSQL & "AA.顧客仮名名称 "
        sSQL = sSQL & "FROM "
        sSQL = sSQL & "( SELECT "
        sSQL = sSQL & "  M_顧客情報.顧客番号, "
        sSQL = sSQL & "  M_顧客情報.パネル型式, "
        sSQL = sSQL & "  M_顧客情報.パネルメーカーコード,"
        sSQL = sSQL & "  M_顧客情報.顧客名称, "
        sSQL = sSQL & "  M_顧客情報.顧客仮名名称 "
        sSQL = sSQL & "  FROM M_顧客情報 "
        sSQL = sSQL & "  WHERE "
        ' Only the checkbox's Checked value is read. When it is set, the extra AND keeps the
        ' subquery to one customer; otherwise every customer with the model qualifies.
        If chkKokyaku.Checked Then
            sSQL = sSQL & "  M_顧客情報.顧客番号 = '" & EscSql(tKihon.sKokyakuCode) & "' AND "
        End If
        sSQL = sSQL & "  M_顧客情報.パネル型式 = '" & EscSql(tKihon.sKatasiki) & "' "
        sSQL = sSQL & ") AA "
        sSQL = sSQL & "INNER JOIN T_計測管理 ON AA.顧客番号 = T_計測管理.顧客番号 "
        sSQL = sSQL & "WHERE T_計測管理.種別 = '" & EscSql(tKihon.sSyubetu) & "' "
        sSQL = sSQL & "ORDER BY T_計測管理.計測日, T_計測管理.ファイル名称 "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                iCount2 = 0
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    ReDim Preserve tKei(iCount2)
                    tKei(iCount2).sCode = dsDataSet.Tables(0).Rows(iCount).Item("顧客番号")
                    tKei(iCount2).sKeisokubi = dsDataSet.Tables(0).Rows(iCount).Item("計測日")
                    tKei(iCount2).sFileName = dsDataSet.Tables(0).Rows(iCount).Item("ファイル名称")
                    tKei(iCount2).sKanjiName = dsDataSet.Tables(0).Rows(iCount).Item("顧客名称")
                    tKei(iCount2).sSyubetu = dsDataSet.Tables(0).Rows(iCount).Item("種別")
                    tKei(iCount2).sKanaName = dsDataSet.Tables(0).Rows(iCount).Item("顧客仮名名称")
                    If IsDBNull(dsDataSet.Tables(0).Rows(iCount).Item("パネル型式")) Then
                        tKei(iCount2).sKatasiki = ""
                        tKei(iCount2).sPanelMaker = ""
                    Else
                        tKei(iCount2).sKatasiki = dsDataSet.Tables(0).Rows(iCount).Item("パネル型式")
                        tKei(iCount2).sPanelMaker = dsDataSet.Tables(0).Rows(iCount).Item("パネルメーカーコード")
                    End If
                    iCount2 = iCount2 + 1
                Next

                ' The test guards against an unfilled first element. Each row read above sets
                ' sCode, so with at least one row this holds the first row's code.
                If Not tKei(0).sCode Is Nothing Then
                    iCount3 = 0
                    For iCount = 0 To tKei.Length - 1
                        ' The empty Then branch skips the reference row, and every other row goes
                        ' to the Else branch. The non-short-circuit And evaluates all three
                        ' comparisons, which has no side effect here.
                        If tKei(iCount).sCode = tKihon.sKokyakuCode And _
                                   tKei(iCount).sKeisokubi = tKihon.sKeisokubi And _
                                   tKei(iCount).sFileName = tKihon.sFileName Then
                        Else

                            ReDim Preserve tKeisoku(iCount3)
                            tKeisoku(iCount3) = tKei(iCount)
                            iCount3 = iCount3 + 1

                        End If
                    Next
                End If
            End If

            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetKeisokuKanriHikaku = bRet
    End Function


    ''' <summary>
    ''' Appends a new KEISOKU_DATA to sKeisokuList for each row of T_計測管理, copying code, date, file
    ''' name and 種別. The stored file content selected by * is not copied. A fresh value per row
    ''' keeps entries independent. The method returns True even when the table is empty.
    ''' </summary>
    Public Function GetKeisokuKanriAll(ByRef sKeisokuList As ArrayList) As Boolean
        Dim dsDataSet As New DataSet, tKeisoku As clsDefine.KEISOKU_DATA
        Dim sSQL As String, sTemp As String
        Dim iCount As Integer, bRet As Boolean, iCount2 As Integer

        sTemp = ""
        bRet = False
        sSQL = "SELECT * FROM T_計測管理 "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1
                    tKeisoku = New clsDefine.KEISOKU_DATA
                    tKeisoku.sCode = dsDataSet.Tables(0).Rows(iCount).Item("顧客番号")
                    tKeisoku.sKeisokubi = dsDataSet.Tables(0).Rows(iCount).Item("計測日")
                    tKeisoku.sFileName = dsDataSet.Tables(0).Rows(iCount).Item("ファイル名称")
                    tKeisoku.sSyubetu = dsDataSet.Tables(0).Rows(iCount).Item("種別")

                    sKeisokuList.Add(tKeisoku)
                Next
            End If
            bRet = True
        Else
            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

        GetKeisokuKanriAll = bRet
    End Function


    ''' <summary>
    ''' Writes every stored measurement file back to disk as sPath, then 計測日, then \ファイル名称, in date
    ''' and file-name order. sPath is joined directly to 計測日, so it must end with a path separator.
    ''' The first folder or delete failure sets sErrMsg and returns False, and files already written
    ''' stay in place. An empty table also returns False, with sErrMsg unset.
    ''' </summary>
    Public Function RecoverCSV(ByVal sPath As String, ByRef sErrMsg As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String, sMakerIDNo As String, sTemp As String
        Dim bWriter As BinaryWriter
        Dim iCount As Integer, bRet As Boolean, fsFileStream As FileStream
        Dim clsFIO As New clsFileIO, sKeisokubi As String, sFileName As String

        bRet = False

        sSQL = "SELECT 計測日, ファイル名称, ＣＳＶファイル "
        sSQL = sSQL & "FROM T_計測管理 "
        sSQL = sSQL & "ORDER BY 計測日, ファイル名称 "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                ' AndAlso means a folder is created only when pfCheckDir reports it missing, and
                ' the error path runs only when that creation fails.
                If clsFIO.pfCheckDir(sPath) = False AndAlso clsFIO.pfMakeDir(sPath) = False Then
                    sErrMsg = sPath & "　の作成に失敗しました。"
                    GoTo ChkBatuEnd
                End If

                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1

                    sKeisokubi = dsDataSet.Tables(0).Rows(iCount).Item("計測日")
                    sFileName = dsDataSet.Tables(0).Rows(iCount).Item("ファイル名称")

                    ' Each row's date folder is checked inside the loop, so a date shared by
                    ' several rows is checked each time but created only once.
                    If clsFIO.pfCheckDir(sPath & sKeisokubi) = False AndAlso clsFIO.pfMakeDir(sPath & sKeisokubi) = False Then
                        sErrMsg = sPath & sKeisokubi & "　の作成に失敗しました。"
                        GoTo ChkBatuEnd
                    End If

                    '既に存在するか
                    If clsFIO.pfCheckFile(sPath & sKeisokubi & "\" & sFileName) = True Then

                        '既に存在していたら削除してファイルを書き込み
                        If clsFIO.pfDeleteFile(sPath & sKeisokubi & "\" & sFileName) = False Then

                            sErrMsg = sPath & sKeisokubi & "\" & sFileName & "　の削除に失敗しました。"
                            GoTo ChkBatuEnd

                        End If
                    End If

                    ' FileMode.CreateNew throws if the file already exists, which is why an
                    ' existing file is deleted just above. The stream opens only after that step
                    ' succeeds.
                    fsFileStream = New FileStream(sPath & sKeisokubi & "\" & sFileName, FileMode.CreateNew)
                    bWriter = New BinaryWriter(fsFileStream)
                    ' The column value arrives as Object, so the Write overload is chosen at run
                    ' time. For a Byte array, BinaryWriter writes the raw bytes with no length
                    ' prefix, giving back the file content as OPENROWSET stored it.
                    bWriter.Write(dsDataSet.Tables(0).Rows(iCount).Item("ＣＳＶファイル"))

                    ' Closing the writer flushes it and also closes the underlying stream, so each
                    ' file is complete before the next row starts. The following stream Close has
                    ' no further effect.
                    bWriter.Close()
                    fsFileStream.Close()
                    fsFileStream = Nothing
                    bWriter = Nothing

                Next

                bRet = True
            End If


        Else

            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

ChkBatuEnd:
        clsFIO = Nothing
        RecoverCSV = bRet

    End Function

    ''' <summary>
    ''' Writes one customer's stored files under sPath followed by "CONV\", in a folder named by
    ''' sKanriNo2 and then a folder per 計測日. sKanriNo selects the rows, while sKanriNo2 serves only
    ''' as a folder name, so the two may differ. The folder, delete and write steps and their
    ''' failure handling match RecoverCSV.
    ''' </summary>
    Public Function RecoverCSV_ByKokyaku(ByVal sKanriNo As String, ByVal sKanriNo2 As String, ByVal sPath As String, ByRef sErrMsg As String) As Boolean
        Dim dsDataSet As New DataSet
        Dim sSQL As String, sMakerIDNo As String, sTemp As String
        Dim bWriter As BinaryWriter
        Dim iCount As Integer, bRet As Boolean, fsFileStream As FileStream
        Dim clsFIO As New clsFileIO, sKeisokubi As String, sFileName As String, sPath2 As String

        bRet = False

        sSQL = "SELECT 顧客番号, 計測日, ファイル名称, ＣＳＶファイル "
        sSQL = sSQL & "FROM T_計測管理 "
        sSQL = sSQL & "  WHERE 顧客番号 = '" & EscSql(sKanriNo) & "' "

        If clsDBO.GetDataSet(sSQL, dsDataSet, "DataSetTable") = True Then
            If dsDataSet.Tables(0).Rows.Count >= 1 Then
                sPath2 = sPath & "CONV\"
                If clsFIO.pfCheckDir(sPath2) = False AndAlso clsFIO.pfMakeDir(sPath2) = False Then
                    sErrMsg = sPath2 & "　の作成に失敗しました。"
                    GoTo ChkBatuEnd
                End If

                For iCount = 0 To dsDataSet.Tables(0).Rows.Count - 1

                    ' Here sKeisokubi is a relative path, "\" & sKanriNo2 & "\" & 計測日, rather than
                    ' just the date. Every path below is sPath2 followed by it.
                    sKeisokubi = "\" & sKanriNo2 & "\" & dsDataSet.Tables(0).Rows(iCount).Item("計測日")
                    sFileName = dsDataSet.Tables(0).Rows(iCount).Item("ファイル名称")

                    If clsFIO.pfCheckDir(sPath2 & sKeisokubi) = False AndAlso clsFIO.pfMakeDir(sPath2 & sKeisokubi) = False Then
                        sErrMsg = sPath2 & sKeisokubi & "　の作成に失敗しました。"
                        GoTo ChkBatuEnd
                    End If

                    '既に存在するか
                    If clsFIO.pfCheckFile(sPath2 & sKeisokubi & "\" & sFileName) = True Then

                        '既に存在していたら削除してファイルを書き込み
                        If clsFIO.pfDeleteFile(sPath2 & sKeisokubi & "\" & sFileName) = False Then

                            sErrMsg = sPath2 & sKeisokubi & "\" & sFileName & "　の削除に失敗しました。"
                            GoTo ChkBatuEnd

                        End If
                    End If

                    fsFileStream = New FileStream(sPath2 & sKeisokubi & "\" & sFileName, FileMode.CreateNew)
                    bWriter = New BinaryWriter(fsFileStream)
                    bWriter.Write(dsDataSet.Tables(0).Rows(iCount).Item("ＣＳＶファイル"))

                    bWriter.Close()
                    fsFileStream.Close()
                    fsFileStream = Nothing
                    bWriter = Nothing

                Next

                bRet = True
            End If


        Else

            LastErrInf = clsDBO.LastErrInf
            ErrMsg = clsDBO.ErrMsg
        End If

ChkBatuEnd:
        clsFIO = Nothing
        RecoverCSV_ByKokyaku = bRet

    End Function

#End Region

#Region "関数 - 終了処理"
    '------------------------------------------------------------------------------------------------------------------
    '   切断用実行関数群
    '------------------------------------------------------------------------------------------------------------------
    Public Function Disconnect() As Boolean

        Dim bRet As Boolean

        bRet = False

        ' Returns True only when clsDBO.ClearPoolSC reports success. Unlike the query methods, it
        ' copies no error details on failure.
        If clsDBO.ClearPoolSC Then bRet = True

        Disconnect = bRet

    End Function
#End Region

End Class
