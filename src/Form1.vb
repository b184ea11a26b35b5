''' <summary>
''' A serial-port monitor and three-logger polling loop, with received text doubling as the parse
''' buffer. Opening a port sends its received text to tbxDataReceived. Timer3_Tick reads that box as
''' a line buffer. Timer3_Tick runs a state machine in timer_state. State 1 steps tm3cond through a
''' probe that sends each logger its settings from lvwComm and checks for an answer. State 2 resets
''' the timing statics. State 3 adds a row to lvwData every sample period, fills it from replies and
''' answers each reply with a correction byte. Settings come from a .cfg file, and collected rows
''' can be saved as quoted comma-separated text.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Timer3_Tick also uses a fourth value, 3, for ongoing logging, entered from state 2;
    ''' btnStop_Click returns it to 0.
    ''' </summary>
    Private timer_state As Integer = 0                          ''内部の動作状態
    ''  0: 自動データ取得をしない
    ''  1: 検索を開始する
    ''  2: データ転送を開始する   
    Private tm3cond As Integer = 0
    Private lvwdatanum As Integer = 0
    Private Const MAXTERM As Integer = 3
    ''' <summary>
    ''' Shared by the settings-load and data-save handlers, each of which overwrites it with the
    ''' chosen dialog path.
    ''' </summary>
    Private FileName As String
    ''' <summary>
    ''' File handle from FreeFile, reused by ConfigFileRead and btnDataSave_Click.
    ''' </summary>
    Private FileNum As Integer
    Private CurrentDir As String


#Region "共通関数・サブルーチン"
    '//定義
    Public Delegate Sub SetTextCallback(ByVal [text] As String)  '//委任コールバック

    ''' <summary>
    ''' Polls the system port list on every tick so ports that appear or disappear show up without a
    ''' restart.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        UpdateCOMPortList()
    End Sub


    ''COMポートリストを更新
    Private Sub UpdateCOMPortList()
        Dim i As Integer                            ''カウンタ
        Dim Ports() As String                       ''ポート一覧
        Dim PortStr As String = ""
        Dim ChangeFlag As Boolean                   ''リスト
        ' Names are compared position by position, so the same ports in a different order also
        ' count as a change.
        Ports = System.IO.Ports.SerialPort.GetPortNames()
        i = 0
        ChangeFlag = False

        ''更新判断
        If cbxPortNo.Items.Count = Ports.Length Then
            For Each PortStr In Ports
                If Not cbxPortNo.Items(i).Equals(PortStr) Then
                    ChangeFlag = True
                End If
                i = i + 1
            Next
        Else
            ChangeFlag = True
        End If

        ''更新不要なら中止
        If ChangeFlag = False Then Exit Sub


#Region "COMポートの表示更新"
        ' The list is rebuilt only on a change, because clearing it resets the selection and would
        ' undo the user's choice on every tick.
        cbxPortNo.Items.Clear()
        For Each PortStr In Ports
            cbxPortNo.Items.Add(PortStr)
        Next

        ''Itemが空なら空白を表示
        If PortStr = Nothing Then
            ' Reached when no ports exist, where selecting index 0 below would fail.
            cbxPortNo.Text = ""
            Exit Sub
        End If

        ''アイテムがあれば、先頭の一つを選択
        cbxPortNo.SelectedIndex = 0
#End Region

    End Sub

    ''外部からのデータを表示
    Private Sub SetText(ByVal [text] As String)
        ' DataReceived runs on a worker thread, so the call is re-posted through Invoke and
        ' re-enters SetText on the UI thread, which then appends.
        If Me.tbxDataReceived.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetText)
            Me.Invoke(d, New Object() {[text]})
        Else
            Me.tbxDataReceived.AppendText([text])
        End If
    End Sub
    
#End Region

#Region "シリアル通信でのデータ取得確認"
    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        Try
            ' With no ports SelectedIndex is -1, so Items(-1) throws and lands in the same Catch
            ' as a failed Open.
            SerialPort1.PortName = cbxPortNo.Items(cbxPortNo.SelectedIndex).ToString
            SerialPort1.Open()
        Catch ex As Exception
            MsgBox(cbxPortNo.Text & "に接続できません", , "ERROR")
            Exit Sub
        End Try

        ' The port choice is locked once opened, as SerialPort1 is never closed in this form.
        btnConnect.Enabled = False                                  ''接続中は他の操作を禁止する。
        cbxPortNo.Enabled = False
        tbxDataReceived.Clear()                                     ''受信を表示するテキストボックスをクリア

        btnConnect.Enabled = False
        cbxSetting.Enabled = True
    End Sub

    Private Sub SerialPort1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived

        Try
            ' ReadExisting returns whatever is buffered, so one reply can arrive in pieces;
            ' Timer3_Tick parses only once a line break has appeared.
            SetText(SerialPort1.ReadExisting())
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "フォーム動作関連"

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tm3cond = 0
        timer_state = 0
        lvwComm.View = View.Details
        lvwComm.Columns.Clear()
        lvwCommInit()
        ' Reads Init.cfg from the working directory; a missing file shows an error and leaves the
        ' settings columns blank.
        ConfigFileRead("Init.cfg")
        lvwDataInit()
    End Sub


    ''Listviewの初期化
    Private Sub lvwCommInit()
        ' Column n (1 to 3) holds logger n's settings, which terminal_init reads as SubItems(no).
        lvwComm.Columns.Add("入力", 60)
        lvwComm.Columns.Add("No1", 60)
        lvwComm.Columns.Add("No2", 60)
        lvwComm.Columns.Add("No3", 60)

        ' Row order sets the order in which terminal_init joins the eight six-character fields
        ' into the settings command.
        lvwComm.Items.Add("AIN1 CF")
        lvwComm.Items.Add("AIN1 MD")
        lvwComm.Items.Add("AIN2 CF")
        lvwComm.Items.Add("AIN2 MD")
        lvwComm.Items.Add("AIN3 CF")
        lvwComm.Items.Add("AIN4 MD")
        lvwComm.Items.Add("TEMP CF")
        lvwComm.Items.Add("TEMP MD")
    End Sub


    ''Listviewの初期化
    Private Sub lvwDataInit()
        ''Listviewの初期化
        lvwData.Clear()
        lvwData.View = View.Details
        lvwData.Columns.Clear()
        ' Thirteen columns: No plus four per logger, so logger k fills subitems 4(k-1)+1 to 4k,
        ' matching the index formula in Timer3_Tick.
        lvwData.Columns.Add("No", 30)
        lvwData.Columns.Add("1-AIN1", 60)
        lvwData.Columns.Add("1-AIN2", 60)
        lvwData.Columns.Add("1-AIN3", 60)
        lvwData.Columns.Add("1-Temp", 60)
        lvwData.Columns.Add("2-AIN1", 60)
        lvwData.Columns.Add("2-AIN2", 60)
        lvwData.Columns.Add("2-AIN3", 60)
        lvwData.Columns.Add("2-Temp", 60)
        lvwData.Columns.Add("3-AIN1", 60)
        lvwData.Columns.Add("3-AIN2", 60)
        lvwData.Columns.Add("3-AIN3", 60)
        lvwData.Columns.Add("3-Temp", 60)
    End Sub

#End Region

#Region "自動データ取得関連"

    '' データロガーのポート
    ''   |No1|
    ''   |No2|<-Xbee通信
    ''   |No3|
    ''
    '' データロギング開始時
    ''   PC   : → @1\r\n
    ''   データロガー : ← @1-MMMMMMHHHHHHLLLLLL-RC\r\n             //4,800baud 10bit/byte
    ''
    ''   場合によっては
    ''   データロガー : ← @1-MMMMMMHHHHHHLLLLLL-RC\r\n
    ''   データロガー : ← @1-MMMMMMHHHHHHLLLLLL-RC\r\n
    ''   になる可能性あり
    ''
    '' データロギング中
    ''   データロガー : ← @1-MMMMMMHHHHHHLLLLLL-RC\r\n
    ''   PC  : → @112\r\n
    ''
    '' データロガー２番目     : ← @2-MMMMMMHHHHHHLLLLLL-RC\r\n
    ''   PC  : → @216\r\n
    ''
    '' データロガー３番目     : ← @3-MMMMMMHHHHHHLLLLLL-RC\r\n
    ''   PC  : → @321\r\n
    ''
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        ' Statics keep their values between ticks and across stop and restart; state 2 resets the
        ' ones timing depends on.
        Static HisTK As Integer
        Static DlogNum As Integer
        ''データ用
        Dim stm As String                   ''入力データ
        Dim i As Integer
        Static index As Integer             ''リスト用カウンタ

        Dim NowTK As Integer                ''いま時刻(ms単位)
        Dim HisReq As Integer               ''コマンド要求先端
        Static TickCnt As Integer           ''コマンド要求後の後端
        Dim Correction As Integer

        ''タイマーの制御（制御用）
        Static ElapsedTK As Integer

        ' Masking off the sign bit keeps the count non-negative after TickCount wraps past
        ' Integer.MaxValue.
        NowTK = System.Environment.TickCount And Integer.MaxValue

        ''検索中なら検索を実行
        If timer_state = 1 Then
            ''データ採取中でなければ通常処理（接続確認）
            If tm3cond = 10 Then
                ' At 100 ms per tick, each logger is addressed 10 ticks apart, and its answer is
                ' checked two ticks (about 200 ms) later.
                terminal_init(1)
                tbxDataReceived.Clear()
            End If

            If tm3cond = 12 Then
                ' Only the first buffered line is examined, and the box was cleared when the
                ' command was sent, so a stale line cannot match.
                If tbxDataReceived.Lines.Count >= 1 Then
                    If Microsoft.VisualBasic.Left(tbxDataReceived.Lines(0), 2) = "@1" Then
                        ''接続確認のみ
                        cbxNo1.Checked = True
                    End If
                End If
            End If

            If tm3cond = 20 Then
                terminal_init(2)
                tbxDataReceived.Clear()
            End If

            If tm3cond = 22 Then
                If tbxDataReceived.Lines.Count >= 1 Then
                    If Microsoft.VisualBasic.Left(tbxDataReceived.Lines(0), 2) = "@2" Then
                        cbxNo2.Checked = True
                    End If
                End If
            End If

            If tm3cond = 30 Then
                terminal_init(3)
                tbxDataReceived.Clear()
            End If

            If tm3cond = 32 Then
                If tbxDataReceived.Lines.Count >= 1 Then
                    If Microsoft.VisualBasic.Left(tbxDataReceived.Lines(0), 2) = "@3" Then
                        cbxNo3.Checked = True
                    End If
                End If
            End If

            ' Leaves the probe with the interval at 10 ms; the increment below still runs, so
            ' tm3cond ends at 1.
            If tm3cond > 32 Then
                timer_state = 2
                Timer3.Interval = 10
                tm3cond = 0       ''状況
            End If
            tm3cond = tm3cond + 1
        End If

        ''自動取得開始
        If timer_state = 2 Then
            ' HisTK anchors the schedule, and TickCnt counts rows created since then.
            HisTK = NowTK
            TickCnt = 0
            timer_state = 3
            index = 0        ''リストカウント
        End If


        If timer_state = 3 Then
            ''制御用定数
            HisReq = nudSampTime.Value * 1000
            ElapsedTK = NowTK - HisTK

            ' With TickCnt starting at 0, a row is added at once, then at each multiple of the
            ' period. For a 5 s setting, rows appear at 0, 5000 and 10000 ms; a late tick adds one
            ' row per tick until caught up.
            If ElapsedTK >= (HisReq * TickCnt) Then
                ''ロギング周期

                TickCnt = TickCnt + 1

                ''データロギングリストエリア
                lvwData.Items.Add(index)
                ' Pre-creates subitems 1 to 12 so a reply can write into any logger's columns by
                ' index.
                For i = 0 To 11
                    lvwData.Items(index).SubItems.Add("")
                Next
                ''行カウントを更新
                index = index + 1
            End If


            ' More than one line means a line break has arrived, so Lines(0) is a complete reply.
            If tbxDataReceived.Lines.Count > 1 Then
                stm = tbxDataReceived.Lines(0)
                ' Twenty-six characters are "@", the logger digit and four six-character fields.
                ' index > 0 guarantees a row exists to write into.
                If Len(stm) = 26 And index > 0 Then
                    '' 1行取得した
                    DlogNum = CInt(Mid(stm, 2, 1)) - 1    ''データロガー番号：２文字目
                    For i = 0 To 3
                        ' Fields go into the newest row. For example, logger 2 (DlogNum 1) puts
                        ' characters 3–8 in subitem 5 and characters 21–26 in subitem 8.
                        lvwData.Items(index - 1).SubItems(DlogNum * 4 + 1 + i).Text = Mid(stm, 6 * i + 3, 6)
                    Next
                    ''次のXBEE送信
                    ''AINの値を設計値に合わせていく。
                    '' Correction*100msで速度設定値と一致させていく。
                    Correction = (ElapsedTK Mod HisReq - ((DlogNum + 1) * 1000)) / 10

                    ' Correction is the reply's position inside the sample period, minus one second per
                    ' logger number, in tens of milliseconds. Example: period 10000 ms, elapsed
                    ' 23500 ms, logger 2: (3500 - 2000) / 10 = 150. TextBox1 is hidden in the
                    ' designer, so this value is not shown.
                    TextBox1.Text = Correction

                    ' The clamp keeps Correction within a signed byte, so the two hex digits sent are
                    ' its two's complement. -5 gives Hex "FFFFFFFB" and is sent as "FB"; 150 is
                    ' sent as "7F".
                    If Correction >= 127 Then Correction = 127
                    If Correction <= -128 Then Correction = -128

                    ''指令値を送信
                    SerialPort1.Write("@" + CStr(DlogNum + 1) + Microsoft.VisualBasic.Right("00" + Hex(Correction), 2) + vbCrLf)
                    '' フロー制御解除（待機）
                    Do Until (SerialPort1.BytesToWrite = 0)

                    Loop
                End If
                ' Clears even when the line was not 26 characters, so malformed or extra buffered
                ' lines are dropped rather than parsed later.
                tbxDataReceived.Clear()                            ''受信を表示するテキストボックスをクリア
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends "@", the logger number, the eight settings fields from column no and the sample time,
    ''' then CRLF.
    ''' </summary>
    Private Sub terminal_init(ByVal no As Integer)
        Dim str As String
        Dim i_temp As Integer

        ''接続命令
        str = "@" + CStr(no)

        For i_temp = 0 To 7
            ' Right keeps the last six characters, so a longer value is trimmed and a shorter one
            ' makes a shorter field.
            str = str + Microsoft.VisualBasic.Right(lvwComm.Items(i_temp).SubItems(no).Text, 6)
        Next
        ' Sample time as two hex digits: 10 gives "0A"; values above 255 keep only the low two
        ' digits.
        str = str & Microsoft.VisualBasic.Right("00" + Hex(nudSampTime.Value), 2) + vbCrLf

        SerialPort1.Write(str)

    End Sub

#End Region

#Region "検索停止"
    

#End Region

#Region "ボタン動作"

    ''検索開始
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' Clears the found-logger marks and data rows, then starts the probe at 100 ms ticks; from
        ' tm3cond 0 the first command goes out after about one second.
        cbxNo1.Checked = False
        cbxNo2.Checked = False
        cbxNo3.Checked = False
        lvwData.Clear()
        lvwDataInit()

        Timer3.Enabled = True                           ''外部取り込みエリアを有効
        tm3cond = 0

        timer_state = 1                                 ''検索開始の状態
        btnSearch.Enabled = False
        btnStop.Enabled = True
        Timer3.Interval = 100
    End Sub

    ''停止ボタン
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        ' Stopping keeps the collected rows and enables saving; the next search rebuilds lvwData
        ' and restarts the probe.
        btnStop.Enabled = False
        Timer3.Enabled = False
        tm3cond = 0
        timer_state = 0
        btnSearch.Enabled = True
        btnDataSave.Enabled = True
    End Sub

    ''設定を読み込む
    Private Sub btnSetLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetLoad.Click
        ''初期ファイル
        OpenFileDialog1.DefaultExt = "cfg"
        OpenFileDialog1.Filter = "設定ファイル(*.cfg)|*.cfg"
        OpenFileDialog1.InitialDirectory = CurrentDir
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            FileName = OpenFileDialog1.FileName
        Else
            Exit Sub
        End If
        ' Reached only when the dialog returns OK.
        ConfigFileRead(FileName)

    End Sub

    Private Sub ConfigFileRead(ByVal Fname As String)
        Dim i As Integer
        ''入力窓
        Dim Log As String
        Dim tmpBox As New TextBox
        tmpBox.Clear()
        tmpBox.Multiline = True

        ' Comment lines starting with ";" and blank lines are skipped, so only setting lines count
        ' toward the expected total.
        FileNum = FreeFile()
        ''ファイルをエリアに読み込む
        Try
            FileOpen(FileNum, Fname, OpenMode.Input)
            Do Until EOF(FileNum)
                Log = LineInput(FileNum)
                If Microsoft.VisualBasic.Left(Trim(Log), 1) <> ";" And Trim(Log) <> "" Then
                    tmpBox.AppendText(Log + vbCrLf)
                End If
            Loop
        Catch ex As Exception
            MsgBox(ex.Message, , "ERROR")
        End Try
        ' Runs after the Catch as well, so the handle is released even when reading fails partway.
        FileClose(FileNum)
        ''設定の行数チェック
        If tmpBox.Lines.Count <> 25 Then
            MsgBox(Fname & "は設定ファイルではありません" & tmpBox.Lines.Count, , "ERROR")
        End If

        ' Clear removes columns as well as rows, so lvwCommInit must rebuild both before subitems
        ' are added.
        lvwComm.Clear()
        lvwCommInit()
        ''ファイルからデータをコピー
        Try
            For i = 0 To 7
                lvwComm.Items(i).SubItems.Add(Microsoft.VisualBasic.Left(tmpBox.Lines(i), 6))
            Next
            For i = 0 To 7
                lvwComm.Items(i).SubItems.Add(Microsoft.VisualBasic.Left(tmpBox.Lines(i + 8), 6))
            Next
            For i = 0 To 7
                lvwComm.Items(i).SubItems.Add(Microsoft.VisualBasic.Left(tmpBox.Lines(i + 16), 6))
            Next
        Catch ex As Exception
            ' A short file leaves the settings it lacks blank.
            For i = 0 To 7
                Do While lvwComm.Items(i).SubItems.Count < 4
                    lvwComm.Items(i).SubItems.Add("")
                Loop
            Next

        Finally
            tmpBox.Dispose()
        End Try


    End Sub


    ''収集データ保存
    Private Sub btnDataSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataSave.Click
        Dim i As Integer, j As Integer
        Dim listnum As Integer
        Dim str As String
        ''入力窓
        Dim tmpBox As New TextBox
        Try
            tmpBox.Clear()
            tmpBox.Multiline = True
            listnum = lvwData.Items.Count - 1
            For i = 0 To listnum
                str = ""
                ' Starting at 1 skips the No column. Each value is zero-padded to six characters
                ' and quoted, with a comma after every field: "12AB" becomes "0012AB" and an empty
                ' cell becomes "000000".
                For j = 1 To 12
                    str = str + """" + Microsoft.VisualBasic.Right("000000" + lvwData.Items(i).SubItems(j).Text, 6) + ""","
                Next
                tmpBox.AppendText(str & vbCrLf)
            Next
            ''エリアからデータをファイルにコピー
            SaveFileDialog1.DefaultExt = "txt"
            SaveFileDialog1.Filter = "データファイル(*.csv)|*.csv"
            ' The default name carries the current time down to the minute.
            SaveFileDialog1.FileName = "WLG" + DateTime.Now.ToString("yyyyMMddHHmm") & ".csv"
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                FileName = SaveFileDialog1.FileName
            Else
                Exit Sub
            End If
            ''データファイルに書き込む
            FileNum = FreeFile()
            FileOpen(FileNum, FileName, OpenMode.Output)
            Print(FileNum, tmpBox.Text)
        Catch ex As Exception
            MsgBox("不明なファイルエラー", , "エラー")
        Finally
            FileClose(FileNum)
            tmpBox.Dispose()
        End Try

    End Sub


#End Region

End Class
