<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddToList
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddToList))
        Me.btnEnd = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblSignal = New System.Windows.Forms.Label()
        Me.btnInstollPathForVer2 = New System.Windows.Forms.Button()
        Me.btnDataOutputPathFromVer1 = New System.Windows.Forms.Button()
        Me.txtInstollPathForVer2 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDataOutputPathFromVer1 = New System.Windows.Forms.TextBox()
        Me.btnAddToVer2 = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lbl_bralelia_logo = New System.Windows.Forms.Label()
        Me.tmrSignal = New System.Windows.Forms.Timer(Me.components)
        Me.pbListAdd = New System.Windows.Forms.ProgressBar()
        Me.bgwListAdd = New System.ComponentModel.BackgroundWorker()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnEnd
        '
        Me.btnEnd.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnEnd.Location = New System.Drawing.Point(303, 312)
        Me.btnEnd.Name = "btnEnd"
        Me.btnEnd.Size = New System.Drawing.Size(182, 34)
        Me.btnEnd.TabIndex = 10
        Me.btnEnd.Text = "終　了"
        Me.btnEnd.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 24.0!)
        Me.Label1.Location = New System.Drawing.Point(74, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(244, 33)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "リスト追加ツール"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.pbListAdd)
        Me.GroupBox1.Controls.Add(Me.lblSignal)
        Me.GroupBox1.Controls.Add(Me.btnInstollPathForVer2)
        Me.GroupBox1.Controls.Add(Me.btnDataOutputPathFromVer1)
        Me.GroupBox1.Controls.Add(Me.txtInstollPathForVer2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtDataOutputPathFromVer1)
        Me.GroupBox1.Controls.Add(Me.btnAddToVer2)
        Me.GroupBox1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!)
        Me.GroupBox1.Location = New System.Drawing.Point(27, 58)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(458, 222)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        '
        'lblSignal
        '
        Me.lblSignal.AutoSize = True
        Me.lblSignal.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSignal.ForeColor = System.Drawing.Color.Red
        Me.lblSignal.Location = New System.Drawing.Point(67, 122)
        Me.lblSignal.Name = "lblSignal"
        Me.lblSignal.Size = New System.Drawing.Size(114, 33)
        Me.lblSignal.TabIndex = 10
        Me.lblSignal.Text = "処理中"
        '
        'btnInstollPathForVer2
        '
        Me.btnInstollPathForVer2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnInstollPathForVer2.Location = New System.Drawing.Point(367, 96)
        Me.btnInstollPathForVer2.Name = "btnInstollPathForVer2"
        Me.btnInstollPathForVer2.Size = New System.Drawing.Size(75, 23)
        Me.btnInstollPathForVer2.TabIndex = 4
        Me.btnInstollPathForVer2.Text = "参照"
        Me.btnInstollPathForVer2.UseVisualStyleBackColor = True
        '
        'btnDataOutputPathFromVer1
        '
        Me.btnDataOutputPathFromVer1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnDataOutputPathFromVer1.Location = New System.Drawing.Point(367, 34)
        Me.btnDataOutputPathFromVer1.Name = "btnDataOutputPathFromVer1"
        Me.btnDataOutputPathFromVer1.Size = New System.Drawing.Size(75, 23)
        Me.btnDataOutputPathFromVer1.TabIndex = 2
        Me.btnDataOutputPathFromVer1.Text = "参照"
        Me.btnDataOutputPathFromVer1.UseVisualStyleBackColor = True
        '
        'txtInstollPathForVer2
        '
        Me.txtInstollPathForVer2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtInstollPathForVer2.Location = New System.Drawing.Point(6, 96)
        Me.txtInstollPathForVer2.Name = "txtInstollPathForVer2"
        Me.txtInstollPathForVer2.Size = New System.Drawing.Size(345, 23)
        Me.txtInstollPathForVer2.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(142, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Ver2のインストール先"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(138, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Ver1データの出力先"
        '
        'txtDataOutputPathFromVer1
        '
        Me.txtDataOutputPathFromVer1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtDataOutputPathFromVer1.Location = New System.Drawing.Point(6, 34)
        Me.txtDataOutputPathFromVer1.Name = "txtDataOutputPathFromVer1"
        Me.txtDataOutputPathFromVer1.Size = New System.Drawing.Size(345, 23)
        Me.txtDataOutputPathFromVer1.TabIndex = 1
        '
        'btnAddToVer2
        '
        Me.btnAddToVer2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnAddToVer2.Location = New System.Drawing.Point(270, 173)
        Me.btnAddToVer2.Name = "btnAddToVer2"
        Me.btnAddToVer2.Size = New System.Drawing.Size(182, 31)
        Me.btnAddToVer2.TabIndex = 5
        Me.btnAddToVer2.Text = "リスト追加"
        Me.btnAddToVer2.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Location = New System.Drawing.Point(0, 353)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(512, 30)
        Me.lblMsg.TabIndex = 0
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_bralelia_logo
        '
        Me.lbl_bralelia_logo.Image = CType(resources.GetObject("lbl_bralelia_logo.Image"), System.Drawing.Image)
        Me.lbl_bralelia_logo.Location = New System.Drawing.Point(98, 312)
        Me.lbl_bralelia_logo.Name = "lbl_bralelia_logo"
        Me.lbl_bralelia_logo.Size = New System.Drawing.Size(100, 34)
        Me.lbl_bralelia_logo.TabIndex = 0
        '
        'tmrSignal
        '
        Me.tmrSignal.Interval = 1000
        '
        'pbListAdd
        '
        Me.pbListAdd.Location = New System.Drawing.Point(8, 173)
        Me.pbListAdd.Name = "pbListAdd"
        Me.pbListAdd.Size = New System.Drawing.Size(250, 30)
        Me.pbListAdd.TabIndex = 11
        '
        'bgwListAdd
        '
        Me.bgwListAdd.WorkerReportsProgress = True
        '
        'frmAddToList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(512, 383)
        Me.Controls.Add(Me.lbl_bralelia_logo)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnEnd)
        Me.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAddToList"
        Me.Text = "ストリングトレーサ測定データ管理ソフトウェア"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnEnd As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnAddToVer2 As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lbl_bralelia_logo As System.Windows.Forms.Label
    Friend WithEvents txtDataOutputPathFromVer1 As System.Windows.Forms.TextBox
    Friend WithEvents btnInstollPathForVer2 As System.Windows.Forms.Button
    Friend WithEvents btnDataOutputPathFromVer1 As System.Windows.Forms.Button
    Friend WithEvents txtInstollPathForVer2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblSignal As System.Windows.Forms.Label
    Friend WithEvents tmrSignal As System.Windows.Forms.Timer
    Friend WithEvents pbListAdd As System.Windows.Forms.ProgressBar
    Friend WithEvents bgwListAdd As System.ComponentModel.BackgroundWorker

End Class
