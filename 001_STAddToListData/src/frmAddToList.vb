' Merges Ver1 maker, panel, customer and measurement lists, read from the CONV subfolder of a Ver1
' output folder, into the lists read from the DATA subfolder of a Ver2 install folder. Appended
' codes are shifted by the current Ver2 maxima, and each measurement folder is copied into the CSV
' subfolder under its new code. A confirmed button click calls fWriteStart to lock the form, then
' starts the BackgroundWorker, whose DoWork reads, renumbers, copies and saves while reporting
' progress to the bar. DoWork reports failures through the shared fields sDispMassage and
' bDispMessage instead of exceptions, and RunWorkerCompleted passes them to fWriteEnd, which
' unlocks the form.
Imports System.ComponentModel
Imports System.IO
Public Class frmAddToList

    ''' <summary>
    ''' The four Ver2 lists below receive the appended Ver1 records and are the lists saved back to
    ''' DATA, so they hold the merged result after a run.
    ''' </summary>
    Public sArrSokutei As New ArrayList            '測定データ
    Public sArrKokyaku As New ArrayList            '顧客データ
    Public sArrPanel As New ArrayList              'パネルデータ
    Public sArrMaker As New ArrayList              'メーカデータ
    Public sArrSokuteiV1 As New ArrayList            '測定データ(Ver1)
    Public sArrKokyakuV1 As New ArrayList            '顧客データ(Ver1)
    Public sArrPanelV1 As New ArrayList              'パネルデータ(Ver1)
    Public sArrMakerV1 As New ArrayList              'メーカデータ(Ver1)
    Public sConvKokyaku As New Hashtable            'コンバート用データ
    Public sConvMaker As New Hashtable              'コンバート用データ

    ''' <summary>
    ''' Set True by DoWork on any handled failure so RunWorkerCompleted shows the message in red;
    ''' reset in Load and fWriteStart.
    ''' </summary>
    Private bDispMessage As Boolean
    ''' <summary>
    ''' Failure text for the label; passed ByRef to fReadData and fReadDataVer1 so their error text
    ''' lands here directly.
    ''' </summary>
    Private sDispMassage As String

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.StartPosition() = FormStartPosition.CenterScreen
    End Sub

    Private Sub MainForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load


        Dim sVerInfoUnit As String = ""                       'Verのユニット
        Dim sVerInfoDate As String = ""                       'Verの日付
        Dim sOutDataPath As String = ""
        Dim myAssembly As System.Reflection.Assembly
        Dim VerInfo As Version

        '初期表示
        Me.Top = Me.Top - 24
        Me.lblMsg.Visible = False

        '画面サイズ
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

        myAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        VerInfo = myAssembly.GetName().Version
        Me.Text = Me.Text & " : (" & VerInfo.ToString() & ")"

        ' GetFullPath resolves the "..", e.g. startup folder C:\App\bin gives C:\App\OUTDATA\; the
        ' trailing backslash matters because DoWork appends "CONV\" directly.
        sOutDataPath = Application.StartupPath & "\..\OUTDATA\"
        Me.txtDataOutputPathFromVer1.Text() = System.IO.Path.GetFullPath(sOutDataPath)

        ' Ends in a backslash because DoWork appends "DATA\" and "CSV\" without a separator.
        Me.txtInstollPathForVer2.Text() = "C:\StringTracerPC\"

        '信号（入）のタイマー停止
        Me.tmrSignal.Enabled = False
        ' One-second ticks make the signal label blink while the worker runs.
        Me.tmrSignal.Interval = 1000
        Me.lblSignal.Visible = False

        '信号（出）の設定
        Me.pbListAdd.Visible = False
        Me.pbListAdd.Value = 0
        Me.pbListAdd.Maximum = 100
        Me.pbListAdd.Minimum = 0

        '終了
        bDispMessage = False
        sDispMassage = ""
    End Sub
    Private Sub frmAddToList_Activated(sender As Object, _
                          e As System.EventArgs) Handles Me.Activated
        'フォーム(枠)のサイズ設定
        Me.Height = 421
        Me.Width = 528
    End Sub
    Private Sub btnAddToVer2_Click(sender As System.Object, e As System.EventArgs) Handles btnAddToVer2.Click

        Dim Result As DialogResult
        Dim sMsg As String = ""

        Result = MessageBox.Show("データを追加しますか？", "確認", MessageBoxButtons.YesNo, _
                MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)

        ' Yes falls through to start the work; No leaves without touching the form.
        Select Case Result
            Case DialogResult.Yes
            Case DialogResult.No

                '表示更新
                Exit Sub
        End Select

        '開始
        Call fWriteStart()

        'バックグラウンド処理
        If bgwListAdd.IsBusy <> True Then
            ' Starts only when the worker is idle; otherwise fWriteEnd unlocks the form at once
            ' with an empty message.
            bgwListAdd.RunWorkerAsync()

        Else
            '呼出終了
            Call fWriteEnd(sMsg)
        End If

    End Sub

    ''' <summary>
    ''' End terminates the whole process after the form is closed.
    ''' </summary>
    Private Sub btnEnd_Click(sender As System.Object, e As System.EventArgs) Handles btnEnd.Click
        'フォームクローズ
        Me.Close()
        'フォームを破棄
        Me.Dispose()
        'アプリケーション終了
        End
    End Sub
    ''' <summary>
    ''' Locks both folder buttons, the add and end buttons and the close box so the paths DoWork
    ''' reads cannot change and the form cannot close mid-run; it also clears the previous message
    ''' state and always returns True.
    ''' </summary>
    Public Function fWriteStart() As Boolean

        Dim bRetValue As Boolean = False

        'ボタンの使用不許可
        Me.btnInstollPathForVer2.Enabled() = False
        Me.btnDataOutputPathFromVer1.Enabled() = False
        Me.btnAddToVer2.Enabled() = False
        Me.btnEnd.Enabled() = False
        Me.ControlBox = False           '閉じるボタンの使用不許可

        '信号（入）のタイマー開始
        Me.tmrSignal.Enabled = True
        Me.lblSignal.Visible = True

        '信号（出）の設定
        Me.pbListAdd.Visible = True
        Me.pbListAdd.Value = 0

        '終了
        Me.lblMsg.Visible = False
        Me.lblMsg.ForeColor = Color.Black
        bDispMessage = False
        sDispMassage = ""

        '戻り値
        bRetValue = True

        Return bRetValue
    End Function

    ''' <summary>終了処理(ボタン等操作処理)</summary>
    ''' <returns>True(正常終了) or False(異常終了)</returns>
    Public Function fWriteEnd(sMsg As String) As Boolean

        ' Undoes fWriteStart and puts the message text on the label, but leaves its visibility and
        ' colour to RunWorkerCompleted; always returns True.
        Dim bRetValue As Boolean = False

        'ボタンの使用許可
        Me.btnInstollPathForVer2.Enabled() = True
        Me.btnDataOutputPathFromVer1.Enabled() = True
        Me.btnAddToVer2.Enabled() = True
        Me.btnEnd.Enabled() = True
        Me.ControlBox = True           '閉じるボタンの使用許可

        '終了
        Me.lblMsg.Text = sMsg

        '信号（入）のタイマー停止
        Me.tmrSignal.Enabled = False
        Me.lblSignal.Visible = False

        '信号（出）の設定
        Me.pbListAdd.Visible = False

        '戻り値
        bRetValue = True

        Return bRetValue
    End Function
    ''' <summary>
    ''' Each of the four Ver2 tables is tried even after an earlier failure, so the message names
    ''' every failed table, e.g. panel and customer failing gives "パネル情報、顧客情報の設定で失敗しました。"; the "、"
    ''' is added only when something already failed.
    ''' </summary>
    Public Function fReadData(sPath As String, _
                                ByRef sErrMsg As String) As Boolean

        '戻り値
        Dim bRetValue As Boolean = True

        'IO
        Dim DataAccess As New clsDataAccess

        '格納エリア初期化
        sErrMsg = ""

        'メーカ
        If DataAccess.SetMakerTbl(sPath, sArrMaker) = False Then
            sErrMsg = sErrMsg & "メーカ情報"
            bRetValue = False
        End If

        'パネル
        If DataAccess.SetPanelTbl(sPath, sArrPanel) = False Then
            If bRetValue = False Then
                sErrMsg = sErrMsg & "、"
            End If
            sErrMsg = sErrMsg & "パネル情報"
            bRetValue = False
        End If

        '顧客
        If DataAccess.SetKokyakuTbl(sPath, sArrKokyaku) = False Then
            If bRetValue = False Then
                sErrMsg = sErrMsg & "、"
            End If
            sErrMsg = sErrMsg & "顧客情報"
            bRetValue = False
        End If

        '測定
        If DataAccess.SetSokuteiTbl(sPath, sArrSokutei) = False Then
            If bRetValue = False Then
                sErrMsg = sErrMsg & "、"
            End If
            sErrMsg = sErrMsg & "測定情報"
            bRetValue = False
        End If

        If bRetValue = False Then
            sErrMsg = sErrMsg & "の設定で失敗しました。"
        End If

        DataAccess = Nothing

        Return bRetValue
    End Function
    ''' <summary>
    ''' Same pattern as fReadData but fills the Ver1 lists and ends the message with the Ver1
    ''' suffix.
    ''' </summary>
    Public Function fReadDataVer1(sPath As String, _
                                ByRef sErrMsg As String) As Boolean

        '戻り値
        Dim bRetValue As Boolean = True

        'IO
        Dim DataAccess As New clsDataAccess

        '格納エリア初期化
        sErrMsg = ""

        'メーカ
        If DataAccess.SetMakerTbl(sPath, sArrMakerV1) = False Then
            sErrMsg = sErrMsg & "メーカ情報"
            bRetValue = False
        End If

        'パネル
        If DataAccess.SetPanelTbl(sPath, sArrPanelV1) = False Then
            If bRetValue = False Then
                sErrMsg = sErrMsg & "、"
            End If
            sErrMsg = sErrMsg & "パネル情報"
            bRetValue = False
        End If

        '顧客
        If DataAccess.SetKokyakuTbl(sPath, sArrKokyakuV1) = False Then
            If bRetValue = False Then
                sErrMsg = sErrMsg & "、"
            End If
            sErrMsg = sErrMsg & "顧客情報"
            bRetValue = False
        End If

        '測定
        If DataAccess.SetSokuteiTbl(sPath, sArrSokuteiV1) = False Then
            If bRetValue = False Then
                sErrMsg = sErrMsg & "、"
            End If
            sErrMsg = sErrMsg & "測定情報"
            bRetValue = False
        End If

        If bRetValue = False Then
            sErrMsg = sErrMsg & "のVer1ﾃﾞｰﾀ設定で失敗しました。"
        End If

        DataAccess = Nothing

        Return bRetValue
    End Function

    ''' <summary>
    ''' The initial folder is used only when the box is not blank; the chosen folder gets a trailing
    ''' backslash because DoWork appends subfolder names directly.
    ''' </summary>
    Private Sub btnDataOutputPathFromVer1_Click(sender As System.Object, e As System.EventArgs) Handles btnDataOutputPathFromVer1.Click

        Dim dlg As New clsDialog
        Dim sInitDir As String = ""
        Dim sDir As String = ""

        If Me.txtDataOutputPathFromVer1.Text.Trim() <> "" Then
            sInitDir = Me.txtDataOutputPathFromVer1.Text
        End If
        If dlg.dlgFolderBrowser("フォルダー参照", sInitDir, sDir, True) = True Then
            Me.txtDataOutputPathFromVer1.Text() = sDir & "\"
        End If

        dlg = Nothing
    End Sub

    ''' <summary>
    ''' Same as the Ver1 picker but for the Ver2 install folder, whose DATA and CSV subfolders
    ''' DoWork reads and writes.
    ''' </summary>
    Private Sub btnInstollPathForVer2_Click(sender As System.Object, e As System.EventArgs) Handles btnInstollPathForVer2.Click
        Dim dlg As New clsDialog
        Dim sInitDir As String = ""
        Dim sDir As String = ""

        If Me.txtInstollPathForVer2.Text.Trim() <> "" Then
            sInitDir = Me.txtInstollPathForVer2.Text
        End If
        If dlg.dlgFolderBrowser("フォルダー参照", sInitDir, sDir, True) = True Then
            Me.txtInstollPathForVer2.Text() = sDir & "\"
        End If

        dlg = Nothing
    End Sub

    ''' <summary>信号チカチカ</summary>
    Private Sub tmrSignal_Tick(sender As System.Object, e As System.EventArgs) Handles tmrSignal.Tick

        ' Toggles the label each tick; it is shown again only while the timer is enabled, so a
        ' late tick after fWriteEnd leaves it hidden.
        If Me.lblSignal.Visible Then
            Me.lblSignal.Visible = False
        Else
            If Me.tmrSignal.Enabled Then
                Me.lblSignal.Visible = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the whole merge in order: read both sets, append and shift makers, panels, customers,
    ''' then copy measurement folders, then save all four tables. Each step exits early with a
    ''' message on failure, leaving later steps undone.
    ''' </summary>
    Private Sub bgwListAdd_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwListAdd.DoWork

        Dim DataAccess As New clsDataAccess
        Dim FileIO As New clsFileIO
        Dim sPath As String
        Dim sOldPath As String
        Dim sValue As String = ""
        Dim iValueOld As Integer
        Dim iMakerIndex As Integer
        Dim iKokyakuIndex As Integer

        '格納エリア初期化
        Dim MakerData As New clsDefine.PANEL_MAKER
        Dim PanelData As New clsDefine.PANEL
        Dim KokyakuData As New clsDefine.KOKYAKU
        Dim SokuteiData As New clsDefine.KEISOKU_DATA

        'パスを設定
        sPath = Me.txtInstollPathForVer2.Text.Trim() & "DATA\"

        ' A failure here returns without an exception, so sDispMassage holds its text and
        ' bDispMessage has RunWorkerCompleted show it.
        If fReadData(sPath, Me.sDispMassage) = False Then
            bDispMessage = True
            Exit Sub
        End If

        ' Progress marks 10 to 50 follow each table stage; 50 to 80 covers folder copies and 90 to
        ' 100 the saves.
        Me.bgwListAdd.ReportProgress(10)

        'パスを設定
        sOldPath = Me.txtDataOutputPathFromVer1.Text.Trim() & "CONV\"

        If fReadDataVer1(sOldPath, Me.sDispMassage) = False Then
            bDispMessage = True
            Exit Sub
        End If

        Me.bgwListAdd.ReportProgress(20)

        'メーカコード最大値を取得する。
        If DataAccess.GetMakerMaxCode(sValue, Me.sArrMaker) = False Then
            Me.sDispMassage = "メーカコード最大値の取得に失敗しました。"
            bDispMessage = True
            Exit Sub
        End If

        ' The Ver2 maximum maker code becomes the offset for every appended maker code and maker
        ' reference, e.g. max 12 turns Ver1 "0003" into "0015".
        iMakerIndex = CInt(sValue)
        ' The count before AddRange is the index of the first appended record, so the loops below
        ' touch only Ver1 entries.
        iValueOld = Me.sArrMaker.Count

        '一時対応、理由は追加の単位が一拠点しかないため。
        Me.sArrMaker.AddRange(Me.sArrMakerV1)

        ' When Ver2 had no makers, the appended maker codes keep their Ver1 values.
        If iValueOld > 0 Then
            For iCnt As Integer = iValueOld To Me.sArrMaker.Count - 1

                MakerData = DirectCast(Me.sArrMaker(iCnt), clsDefine.PANEL_MAKER)
                ' Format pads to four digits; a non-numeric code makes CInt throw, which ends the
                ' worker and reaches RunWorkerCompleted as e.Error.
                MakerData.sPanelMaker = Format(CInt(MakerData.sPanelMaker) + iMakerIndex, "0000")

                'ｾｯﾄ
                Me.sArrMaker(iCnt) = MakerData

            Next
        End If

        Me.bgwListAdd.ReportProgress(30)

        ' Panels keep their own fields; only their maker reference is shifted to match the
        ' renumbered makers.
        iValueOld = Me.sArrPanel.Count

        '一時対応、理由は追加の単位が一拠点しかないため。
        Me.sArrPanel.AddRange(Me.sArrPanelV1)

        ' The maker codes were shifted when Ver2 had makers, even if it has no panels.
        If iValueOld > 0 OrElse iMakerIndex > 0 Then
            For iCnt As Integer = iValueOld To Me.sArrPanel.Count - 1

                PanelData = DirectCast(Me.sArrPanel(iCnt), clsDefine.PANEL)

                'Ver1の対応する前提は一拠点。
                If PanelData.sPanelMaker <> "" Then
                    ' An empty maker reference stays empty rather than being shifted.
                    PanelData.sPanelMaker = Format(CInt(PanelData.sPanelMaker) + iMakerIndex, "0000")
                End If


                'ｾｯﾄ
                Me.sArrPanel(iCnt) = PanelData

            Next
        End If

        Me.bgwListAdd.ReportProgress(40)

        '顧客コード最大値を取得する。
        If DataAccess.GetKokyakuMaxCode(sValue, Me.sArrKokyaku) = False Then
            Me.sDispMassage = "顧客コード最大値の取得に失敗しました。"
            bDispMessage = True
            Exit Sub
        End If
        ' The customer offset is also used to renumber measurement codes further down.
        iKokyakuIndex = CInt(sValue)
        iValueOld = Me.sArrKokyaku.Count

        '一時対応、理由は追加の単位が一拠点しかないため。
        Me.sArrKokyaku.AddRange(Me.sArrKokyakuV1)

        ' As for panels, the maker reference follows the shifted maker codes.
        If iValueOld > 0 OrElse iMakerIndex > 0 Then
            For iCnt As Integer = iValueOld To Me.sArrKokyaku.Count - 1

                KokyakuData = DirectCast(Me.sArrKokyaku(iCnt), clsDefine.KOKYAKU)

                ' Customer numbers shift by the Ver2 maximum, e.g. max 40 turns "0002" into
                ' "0042".
                KokyakuData.sKokyakuNo = Format(CInt(KokyakuData.sKokyakuNo) + iKokyakuIndex, "0000")
                'Ver1の対応する前提は一拠点。
                If KokyakuData.sPanelMaker <> "" Then
                    ' Same maker shift as for panels, so customer records still point at the
                    ' renumbered makers.
                    KokyakuData.sPanelMaker = Format(CInt(KokyakuData.sPanelMaker) + iMakerIndex, "0000")
                End If

                'ｾｯﾄ
                Me.sArrKokyaku(iCnt) = KokyakuData

            Next
        End If

        Me.bgwListAdd.ReportProgress(50)

        ' From here sPath is the copy destination; it is switched back to DATA before saving.
        sPath = Me.txtInstollPathForVer2.Text.Trim() & "CSV\"

        iValueOld = Me.sArrSokutei.Count

        '一時対応、理由は追加の単位が一拠点しかないため。
        Me.sArrSokutei.AddRange(Me.sArrSokuteiV1)

        ' No guard is needed here; with no Ver1 records the range is empty.
        For iCnt As Integer = iValueOld To Me.sArrSokutei.Count - 1

            SokuteiData = DirectCast(Me.sArrSokutei(iCnt), clsDefine.KEISOKU_DATA)

            ' Measurement codes shift by the customer offset, e.g. max 40 turns "0005" into
            ' "0045".
            sValue = Format(CInt(SokuteiData.sCode) + iKokyakuIndex, "0000")
            ' The Ver1 folder is copied under the new code, which the saved record points to. A
            ' failed copy stops the run, leaving earlier folders already copied and no data file
            ' saved.
            If FileIO.pfCopyDir(sOldPath & SokuteiData.sCode, sPath & sValue) = False Then
                Me.sDispMassage = sOldPath & SokuteiData.sCode & "　のコピーに失敗しました。"
                bDispMessage = True
                Exit Sub
            End If
            SokuteiData.sCode = sValue

            'ｾｯﾄ
            Me.sArrSokutei(iCnt) = SokuteiData

            ' The guard avoids dividing by zero when only one record was appended; e.g. old count
            ' 10 and new count 15 give a divisor of 4, so iCnt 12 reports 50 + Int(30 × 2 / 4) =
            ' 65.
            If Me.sArrSokutei.Count - 1 - iValueOld > 0 Then
                Me.bgwListAdd.ReportProgress(CInt(50.0# + Int(30.0# * ((iCnt - iValueOld) / (Me.sArrSokutei.Count - 1 - iValueOld)))))
            End If

        Next

        'pathの戻し
        sPath = Me.txtInstollPathForVer2.Text.Trim() & "DATA\"


        ' Tables are saved one at a time, so a failure part-way leaves the earlier tables already
        ' written to DATA.
        If DataAccess.SaveCnvMakerTbl(sPath, Me.sArrMaker) = False Then
            Me.sDispMassage = sPath & "　への保存に失敗しました。"
            bDispMessage = True
            Exit Sub
        End If

        If DataAccess.SaveCnvPanelTbl(sPath, Me.sArrPanel) = False Then
            Me.sDispMassage = sPath & "　への保存に失敗しました。"
            bDispMessage = True
            Exit Sub
        End If
        Me.bgwListAdd.ReportProgress(90)

        If DataAccess.SaveCnvKokyakuTbl(sPath, Me.sArrKokyaku) = False Then
            Me.sDispMassage = sPath & "　への保存に失敗しました。"
            bDispMessage = True
            Exit Sub
        End If

        If DataAccess.SaveCnvSokuteiTbl(sPath, Me.sArrSokutei) = False Then
            Me.sDispMassage = sPath & "　への保存に失敗しました。"
            bDispMessage = True
            Exit Sub
        End If

        Me.bgwListAdd.ReportProgress(100)
    End Sub

    ''' <summary>
    ''' Raised on the UI thread, so the bar can be updated directly.
    ''' </summary>
    Private Sub bgwListAdd_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwListAdd.ProgressChanged

        '変更があった時には処理中のグラフを更新

        pbListAdd.Value = e.ProgressPercentage

    End Sub

    ''' <summary>
    ''' An exception's message takes precedence over sDispMassage; after a success the label gets
    ''' the empty message and stays hidden.
    ''' </summary>
    Private Sub bgwListAdd_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwListAdd.RunWorkerCompleted

        '終了
        Call fWriteEnd(If(e.Error Is Nothing, Me.sDispMassage, e.Error.Message))

        If e.Cancelled = True Then
            '中止された場合、
        Else
            ' An exception or a failure flagged in bDispMessage shows the message label in red.
            ' fWriteStart hid it, and it stays hidden after a successful run.
            If Not (e.Error Is Nothing) OrElse bDispMessage = True Then
                '例外または失敗の場合、
                Me.lblMsg.Visible = True
                Me.lblMsg.ForeColor = Color.Red
            End If
        End If
    End Sub

End Class
