' Exports the database's master and measurement data for an older layout. A button runs a
' background job after the user confirms. That job reads panel makers, panel types, customers and
' measurement records through clsSqlmdl, renumbers maker and customer codes into gap-free
' four-digit codes, and appends "_" to names. It then rewrites each customer's CSV data and saves
' the conversion tables into a CONV\ subfolder. fWriteStart locks the UI before the job and
' fWriteEnd restores it afterwards. The form-level lists, error flag and message carry results
' from the worker thread to the completion handler.
Imports ST_DBDataWrite.clsDefine
Imports System.IO

Public Class frmDBWrite

    ''' <summary>
    ''' Filled by bgwDbAccess_DoWork on each run and cleared at the start of the matching stage, so
    ''' their contents reflect only the latest export.
    ''' </summary>
    Public sArrSokutei As New ArrayList
    Public sArrKokyaku As New ArrayList
    Public sArrPanel As New ArrayList
    Public sArrMaker As New ArrayList
    ''' <summary>
    ''' Maps each original four-digit customer number to its renumbered code, or to "" when that
    ''' number had no readable record.
    ''' </summary>
    Public sConvKokyaku As New Hashtable
    Public sConvMaker As New Hashtable

    ''' <summary>
    ''' Set on the worker thread when a stage fails, and read by bgwDbAccess_RunWorkerCompleted to
    ''' decide whether to show sDispMassage in red.
    ''' </summary>
    Private bDispMessage As Boolean
    Private sDispMassage As String

    ''' <summary>
    ''' Marks that a failure happened after output had begun, so fWriteEnd deletes the partly
    ''' written CONV\ folder.
    ''' </summary>
    Private bDelFile As Boolean

    Public Sub New()
        InitializeComponent()

        StartPosition = FormStartPosition.CenterScreen
    End Sub

#Region " Form処理 "

    '****************************************************************************
    '*  機能     ： 初期化処理
    '*  備考     ： 
    '***************************************************************************/
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sFileName As String
        Dim sLogFolder As String
        Dim sDBFolder As String

        sFileName = ""
        sLogFolder = ""
        sDBFolder = ""

        ' Shifts the centred window up by 24 pixels.
        Me.Top = Me.Top - 24

        lblMsg.Visible = False

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

        Dim assm As System.Reflection.Assembly
        assm = System.Reflection.Assembly.GetExecutingAssembly()
        Dim ver As Version = assm.GetName().Version
        Me.Text = Me.Text & " : " & "(" & ver.ToString() & ")"

        ' Both default paths end in a backslash because later code appends "CONV\" directly to the
        ' output path text.
        txtVer1InstorllPath.Text = "C:\Trace_PC\"
        sDBFolder = Application.StartupPath & "\..\OUTDATA\"
        ' GetFullPath resolves the ".." so the text box shows the absolute OUTDATA folder next to
        ' the startup folder.
        txtDbOutputPath.Text = System.IO.Path.GetFullPath(sDBFolder)

        tmrSignal.Enabled = False
        tmrSignal.Interval = 1000
        lblSignal.Visible = False
        pbDbAccess.Visible = False
        pbDbAccess.Value = 0
        pbDbAccess.Maximum = 100
        pbDbAccess.Minimum = 0

        bDispMessage = False
        sDispMassage = ""
    End Sub

    Private Sub frmDBWrite_Activated(ByVal sender As Object, _
                               ByVal e As System.EventArgs) Handles Me.Activated
        ' Restores this fixed size each time the form is activated.
        Me.Height = 421
        Me.Width = 528
    End Sub

#End Region

#Region " ボタン処理 "

    Private Sub btnWriteDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteDB.Click
        Dim sqlmdl As New clsSqlmdl
        Dim mclsDataAccess As New clsDataAccess
        Dim sQuery As String = ""
        Dim sVerName As String = ""
        Dim sErrMsg As String = ""
        Dim dirret As DialogResult

        dirret = MessageBox.Show("DBデータを出力しますか？", _
              "確認", _
              MessageBoxButtons.YesNo, _
              MessageBoxIcon.Warning, _
              MessageBoxDefaultButton.Button2)
        'ダイアログを表示する
        Select Case dirret
            ' Yes falls through to start the export; No returns without changing anything.
            Case Windows.Forms.DialogResult.Yes
            Case Windows.Forms.DialogResult.No
                Exit Sub
        End Select

        ' The UI is locked before the worker starts, and fWriteEnd unlocks it when the worker
        ' completes.
        fWriteStart()

        'BackgroundWorker実行中か調べる
        If bgwDbAccess.IsBusy = False Then
            'BackgroundWorkerを開始する
            bgwDbAccess.RunWorkerAsync()

        Else
            ' A worker that is already running means no new run starts, so the UI locked just
            ' above is released immediately.
            fWriteEnd()
        End If

    End Sub

    Private Sub btnEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnd.Click
        Me.Close()
        Me.Dispose()
        End

    End Sub

#End Region

#Region " 独自関数 "

    'DBデータ書き出し処理の開始処理
    Public Function fWriteStart() As Boolean
        fWriteStart = False

        btnDbDataOutputPath.Enabled = False
        btnVer1InstollPath.Enabled = False
        btnWriteDB.Enabled = False
        btnEnd.Enabled = False
        'システムボタン。コントロールボックス指定。false：非表示　true：表示
        Me.ControlBox = False

        tmrSignal.Enabled = True
        lblSignal.Visible = True
        pbDbAccess.Visible = True
        pbDbAccess.Value = 0

        lblMsg.Visible = False
        lblMsg.ForeColor = Color.Black
        bDispMessage = False
        sDispMassage = ""

        ' Clearing the flag here means a stale delete request from an earlier run cannot remove a
        ' new run's output.
        bDelFile = False

        fWriteStart = True
    End Function

    'DBデータ書き出し処理の終了処理
    Public Function fWriteEnd() As Boolean
        Dim mclsFileIO As New clsFileIO
        Dim sDeletePath As String

        fWriteEnd = False

        btnDbDataOutputPath.Enabled = True
        btnVer1InstollPath.Enabled = True
        btnWriteDB.Enabled = True
        btnEnd.Enabled = True
        'システムボタン。コントロールボックス指定。false：非表示　true：表示
        Me.ControlBox = True

        tmrSignal.Enabled = False
        lblSignal.Visible = False
        pbDbAccess.Visible = False

        ' If the CONV\ folder cannot be deleted, the flag stays set until the next fWriteStart
        ' clears it.
        If bDelFile = True Then
            sDeletePath = txtDbOutputPath.Text.Trim & "CONV\"
            If mclsFileIO.pfDeleteDir(sDeletePath) = True Then
                bDelFile = False
            End If
        End If

        fWriteEnd = True
    End Function

#End Region

#Region " 参照ボタンのダイアログ表示処理 "

    Private Sub btnVer1InstollPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVer1InstollPath.Click
        Dim clsDlg As New clsDialog
        Dim sOldPath As String = ""
        Dim sNewPath As String = ""

        If Not txtVer1InstorllPath.Text.Trim = "" Then
            sOldPath = txtVer1InstorllPath.Text
        End If

        If clsDlg.dlgFolderBrowser("フォルダ参照", sOldPath, sNewPath, True) = True Then
            ' A backslash is added so later path concatenation such as "CONV\" forms a valid path.
            txtVer1InstorllPath.Text = sNewPath & "\"
        End If
        clsDlg = Nothing

    End Sub

    Private Sub btnDbDataOutputPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDbDataOutputPath.Click
        Dim clsDlg As New clsDialog
        Dim sOldPath As String = ""
        Dim sNewPath As String = ""

        If Not txtDbOutputPath.Text.Trim = "" Then
            sOldPath = txtDbOutputPath.Text
        End If

        If clsDlg.dlgFolderBrowser("フォルダ参照", sOldPath, sNewPath, True) = True Then
            txtDbOutputPath.Text = sNewPath & "\"
        End If
        clsDlg = Nothing
    End Sub

#End Region

#Region " 処理中の点滅表示 "

    Private Sub tmrSignal_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSignal.Tick
        If lblSignal.Visible Then
            lblSignal.Visible = False
        Else
            ' The label reappears only while the timer is running, so it blinks at the 1000 ms
            ' interval set in MainForm_Load and stays hidden once stopped.
            If tmrSignal.Enabled Then
                lblSignal.Visible = True
            End If
        End If

    End Sub

#End Region

#Region " DBデータ書き出し処理 "

    Private Sub bgwDbAccess_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwDbAccess.DoWork
        Dim sqlmdl As New clsSqlmdl
        Dim mclsDataAccess As New clsDataAccess
        Dim sQuery As String = ""
        Dim sVerName As String = ""
        Dim sErrMsg As String = ""
        Dim iMaxCode As Integer = 0
        Dim iLoop As Integer = 0
        Dim iCode As Integer = 0
        Dim sNewCode As String = ""
        Dim sOldCode As String = ""

        Dim sAllPath As String

        'インスタンス作成
        Dim uPanelMaker As PANEL_MAKER
        Dim uPanel As New PANEL
        Dim uKokyaku As New KOKYAKU
        Dim uSokutei As New KEISOKU_DATA

        ' GetPanelMakerMaxCode returns the highest maker code as text in sQuery. A non-numeric
        ' value makes CInt throw, and the exception reaches the completion handler as e.Error.
        If sqlmdl.GetPanelMakerMaxCode(sQuery) = False Then
            sDispMassage = sqlmdl.ErrMsg
            bDispMessage = True
            Exit Sub
        Else
            iMaxCode = CInt(sQuery)

            sArrMaker.Clear()
            sConvMaker.Clear()

            iCode = 1
            ' Because iCode starts at 1, this test only checks that the highest code is at least
            ' 1. Otherwise the run stops with clsSqlmdl's error message.
            If iCode <= iMaxCode Then
                ' Codes 1 to max are probed in order, and each readable maker takes the next free
                ' code. Example: with max 3 and no name for 0002, sConvMaker becomes 0001→0001,
                ' 0002→"", 0003→0002, and sArrMaker holds two makers.
                For iLoop = 1 To iMaxCode
                    'インスタンス生成
                    uPanelMaker = New clsDefine.PANEL_MAKER()

                    uPanelMaker.sPanelMaker = Format(iLoop, "0000")
                    'パネルメーカー名を取得
                    If sqlmdl.GetPanelMakerName(uPanelMaker.sPanelMaker, uPanelMaker.sPanelMakerName) = False Then
                        ' Unreadable codes still get an entry, mapped to "", so later lookups of
                        ' that code find a key.
                        sConvMaker.Add(uPanelMaker.sPanelMaker, "")
                        Continue For
                    End If

                    'パネルメーカー名コード配列を登録
                    sArrMaker.Add(uPanelMaker)
                    'パネルメーカー名コード変換テーブルを登録
                    sConvMaker.Add(uPanelMaker.sPanelMaker, Format(iCode, "0000"))
                    iCode = iCode + 1
                Next
            Else
                sDispMassage = sqlmdl.ErrMsg
                bDispMessage = True
                Exit Sub
            End If
        End If
        ' Each stage reports a fixed percentage, which ProgressChanged copies into pbDbAccess on
        ' the UI thread.
        bgwDbAccess.ReportProgress(10)

        'パネル型コード変換テーブルクリア
        sArrPanel.Clear()
        'パネル型情報取得
        If sqlmdl.GetPanelInfAll(sArrPanel) = False Then
            sDispMassage = sqlmdl.ErrMsg
            bDispMessage = True
            Exit Sub
        End If
        bgwDbAccess.ReportProgress(20)

        '顧客情報取得
        If sqlmdl.GetKokyakuMaxCode(sQuery) = False Then
            sDispMassage = sqlmdl.ErrMsg
            bDispMessage = True
            Exit Sub
        Else
            iMaxCode = CInt(sQuery)

            sArrKokyaku.Clear()
            sConvKokyaku.Clear()

            iCode = 1
            If iCode <= iMaxCode Then
                ' Customers are renumbered the same way as makers. Skipped numbers map to "" and
                ' readable ones get consecutive codes from 0001.
                For iLoop = 1 To iMaxCode
                    'インスタンス生成
                    uKokyaku = New clsDefine.KOKYAKU()

                    uKokyaku.sKokyakuNo = Format(iLoop, "0000")
                    '顧客情報を取得
                    If sqlmdl.GetKokyakuInf(uKokyaku) = False Then
                        sConvKokyaku.Add(uKokyaku.sKokyakuNo, "")
                        Continue For
                    End If

                    '顧客コード配列を登録
                    sArrKokyaku.Add(uKokyaku)
                    '顧客コード変換テーブルを登録
                    sConvKokyaku.Add(uKokyaku.sKokyakuNo, Format(iCode, "0000"))
                    iCode = iCode + 1
                Next
            Else
                sDispMassage = sqlmdl.ErrMsg
                bDispMessage = True
                Exit Sub
            End If
        End If
        bgwDbAccess.ReportProgress(30)

        '測定管理ファイル情報取得
        sArrSokutei.Clear()
        If sqlmdl.GetKeisokuKanriAll(sArrSokutei) = False Then
            sDispMassage = sqlmdl.ErrMsg
            bDispMessage = True
            Exit Sub
        End If
        bgwDbAccess.ReportProgress(40)

        ' The conversion stages below depend on sConvMaker and sConvKokyaku, so they run only
        ' after every lookup stage above has succeeded.
        sAllPath = txtDbOutputPath.Text.Trim
        'パネルメーカーコード変換
        If sArrMaker.Count > 0 Then
            For iLoop = 0 To sArrMaker.Count - 1
                uPanelMaker = CType(sArrMaker(iLoop), PANEL_MAKER)
                '書き換え後のパネルメーカーコードを取得
                uPanelMaker.sPanelMaker = CStr(sConvMaker.Item(uPanelMaker.sPanelMaker))
                'パネルメーカー名に続き記号を付ける
                uPanelMaker.sPanelMakerName = uPanelMaker.sPanelMakerName & "_"
                ' Stores the item back. PANEL_MAKER is a structure, so CType unboxed a copy.
                sArrMaker(iLoop) = uPanelMaker
            Next
        End If
        bgwDbAccess.ReportProgress(50)

        'パネル型コード変換
        If sArrPanel.Count > 0 Then
            For iLoop = 0 To sArrPanel.Count - 1
                uPanel = CType(sArrPanel(iLoop), PANEL)
                'パネル型に続き記号を付ける
                uPanel.sPanelKata = uPanel.sPanelKata & "_"
                'パネルメーカーコードに値がある場合
                If Not uPanel.sPanelMaker = "" Then
                    '書き換え後のパネルメーカーコードを取得
                    uPanel.sPanelMaker = CStr(sConvMaker.Item(uPanel.sPanelMaker))
                End If
                sArrPanel(iLoop) = uPanel
            Next
        End If
        bgwDbAccess.ReportProgress(60)

        '顧客コード変換
        If sArrKokyaku.Count > 0 Then
            For iLoop = 0 To sArrKokyaku.Count - 1
                uKokyaku = CType(sArrKokyaku(iLoop), KOKYAKU)
                '書き換え後の顧客コードを取得
                uKokyaku.sKokyakuNo = CStr(sConvKokyaku.Item(uKokyaku.sKokyakuNo))
                '顧客名に続き記号を付ける
                uKokyaku.sKokyakuName = uKokyaku.sKokyakuName & "_"
                'パネルメーカーコードに値がある場合
                If Not uKokyaku.sPanelMaker = "" Then
                    '書き換え後のパネルメーカーコードを取得
                    uKokyaku.sPanelMaker = CStr(sConvMaker.Item(uKokyaku.sPanelMaker))
                End If
                If Not uKokyaku.sPanelKata = "" Then
                    'パネル型に続き記号を付ける
                    uKokyaku.sPanelKata = uKokyaku.sPanelKata & "_"
                End If
                sArrKokyaku(iLoop) = uKokyaku
            Next
        End If
        bgwDbAccess.ReportProgress(70)

        '測定管理ファイル情報のCSV再出力と
        'ver1用CONVファイル作成
        If sArrSokutei.Count > 0 Then
            For iLoop = 0 To sArrSokutei.Count - 1
                uSokutei = CType(sArrSokutei(iLoop), KEISOKU_DATA)
                ' The old code is kept so RecoverCSV_ByKokyaku can locate the existing data, while
                ' the record itself takes the renumbered customer code.
                sOldCode = uSokutei.sCode
                '書き換え後の顧客コードを取得
                sNewCode = CStr(sConvKokyaku.Item(uSokutei.sCode))
                uSokutei.sCode = sNewCode
                'CSV作成先フォルダ名を設定
                sAllPath = txtDbOutputPath.Text.Trim

                ' sDispMassage is passed so the call can supply the failure text. From this stage
                ' on, files have been written, so bDelFile is set to remove the CONV\ output.
                If sqlmdl.RecoverCSV_ByKokyaku(sOldCode, sNewCode, sAllPath, sDispMassage) = False Then
                    bDelFile = True
                    bDispMessage = True
                    Exit Sub
                End If

                sArrSokutei(iLoop) = uSokutei
            Next
        End If
        bgwDbAccess.ReportProgress(80)

        'ver1用チェックデータファイル作成
        sAllPath = txtDbOutputPath.Text.Trim & "CONV\"
        If mclsDataAccess.SaveCnvMakerTbl(sAllPath, sArrMaker) = False Then
            'エラー
            sDispMassage = sAllPath & "　の作成に失敗しました。"
            bDispMessage = True
            bDelFile = True
            Exit Sub
        End If

        'ver1用CONVファイル作成
        If mclsDataAccess.SaveCnvPanelTbl(sAllPath, sArrPanel) = False Then
            sDispMassage = sAllPath & "　の作成に失敗しました。"
            bDispMessage = True
            bDelFile = True
            Exit Sub
        End If
        bgwDbAccess.ReportProgress(90)

        'ver1用CONVファイル作成
        If mclsDataAccess.SaveCnvKokyakuTbl(sAllPath, sArrKokyaku) = False Then
            sDispMassage = sAllPath & "　の作成に失敗しました。"
            bDispMessage = True
            bDelFile = True
            Exit Sub
        End If

        'ver1用測定管理ファイルCONVファイル作成
        If mclsDataAccess.SaveCnvSokuteiTbl(sAllPath, sArrSokutei) = False Then
            sDispMassage = sAllPath & "　の作成に失敗しました。"
            bDispMessage = True
            bDelFile = True
            Exit Sub
        End If
        bgwDbAccess.ReportProgress(100)

    End Sub

    Private Sub bgwDbAccess_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwDbAccess.ProgressChanged
        pbDbAccess.Value = e.ProgressPercentage
    End Sub

    Private Sub bgwDbAccess_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwDbAccess.RunWorkerCompleted
        ' Calling fWriteEnd first re-enables the controls and removes a partial CONV\ folder
        ' before any message is shown.
        fWriteEnd()

        If e.Cancelled = True Then
        ElseIf e.Error IsNot Nothing OrElse bDispMessage = True Then
            lblMsg.Visible = True
            lblMsg.ForeColor = Color.Red
            ' An unhandled exception from DoWork takes precedence over the stage message collected
            ' in sDispMassage. A successful run leaves lblMsg hidden.
            lblMsg.Text = If(e.Error Is Nothing, sDispMassage, e.Error.Message)
            Return
        Else

        End If

    End Sub

#End Region

End Class
