<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDBWrite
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDBWrite))
        Me.btnEnd = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblSignal = New System.Windows.Forms.Label
        Me.btnDbDataOutputPath = New System.Windows.Forms.Button
        Me.btnVer1InstollPath = New System.Windows.Forms.Button
        Me.txtDbOutputPath = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtVer1InstorllPath = New System.Windows.Forms.TextBox
        Me.btnWriteDB = New System.Windows.Forms.Button
        Me.lblMsg = New System.Windows.Forms.Label
        Me.lbl_bralelia_logo = New System.Windows.Forms.Label
        Me.tmrSignal = New System.Windows.Forms.Timer(Me.components)
        Me.bgwDbAccess = New System.ComponentModel.BackgroundWorker
        Me.pbDbAccess = New System.Windows.Forms.ProgressBar
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnEnd
        '
        Me.btnEnd.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnEnd.Location = New System.Drawing.Point(297, 312)
        Me.btnEnd.Name = "btnEnd"
        Me.btnEnd.Size = New System.Drawing.Size(182, 27)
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
        Me.Label1.Size = New System.Drawing.Size(350, 33)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "DBデータ書き出しツール"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.pbDbAccess)
        Me.GroupBox1.Controls.Add(Me.lblSignal)
        Me.GroupBox1.Controls.Add(Me.btnDbDataOutputPath)
        Me.GroupBox1.Controls.Add(Me.btnVer1InstollPath)
        Me.GroupBox1.Controls.Add(Me.txtDbOutputPath)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtVer1InstorllPath)
        Me.GroupBox1.Controls.Add(Me.btnWriteDB)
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
        Me.lblSignal.Location = New System.Drawing.Point(67, 138)
        Me.lblSignal.Name = "lblSignal"
        Me.lblSignal.Size = New System.Drawing.Size(114, 33)
        Me.lblSignal.TabIndex = 11
        Me.lblSignal.Text = "処理中"
        '
        'btnDbDataOutputPath
        '
        Me.btnDbDataOutputPath.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnDbDataOutputPath.Location = New System.Drawing.Point(366, 108)
        Me.btnDbDataOutputPath.Name = "btnDbDataOutputPath"
        Me.btnDbDataOutputPath.Size = New System.Drawing.Size(75, 23)
        Me.btnDbDataOutputPath.TabIndex = 4
        Me.btnDbDataOutputPath.Text = "参照"
        Me.btnDbDataOutputPath.UseVisualStyleBackColor = True
        '
        'btnVer1InstollPath
        '
        Me.btnVer1InstollPath.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnVer1InstollPath.Location = New System.Drawing.Point(366, 41)
        Me.btnVer1InstollPath.Name = "btnVer1InstollPath"
        Me.btnVer1InstollPath.Size = New System.Drawing.Size(75, 23)
        Me.btnVer1InstollPath.TabIndex = 2
        Me.btnVer1InstollPath.Text = "参照"
        Me.btnVer1InstollPath.UseVisualStyleBackColor = True
        '
        'txtDbOutputPath
        '
        Me.txtDbOutputPath.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtDbOutputPath.Location = New System.Drawing.Point(9, 108)
        Me.txtDbOutputPath.Name = "txtDbOutputPath"
        Me.txtDbOutputPath.Size = New System.Drawing.Size(338, 20)
        Me.txtDbOutputPath.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 79)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(150, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "DBデータの書き出し先"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(142, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Ver1のインストール先"
        '
        'txtVer1InstorllPath
        '
        Me.txtVer1InstorllPath.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtVer1InstorllPath.Location = New System.Drawing.Point(9, 41)
        Me.txtVer1InstorllPath.Name = "txtVer1InstorllPath"
        Me.txtVer1InstorllPath.Size = New System.Drawing.Size(338, 20)
        Me.txtVer1InstorllPath.TabIndex = 1
        '
        'btnWriteDB
        '
        Me.btnWriteDB.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnWriteDB.Location = New System.Drawing.Point(270, 174)
        Me.btnWriteDB.Name = "btnWriteDB"
        Me.btnWriteDB.Size = New System.Drawing.Size(182, 27)
        Me.btnWriteDB.TabIndex = 5
        Me.btnWriteDB.Text = "DBデータ書き出し"
        Me.btnWriteDB.UseVisualStyleBackColor = True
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
        '
        'bgwDbAccess
        '
        Me.bgwDbAccess.WorkerReportsProgress = True
        '
        'pbDbAccess
        '
        Me.pbDbAccess.Location = New System.Drawing.Point(9, 174)
        Me.pbDbAccess.Name = "pbDbAccess"
        Me.pbDbAccess.Size = New System.Drawing.Size(255, 27)
        Me.pbDbAccess.TabIndex = 11
        '
        'frmDBWrite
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
        Me.Name = "frmDBWrite"
        Me.Text = "ストリングトレーサ測定データ管理ソフトウェア"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnEnd As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnWriteDB As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lbl_bralelia_logo As System.Windows.Forms.Label
    Friend WithEvents txtVer1InstorllPath As System.Windows.Forms.TextBox
    Friend WithEvents btnDbDataOutputPath As System.Windows.Forms.Button
    Friend WithEvents btnVer1InstollPath As System.Windows.Forms.Button
    Friend WithEvents txtDbOutputPath As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblSignal As System.Windows.Forms.Label
    Friend WithEvents tmrSignal As System.Windows.Forms.Timer
    Friend WithEvents bgwDbAccess As System.ComponentModel.BackgroundWorker
    Friend WithEvents pbDbAccess As System.Windows.Forms.ProgressBar

End Class
