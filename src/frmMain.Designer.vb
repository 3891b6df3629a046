<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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

    '注意: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.comPort = New System.IO.Ports.SerialPort(Me.components)
        Me.hdrMonSum = New System.Windows.Forms.ColumnHeader
        Me.btnMonClip = New System.Windows.Forms.Button
        Me.btnMonClear = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.tipCtrl = New System.Windows.Forms.ToolTip(Me.components)
        Me.hdrMonData = New System.Windows.Forms.ColumnHeader
        Me.hdrMonInfo = New System.Windows.Forms.ColumnHeader
        Me.lstMon = New System.Windows.Forms.ListView
        Me.hdrMonTime = New System.Windows.Forms.ColumnHeader
        Me.hdrMonLine = New System.Windows.Forms.ColumnHeader
        Me.hdrMonKind = New System.Windows.Forms.ColumnHeader
        Me.btnMonStart = New System.Windows.Forms.Button
        Me.tmrPort = New System.Windows.Forms.Timer(Me.components)
        Me.cmbMonPort = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'comPort
        '
        Me.comPort.BaudRate = 1200
        Me.comPort.DtrEnable = True
        Me.comPort.Parity = System.IO.Ports.Parity.Even
        Me.comPort.ParityReplace = CType(0, Byte)
        Me.comPort.ReadTimeout = 1000
        Me.comPort.RtsEnable = True
        Me.comPort.WriteTimeout = 10000
        '
        'hdrMonSum
        '
        Me.hdrMonSum.Text = "SUM"
        Me.hdrMonSum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.hdrMonSum.Width = 32
        '
        'btnMonClip
        '
        Me.btnMonClip.Location = New System.Drawing.Point(125, 435)
        Me.btnMonClip.Name = "btnMonClip"
        Me.btnMonClip.Size = New System.Drawing.Size(100, 30)
        Me.btnMonClip.TabIndex = 4
        Me.btnMonClip.Text = "表示コピー(&B)"
        Me.tipCtrl.SetToolTip(Me.btnMonClip, "モニター表示内容を全てクリップボードに転送します。（テキスト貼付用）")
        Me.btnMonClip.UseVisualStyleBackColor = True
        '
        'btnMonClear
        '
        Me.btnMonClear.Location = New System.Drawing.Point(8, 435)
        Me.btnMonClear.Name = "btnMonClear"
        Me.btnMonClear.Size = New System.Drawing.Size(100, 30)
        Me.btnMonClear.TabIndex = 3
        Me.btnMonClear.Text = "表示クリア(&C)"
        Me.tipCtrl.SetToolTip(Me.btnMonClear, "モニター表示内容を全て消去します。")
        Me.btnMonClear.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(583, 435)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(100, 30)
        Me.btnExit.TabIndex = 5
        Me.btnExit.Text = "閉じる(&X)"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'hdrMonData
        '
        Me.hdrMonData.Text = "受信データ"
        Me.hdrMonData.Width = 276
        '
        'hdrMonInfo
        '
        Me.hdrMonInfo.Text = "情報内容"
        Me.hdrMonInfo.Width = 86
        '
        'lstMon
        '
        Me.lstMon.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.hdrMonTime, Me.hdrMonLine, Me.hdrMonKind, Me.hdrMonInfo, Me.hdrMonData, Me.hdrMonSum})
        Me.lstMon.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lstMon.FullRowSelect = True
        Me.lstMon.GridLines = True
        Me.lstMon.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstMon.HideSelection = False
        Me.lstMon.Location = New System.Drawing.Point(8, 55)
        Me.lstMon.Name = "lstMon"
        Me.lstMon.Size = New System.Drawing.Size(675, 369)
        Me.lstMon.TabIndex = 2
        Me.lstMon.UseCompatibleStateImageBehavior = False
        Me.lstMon.View = System.Windows.Forms.View.Details
        '
        'hdrMonTime
        '
        Me.hdrMonTime.Text = "日時"
        Me.hdrMonTime.Width = 122
        '
        'hdrMonLine
        '
        Me.hdrMonLine.Text = "回線番号"
        Me.hdrMonLine.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'hdrMonKind
        '
        Me.hdrMonKind.Text = "通知種別"
        Me.hdrMonKind.Width = 73
        '
        'btnMonStart
        '
        Me.btnMonStart.Location = New System.Drawing.Point(111, 18)
        Me.btnMonStart.Name = "btnMonStart"
        Me.btnMonStart.Size = New System.Drawing.Size(100, 25)
        Me.btnMonStart.TabIndex = 0
        Me.btnMonStart.Text = "モニター開始(&S)"
        Me.btnMonStart.UseVisualStyleBackColor = True
        '
        'cmbMonPort
        '
        Me.cmbMonPort.FormattingEnabled = True
        Me.cmbMonPort.Location = New System.Drawing.Point(10, 20)
        Me.cmbMonPort.Name = "cmbMonPort"
        Me.cmbMonPort.Size = New System.Drawing.Size(90, 20)
        Me.cmbMonPort.Sorted = True
        Me.cmbMonPort.TabIndex = 1
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(694, 473)
        Me.Controls.Add(Me.btnMonClip)
        Me.Controls.Add(Me.btnMonClear)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.lstMon)
        Me.Controls.Add(Me.btnMonStart)
        Me.Controls.Add(Me.cmbMonPort)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = " - ハンドセットアダプター通信モニター - VB2005"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents comPort As System.IO.Ports.SerialPort
    Private WithEvents hdrMonSum As System.Windows.Forms.ColumnHeader
    Private WithEvents btnMonClip As System.Windows.Forms.Button
    Private WithEvents tipCtrl As System.Windows.Forms.ToolTip
    Private WithEvents btnMonClear As System.Windows.Forms.Button
    Private WithEvents btnExit As System.Windows.Forms.Button
    Private WithEvents hdrMonData As System.Windows.Forms.ColumnHeader
    Private WithEvents hdrMonInfo As System.Windows.Forms.ColumnHeader
    Private WithEvents lstMon As System.Windows.Forms.ListView
    Private WithEvents hdrMonTime As System.Windows.Forms.ColumnHeader
    Private WithEvents hdrMonLine As System.Windows.Forms.ColumnHeader
    Private WithEvents hdrMonKind As System.Windows.Forms.ColumnHeader
    Private WithEvents btnMonStart As System.Windows.Forms.Button
    Private WithEvents tmrPort As System.Windows.Forms.Timer
    Private WithEvents cmbMonPort As System.Windows.Forms.ComboBox

End Class
