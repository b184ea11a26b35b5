<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.grpXbee1 = New System.Windows.Forms.GroupBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.btnSetSave = New System.Windows.Forms.Button
        Me.btnSetLoad = New System.Windows.Forms.Button
        Me.cbxNo3 = New System.Windows.Forms.CheckBox
        Me.cbxNo2 = New System.Windows.Forms.CheckBox
        Me.cbxNo1 = New System.Windows.Forms.CheckBox
        Me.lvwComm = New System.Windows.Forms.ListView
        Me.gpxConnect = New System.Windows.Forms.GroupBox
        Me.cbxPortNo = New System.Windows.Forms.ComboBox
        Me.btnConnect = New System.Windows.Forms.Button
        Me.cbxSetting = New System.Windows.Forms.GroupBox
        Me.btnStop = New System.Windows.Forms.Button
        Me.btnSearch = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.nudSampTime = New System.Windows.Forms.NumericUpDown
        Me.btnDataSave = New System.Windows.Forms.Button
        Me.tbxDataReceived = New System.Windows.Forms.TextBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.lvwData = New System.Windows.Forms.ListView
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.SaveFileDialog2 = New System.Windows.Forms.SaveFileDialog
        Me.grpXbee1.SuspendLayout()
        Me.gpxConnect.SuspendLayout()
        Me.cbxSetting.SuspendLayout()
        CType(Me.nudSampTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpXbee1
        '
        Me.grpXbee1.Controls.Add(Me.TextBox1)
        Me.grpXbee1.Controls.Add(Me.btnSetSave)
        Me.grpXbee1.Controls.Add(Me.btnSetLoad)
        Me.grpXbee1.Controls.Add(Me.cbxNo3)
        Me.grpXbee1.Controls.Add(Me.cbxNo2)
        Me.grpXbee1.Controls.Add(Me.cbxNo1)
        Me.grpXbee1.Controls.Add(Me.lvwComm)
        Me.grpXbee1.Location = New System.Drawing.Point(213, 2)
        Me.grpXbee1.Name = "grpXbee1"
        Me.grpXbee1.Size = New System.Drawing.Size(380, 200)
        Me.grpXbee1.TabIndex = 3
        Me.grpXbee1.TabStop = False
        Me.grpXbee1.Text = "設定コマンド"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(276, 116)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(91, 19)
        Me.TextBox1.TabIndex = 6
        Me.TextBox1.Visible = False
        '
        'btnSetSave
        '
        Me.btnSetSave.Location = New System.Drawing.Point(283, 50)
        Me.btnSetSave.Name = "btnSetSave"
        Me.btnSetSave.Size = New System.Drawing.Size(69, 26)
        Me.btnSetSave.TabIndex = 5
        Me.btnSetSave.Text = "設定保存"
        Me.btnSetSave.UseVisualStyleBackColor = True
        Me.btnSetSave.Visible = False
        '
        'btnSetLoad
        '
        Me.btnSetLoad.Location = New System.Drawing.Point(283, 18)
        Me.btnSetLoad.Name = "btnSetLoad"
        Me.btnSetLoad.Size = New System.Drawing.Size(69, 26)
        Me.btnSetLoad.TabIndex = 4
        Me.btnSetLoad.Text = "設定読出"
        Me.btnSetLoad.UseVisualStyleBackColor = True
        '
        'cbxNo3
        '
        Me.cbxNo3.AutoSize = True
        Me.cbxNo3.Location = New System.Drawing.Point(138, 181)
        Me.cbxNo3.Name = "cbxNo3"
        Me.cbxNo3.Size = New System.Drawing.Size(60, 16)
        Me.cbxNo3.TabIndex = 3
        Me.cbxNo3.Text = "No3ON"
        Me.cbxNo3.UseVisualStyleBackColor = True
        '
        'cbxNo2
        '
        Me.cbxNo2.AutoSize = True
        Me.cbxNo2.Location = New System.Drawing.Point(72, 181)
        Me.cbxNo2.Name = "cbxNo2"
        Me.cbxNo2.Size = New System.Drawing.Size(60, 16)
        Me.cbxNo2.TabIndex = 2
        Me.cbxNo2.Text = "No2ON"
        Me.cbxNo2.UseVisualStyleBackColor = True
        '
        'cbxNo1
        '
        Me.cbxNo1.AutoSize = True
        Me.cbxNo1.Location = New System.Drawing.Point(6, 181)
        Me.cbxNo1.Name = "cbxNo1"
        Me.cbxNo1.Size = New System.Drawing.Size(60, 16)
        Me.cbxNo1.TabIndex = 1
        Me.cbxNo1.Text = "No1ON"
        Me.cbxNo1.UseVisualStyleBackColor = True
        '
        'lvwComm
        '
        Me.lvwComm.Location = New System.Drawing.Point(6, 18)
        Me.lvwComm.Name = "lvwComm"
        Me.lvwComm.Size = New System.Drawing.Size(247, 157)
        Me.lvwComm.TabIndex = 0
        Me.lvwComm.UseCompatibleStateImageBehavior = False
        '
        'gpxConnect
        '
        Me.gpxConnect.Controls.Add(Me.cbxPortNo)
        Me.gpxConnect.Controls.Add(Me.btnConnect)
        Me.gpxConnect.Location = New System.Drawing.Point(12, 2)
        Me.gpxConnect.Name = "gpxConnect"
        Me.gpxConnect.Size = New System.Drawing.Size(195, 56)
        Me.gpxConnect.TabIndex = 7
        Me.gpxConnect.TabStop = False
        Me.gpxConnect.Text = "XBeeシリアルポート番号"
        '
        'cbxPortNo
        '
        Me.cbxPortNo.FormattingEnabled = True
        Me.cbxPortNo.Location = New System.Drawing.Point(81, 22)
        Me.cbxPortNo.Name = "cbxPortNo"
        Me.cbxPortNo.Size = New System.Drawing.Size(66, 20)
        Me.cbxPortNo.TabIndex = 6
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(6, 18)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(69, 26)
        Me.btnConnect.TabIndex = 1
        Me.btnConnect.Text = "接続"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'cbxSetting
        '
        Me.cbxSetting.Controls.Add(Me.btnStop)
        Me.cbxSetting.Controls.Add(Me.btnSearch)
        Me.cbxSetting.Controls.Add(Me.Label1)
        Me.cbxSetting.Controls.Add(Me.nudSampTime)
        Me.cbxSetting.Enabled = False
        Me.cbxSetting.Location = New System.Drawing.Point(12, 70)
        Me.cbxSetting.Name = "cbxSetting"
        Me.cbxSetting.Size = New System.Drawing.Size(195, 85)
        Me.cbxSetting.TabIndex = 8
        Me.cbxSetting.TabStop = False
        Me.cbxSetting.Text = "ロガー設定"
        '
        'btnStop
        '
        Me.btnStop.Enabled = False
        Me.btnStop.Location = New System.Drawing.Point(100, 51)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(78, 26)
        Me.btnStop.TabIndex = 10
        Me.btnStop.Text = "停止"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(8, 51)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(78, 26)
        Me.btnSearch.TabIndex = 9
        Me.btnSearch.Text = "探索＆開始"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 12)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "サンプルレート(秒)"
        '
        'nudSampTime
        '
        Me.nudSampTime.Location = New System.Drawing.Point(100, 16)
        Me.nudSampTime.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.nudSampTime.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nudSampTime.Name = "nudSampTime"
        Me.nudSampTime.Size = New System.Drawing.Size(47, 19)
        Me.nudSampTime.TabIndex = 7
        Me.nudSampTime.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'btnDataSave
        '
        Me.btnDataSave.Enabled = False
        Me.btnDataSave.Location = New System.Drawing.Point(20, 172)
        Me.btnDataSave.Name = "btnDataSave"
        Me.btnDataSave.Size = New System.Drawing.Size(78, 27)
        Me.btnDataSave.TabIndex = 9
        Me.btnDataSave.Text = "データ保存"
        Me.btnDataSave.UseVisualStyleBackColor = True
        '
        'tbxDataReceived
        '
        Me.tbxDataReceived.Location = New System.Drawing.Point(605, 12)
        Me.tbxDataReceived.Multiline = True
        Me.tbxDataReceived.Name = "tbxDataReceived"
        Me.tbxDataReceived.Size = New System.Drawing.Size(167, 189)
        Me.tbxDataReceived.TabIndex = 11
        Me.tbxDataReceived.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 200
        '
        'SerialPort1
        '
        '
        'Timer3
        '
        '
        'lvwData
        '
        Me.lvwData.Location = New System.Drawing.Point(5, 212)
        Me.lvwData.Name = "lvwData"
        Me.lvwData.Size = New System.Drawing.Size(775, 138)
        Me.lvwData.TabIndex = 12
        Me.lvwData.UseCompatibleStateImageBehavior = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 356)
        Me.Controls.Add(Me.lvwData)
        Me.Controls.Add(Me.tbxDataReceived)
        Me.Controls.Add(Me.btnDataSave)
        Me.Controls.Add(Me.cbxSetting)
        Me.Controls.Add(Me.gpxConnect)
        Me.Controls.Add(Me.grpXbee1)
        Me.Name = "Form1"
        Me.Text = "ワイヤレスロガー操作プログラム"
        Me.grpXbee1.ResumeLayout(False)
        Me.grpXbee1.PerformLayout()
        Me.gpxConnect.ResumeLayout(False)
        Me.cbxSetting.ResumeLayout(False)
        Me.cbxSetting.PerformLayout()
        CType(Me.nudSampTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpXbee1 As System.Windows.Forms.GroupBox
    Friend WithEvents lvwComm As System.Windows.Forms.ListView
    Friend WithEvents cbxNo3 As System.Windows.Forms.CheckBox
    Friend WithEvents cbxNo2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbxNo1 As System.Windows.Forms.CheckBox
    Friend WithEvents btnSetSave As System.Windows.Forms.Button
    Friend WithEvents btnSetLoad As System.Windows.Forms.Button
    Friend WithEvents gpxConnect As System.Windows.Forms.GroupBox
    Friend WithEvents cbxPortNo As System.Windows.Forms.ComboBox
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents cbxSetting As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nudSampTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnDataSave As System.Windows.Forms.Button
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents tbxDataReceived As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents lvwData As System.Windows.Forms.ListView
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents SaveFileDialog2 As System.Windows.Forms.SaveFileDialog

End Class
