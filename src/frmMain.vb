''' <summary>
''' A serial-port monitor form that opens a COM port at 1200 baud, 8 data bits, even parity and one
''' stop bit. It assembles the received bytes into messages in an RxData collector and lists each
''' message, each line error and each status change as a row in lstMon. The DataReceived,
''' ErrorReceived and PinChanged handlers run off the UI thread and lock the shared m_rxData
''' collector before touching it. Rows reach the list through AddMonListItemInvoker, which queues
''' the work onto the UI thread with BeginInvoke. After a break event that leaves exactly one of CTS
''' and DSR held, the port is closed and tmrPort tries to reopen it once, two seconds later.
''' </summary>
Public Class frmMain

    ' デリゲートのインスタンス宣言
    Private Delegate Sub AddMonListItemDelegate(ByVal bDateTime As Boolean, _
            ByVal strLine As String, ByVal strKind As String, ByVal strInfo As String, _
            ByVal strData As String, ByVal strSum As String)
    Private Delegate Sub BuildRxDataDelegate(ByVal cData As Byte)

    ''' <summary>
    ''' Caption saved at load; UpdateMonItemView rebuilds the caption by putting the port name or
    ''' "&lt;OFF&gt;" directly in front of it.
    ''' </summary>
    Private m_strTitle As String
    ''' <summary>
    ''' Message-box title taken from the caption text after the first hyphen, trimmed; for example
    ''' "A - B" gives "B".
    ''' </summary>
    Private m_strMsgTitle As String

    ''' <summary>
    ''' Shared message collector, cleared after each completed message and after each error; the
    ''' serial event handlers take SyncLock on this object around every use.
    ''' </summary>
    Private m_rxData As New RxData
    '-------------------------------------------------------------------------------
    '   フォーム処理
    '-------------------------------------------------------------------------------
    ' フォーム起動処理
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim hyphenIndex As Integer

        ' フレーム・タイトル文字列の保存
        m_strTitle = Me.Text
        ' メッセージ表示用タイトルの生成
        hyphenIndex = m_strTitle.IndexOf("-")
        If (hyphenIndex < 0) Then
            hyphenIndex = 0
        End If
        ' IndexOf finds the first hyphen, so any later hyphens stay part of the title.
        m_strMsgTitle = m_strTitle.Substring(hyphenIndex + 1).Trim

        '通信パラメータの初期設定
        comPort.BaudRate = 1200     'ボーレート
        comPort.DataBits = 8        'データビット数
        comPort.StopBits = IO.Ports.StopBits.One     'ストップビット長
        comPort.Handshake = IO.Ports.Handshake.None  'ハンドシェイク
        comPort.Parity = IO.Ports.Parity.Even        'パリティ・ビット
        comPort.DtrEnable = True
        comPort.RtsEnable = True
        comPort.Encoding = System.Text.Encoding.ASCII
        ' Bytes that arrive with a parity error are replaced by 0x80 in the receive stream.
        comPort.ParityReplace = &H80
        ' Applies to the ReadByte calls in comPort_DataReceived; a timeout there throws and lands
        ' in that handler's Catch.
        comPort.ReadTimeout = 1000          'タイムアウト(ms)
        ' A threshold of 1 raises DataReceived as soon as any single byte is waiting.
        comPort.ReceivedBytesThreshold = 1  '受信しきい値
        comPort.WriteTimeout = 10000        'タイムアウト(ms)

        ' 通信ポート候補の収集
        SetMonPortList()
        ' 画面項目の更新
        UpdateMonItemView()

        ' ポートオープンタイマーの停止
        Me.tmrPort.Stop()
    End Sub

    ' フォーム終了処理
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) _
            Handles MyBase.FormClosed
        '--------------------------------------------------
        '   ポートのクローズ
        '--------------------------------------------------
        ' ポートオープンタイマーの停止
        Me.tmrPort.Stop()

        ' ポートのクローズ
        If comPort.IsOpen Then
            comPort.Close()
        End If
    End Sub

    '-------------------------------------------------------------------------------
    '   [Port]ドロップダウンリストの処理
    '-------------------------------------------------------------------------------
    ' ドロップダウンリスト展開(モニタータブ)
    Private Sub cmbMonPort_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMonPort.DropDown
        ' Port names are scanned again each time the list opens, so newly attached ports appear;
        ' the previous choice is kept if it is still listed.
        SetMonPortList()
    End Sub

    '-------------------------------------------------------------------------------
    '   [Close]ボタンの処理
    '-------------------------------------------------------------------------------
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    '-------------------------------------------------------------------------------
    '   モニター処理
    '-------------------------------------------------------------------------------
    ' [表示クリア]ボタンの処理
    Private Sub btnMonClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMonClear.Click
        Me.lstMon.Items.Clear()
    End Sub

    'クリップボード転送ボタン処理
    Private Sub btnMonClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMonClip.Click
        Dim strList As String
        Dim listItem As ListViewItem
        Dim subItem As ListViewItem.ListViewSubItem

        Try
            ' Each following line holds one list row, with its sub-item texts (timestamp column
            ' first) joined by ", ".
            strList = "Wt100Mon Monitor Info." & vbCrLf

            For Each listItem In lstMon.Items
                For Each subItem In listItem.SubItems
                    strList = strList & subItem.Text
                    strList = strList & ", "
                Next subItem
                ' Removes the ", " added after the last sub-item; sub-items "a" and "b" become "a,
                ' b".
                strList = strList.Remove(strList.Length - 2)
                strList = strList & vbCrLf
            Next listItem

            ' クリップボードへの転送
            Clipboard.SetDataObject(strList, True)
        Catch ex As Exception
            MessageBox.Show("クリップボード転送に失敗しました。" & vbLf & vbLf & _
                    ex.Message, m_strMsgTitle, _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    'モニタ開始／停止ボタン処理
    Private Sub btnMonStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMonStart.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            ' The button toggles the port: when closed it opens it, when open it closes it, and
            ' the caption from UpdateMonItemView tells which.
            If (comPort.IsOpen = False) Then
                ' 入力値の検査
                If (cmbMonPort.Text.Trim = "") Then
                    Throw New Exception("通信ポートをリストから選択するか、有効なポート名を入力して下さい。")
                End If

                'データ集積クラスの初期化
                m_rxData.Clear()
                ' ポート名の指定
                comPort.PortName = cmbMonPort.Text
                ' ポートのオープン
                comPort.Open()
                ' 画面項目の更新
                UpdateMonItemView()

                Call ShowMonStat("ﾓﾆﾀｰ開始", "", "")
            Else
                ' ポートのクローズ
                comPort.Close()
                ' 画面項目の更新
                UpdateMonItemView()

                ' On stop, any partly assembled message bytes are logged as a dump.
                Call ShowMonStat("ﾓﾆﾀｰ停止", "", m_rxData.ToDumpString)
            End If
        Catch ex As Exception
            Dim strMsg As String
            Dim posIndex As Integer

            ' The failure text starts with the button caption up to "(", so "モニター開始(&S)" yields
            ' "モニター開始".
            strMsg = btnMonStart.Text
            posIndex = strMsg.IndexOf("(")
            If (posIndex >= 0) Then
                strMsg = strMsg.Substring(0, posIndex)
            End If
            strMsg = strMsg & "に失敗しました。"

            strMsg = strMsg & vbLf & vbLf
            strMsg = strMsg & ex.Message

            MessageBox.Show(strMsg, m_strMsgTitle, _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ' データ受信
    Private Sub comPort_DataReceived(ByVal sender As Object, ByVal e As IO.Ports.SerialDataReceivedEventArgs) Handles comPort.DataReceived
        ' 受信されたデータがあればすべて読み込む
        If (e.EventType = IO.Ports.SerialData.Chars) Then
            Dim byteNum As Integer
            Dim cData As Byte
            Dim intCnt As Integer

            Try
                ' Reads only the count waiting on entry; bytes that arrive later raise another
                ' DataReceived.
                byteNum = comPort.BytesToRead
                For intCnt = 0 To byteNum - 1
                    ' ReadByte returns an Integer from 0 to 255, which Convert.ToByte narrows to
                    ' the byte the parser expects.
                    cData = Convert.ToByte(comPort.ReadByte)
                    ' The error and pin events run on their own threads and clear the collector
                    ' under the same lock.
                    SyncLock m_rxData
                        BuildRxData(cData)
                    End SyncLock
                Next intCnt
            Catch ex As Exception
                ' On a read failure, the partial message is logged, the exception text gets its
                ' own untimestamped row, and both the input buffer and the collector are emptied
                ' so that parsing restarts at the next header.
                SyncLock m_rxData
                    ShowMonStat("通信ｴﾗｰ", "受信ﾘｰﾄﾞ失敗", m_rxData.ToDumpString)
                    ShowMonStat(ex.Message)
                    ' 受信バッファをクリア
                    If (comPort.IsOpen) Then
                        comPort.DiscardInBuffer()
                    End If
                    ' データ集積のクリア
                    m_rxData.Clear()
                End SyncLock
            End Try
        End If
    End Sub

    ' データ受信(ErrorReceived)
    Private Sub comPort_ErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) _
                                        Handles comPort.ErrorReceived
        Dim msg As String

        msg = ""
        ' Frame, overrun, receive-overflow, parity and unrecognised errors all log the partial
        ' message and reset the collector; only a transmit-buffer overflow is logged without
        ' touching the collector.
        Select Case e.EventType
            Case Ports.SerialError.Frame    'フレーム・エラー
                msg = "ﾌﾚｰﾑｴﾗｰ"
            Case Ports.SerialError.Overrun  'データ未読み込みで次のデータ受信が発生した。
                msg = "受信ｵｰﾊﾞｰﾗﾝ"
            Case Ports.SerialError.RXOver   '受信バッファがあふれた。
                msg = "受信ﾊﾞｯﾌｧﾌﾙ"
            Case Ports.SerialError.RXParity 'パリティ・エラー
                msg = "ﾊﾟﾘﾃｨ･ｴﾗｰ"
            Case Ports.SerialError.TXFull   '送信バッファがあふれた。
                ShowMonStat("通信ｴﾗｰ", "送信ﾊﾞｯﾌｧﾌﾙ", "")
                Exit Sub
            Case Else
                ' An unrecognised error kind is shown as its value in hexadecimal inside angle
                ' brackets.
                msg = String.Format("<{0:X}h>", e.EventType)
        End Select

        SyncLock m_rxData
            ShowMonStat("通信ｴﾗｰ", msg, m_rxData.ToDumpString)
            ' データ集積のクリア
            m_rxData.Clear()
        End SyncLock
    End Sub

    ' データ受信(PinChanged)
    Private Sub comPort_PinChanged(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) _
                                        Handles comPort.PinChanged
        Dim statIndex As Integer
        Dim statOfPins As String

        Select Case e.EventType
            Case Ports.SerialPinChange.Break
                ' シリアルポートの中断を検出
                SyncLock m_rxData
                    ' A break always discards the message being assembled, whatever the pin states
                    ' are.
                    ShowMonStat("通信ｴﾗｰ", "ﾌﾞﾚｰｸ検出", m_rxData.ToDumpString)
                    ' データ集積のクリア
                    m_rxData.Clear()
                End SyncLock
                If comPort.IsOpen Then
                    ' マシン・ステータスの生成（ビットフィールド)
                    statIndex = 0
                    ' CTSの状態をチェック （trueの場合に1を立てる）
                    If comPort.CtsHolding Then
                        statIndex = statIndex + 1
                    End If
                    ' DSRの状態をチェック （trueの場合に2を立てる）
                    If comPort.DsrHolding Then
                        statIndex = statIndex + 2
                    End If
                    ' Only the mixed states count as a fault: 1 (CTS only) or 2 (DSR only). Both
                    ' off (0) or both on (3) leave the port open.
                    If statIndex = 1 Or statIndex = 2 Then
                        ' DSR,CTSの少なくとも一方のLOWを異常とし、ポートのクローズを試みる
                        comPort.Close()
                        ' A value of 1 means CTS is held and DSR is not, so DSR is reported off; a
                        ' value of 2 is the reverse.
                        If statIndex = 1 Then
                            statOfPins = "(DSR信号OFF)"
                        Else
                            statOfPins = "(CTS信号OFF)"
                        End If
                        ShowMonStat("ﾓﾆﾀｰ停止", "USB転送ｴﾗｰ", statOfPins)
                        ' StartOpenTimer touches the timer and the button, so it is queued onto
                        ' the UI thread rather than called from this event thread.
                        BeginInvoke(New MethodInvoker(AddressOf StartOpenTimer))
                    End If
                End If
            Case Ports.SerialPinChange.CtsChanged, Ports.SerialPinChange.DsrChanged
                ' 回線切断の検出（ケーブルの抜き取りや回線ＯＦＦを直接検出することによるモニタ停止）
                If (comPort.IsOpen = True) Then
                    ' Losing both CTS and DSR together is taken as a removed cable or a stopped
                    ' device, and ends monitoring.
                    If comPort.CtsHolding = False And comPort.DsrHolding = False Then
                        ' ポートのクローズ
                        comPort.Close()
                        ' 画面項目の更新
                        BeginInvoke(New MethodInvoker(AddressOf UpdateMonItemView))
                        SyncLock m_rxData
                            ' モニター停止のメッセージ
                            ShowMonStat("ﾓﾆﾀｰ停止", "ｹｰﾌﾞﾙ取外", m_rxData.ToDumpString)
                            ' データ集積のクリア
                            m_rxData.Clear()
                        End SyncLock

                        ' The dialog comes after the row is logged and the collector cleared, so
                        ' nothing waits on the user.
                        MessageBox.Show("通信ケーブルの取外（あるいは通信端末の動作停止）を検知したため、モニター停止しました。", m_strMsgTitle, _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
        End Select
    End Sub

    Private Sub tmrPort_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPort.Tick
        ' The timer is stopped first, so there is only one reopen attempt per StartOpenTimer call,
        ' whether or not it succeeds.
        Me.tmrPort.Stop()

        Try
            ' ポートのオープン
            comPort.Open()
            ShowMonStat("ﾓﾆﾀｰ再開", "", "")
            ' モニタ開始ボタンの再許可
            btnMonStart.Enabled = True
        Catch ex As Exception
            ShowMonStat("再開不能", "再ｵｰﾌﾟﾝ失敗", ex.Message)
            ' 画面項目の更新（通信ON/OFF正常表示のため）
            UpdateMonItemView()
            ' メッセージ・ダイアログ表示：リカバリー方法の案内
            MessageBox.Show("通信ポート再オープン（通信異常からの自動回復）に失敗しました。" & vbLf & _
                    "（USBケーブルが取外状態となっている可能性があります）" & vbLf & vbLf & _
                    "以下の何れかの手法によって回復させて下さい。" & vbLf & _
                    "(1)USBケーブルの抜き差し後、再度「モニター開始」" & vbLf & _
                    "(2)本アプリケーションの再起動" & vbLf & _
                    "(3)ＰＣの再起動", m_strMsgTitle, _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    'ポートオープンタイマーの起動
    Private Sub StartOpenTimer()
        ' A two-second delay before the single reopen attempt.
        tmrPort.Interval = 2000
        tmrPort.Start()
        ' モニタ開始ボタンの許可
        btnMonStart.Enabled = False
    End Sub

    'モニタ通信先[Port]ドロップダウンリストの編集
    Private Function SetMonPortList() As Boolean
        Dim strOldPort As String
        Dim intIndex As Integer
        Dim portNames As String()
        Dim port As String

        ' データモデルの保存と初期化
        strOldPort = Me.cmbMonPort.Text
        cmbMonPort.Text = ""
        cmbMonPort.Items.Clear()

        ' ポート名称一覧の取得
        Try
            portNames = Ports.SerialPort.GetPortNames()

            ' リスト項目の生成
            For Each port In portNames
                cmbMonPort.Items.Add(port)
            Next port
        Catch ex As Exception
            cmbMonPort.Text = ""
            cmbMonPort.Items.Clear()
            MessageBox.Show("使用可能なシリアル・ポート名の検索に失敗しました。", m_strMsgTitle, _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' On failure, the list and text stay empty and the caller gets False.
            Return False
        End Try

        ' 旧選択設定を戻すもしくは先頭設定とする
        intIndex = -1
        If (strOldPort <> "") Then
            ' FindStringExact matches a whole item, case-insensitively, and returns the first
            ' match in the sorted list.
            intIndex = cmbMonPort.FindStringExact(strOldPort)
        End If
        ' If the old port is gone or none was chosen, the first listed port is selected; with no
        ' ports nothing is selected, yet the function still returns True.
        If (intIndex >= 0) Then
            cmbMonPort.SelectedIndex = intIndex
        ElseIf (cmbMonPort.Items.Count > 0) Then
            cmbMonPort.SelectedIndex = 0
        End If

        Return True
    End Function

    ' モニター通信ポートの開閉状態に従った画面制御
    Private Sub UpdateMonItemView()
        If (comPort.IsOpen = True) Then
            ' The port name is joined directly to the saved caption, with no separator.
            Me.Text = comPort.PortName & m_strTitle

            'コントロール属性
            Me.cmbMonPort.Enabled = False
            btnMonStart.Text = "モニター停止(&S)"
        Else
            Me.Text = "<OFF>" & m_strTitle

            'コントロール属性
            Me.cmbMonPort.Enabled = True
            btnMonStart.Text = "モニター開始(&S)"
        End If

        ' The button is enabled in both states, which also ends the disabled state set by
        ' StartOpenTimer.
        btnMonStart.Enabled = True
    End Sub

    ' 通信モニタ 内容表示
    Private Sub AddMonListItem(ByVal bDateTime As Boolean, _
            ByVal strLine As String, ByVal strKind As String, ByVal strInfo As String, _
            ByVal strData As String, ByVal strSum As String)
        Dim listItem As ListViewItem

        ' 対象のWindowハンドルが無い場合は終了
        If (lstMon.IsHandleCreated = False) Then
            Exit Sub
        End If

        ' BeginUpdate and EndUpdate cover the trimming and the insert, so the list repaints once
        ' for both.
        lstMon.BeginUpdate()

        ' アイテムの削除
        Do While lstMon.Items.Count >= 1000
            lstMon.Items.RemoveAt(0)
        Loop

        ' Continuation rows, such as exception text, leave the timestamp column blank.
        If bDateTime Then
            listItem = lstMon.Items.Add(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"))
        Else
            listItem = lstMon.Items.Add("")
        End If
        listItem.SubItems.Add(strLine)
        listItem.SubItems.Add(strKind)
        listItem.SubItems.Add(strInfo)
        listItem.SubItems.Add(strData)
        listItem.SubItems.Add(strSum)

        If lstMon.Items.Count >= 0 Then
            ' Scrolls so that the newest row is visible.
            lstMon.EnsureVisible(lstMon.Items.Count - 1)
        End If

        lstMon.EndUpdate()
    End Sub

    Private Sub AddMonListItemInvoker(ByVal bDateTime As Boolean, _
        ByVal strLine As String, ByVal strKind As String, ByVal strInfo As String, ByVal strData As String, ByVal strSum As String)
        ' 呼び出し元がコントロールを作成したスレッドでない場合、Invoke メソッドを使用する
        If lstMon.InvokeRequired Then
            Me.BeginInvoke(New AddMonListItemDelegate(AddressOf AddMonListItem), bDateTime, strLine, strKind, strInfo, strData, strSum)
        Else
            AddMonListItem(bDateTime, strLine, strKind, strInfo, strData, strSum)
        End If
    End Sub

    ' モニタ)通信によるキー内容のダンプ表示
    Private Sub ShowMonStat(ByVal strKind As String, ByVal strInfo As String, ByVal strData As String, ByVal strSum As String)
        ' The timestamped status row leaves the line column blank and fills kind, info, data and
        ' checksum.
        AddMonListItemInvoker(True, "", strKind, strInfo, strData, strSum)
    End Sub
    ' モニタ)通信によるキー内容のダンプ表示
    Private Sub ShowMonStat(ByVal strKind As String, ByVal strInfo As String, ByVal strData As String)
        ' The same as the four-argument form, with an empty checksum column.
        AddMonListItemInvoker(True, "", strKind, strInfo, strData, "")
    End Sub
    ' モニタ)通信によるキー内容のダンプ表示
    Private Sub ShowMonStat(ByVal strData As String)
        ' An untimestamped row with only the data column filled, used as a follow-on line under a
        ' status row.
        AddMonListItemInvoker(False, "", "", "", strData, "")
    End Sub
    ' モニタ)通信によるキー内容のダンプ表示
    Private Sub ShowMonStat(ByRef rcvData As RxData)
        Dim strData As String
        Dim strInfo As String
        Dim strKind As String
        Dim strLine As String
        Dim strSum As String

        Try
            'Line
            If rcvData.LineNumber2 = rcvData.LineNumber Then
                strLine = rcvData.LineNumber.ToString
            Else
                strLine = String.Format("{0} - {1}", rcvData.LineNumber2, rcvData.LineNumber)
            End If
            'Kind
            Select Case rcvData.ParaKind
                Case RxData.BlockParaId.BPID_CALLER_NUMBER      '発信者番号
                    strKind = "発信者番号"
                Case RxData.BlockParaId.BPID_HIDDEN_REASON      '非通知理由
                    strKind = "非通知理由"
                Case RxData.BlockParaId.BPID_DIAL_IN            'ダイアルイン
                    strKind = "ﾀﾞｲﾔﾙｲﾝ"
                Case Else
                    ' Parameter kinds that have no name here are shown in hexadecimal inside angle
                    ' brackets.
                    strKind = String.Format("<{0:X02}h>", rcvData.ParaKind)
            End Select
            'Infomation
            strInfo = rcvData.InfoString
            'Data (Dump format)
            strData = rcvData.ToDumpString
            'Sum Code
            strSum = rcvData.SumCode.ToString("X02")

            AddMonListItemInvoker(True, strLine, strKind, strInfo, strData, strSum)

        Catch ex As Exception
            ' Any exception while reading the message's fields is logged as an invalid message
            ' length, along with the raw dump.
            AddMonListItemInvoker(True, "", "通信ｴﾗｰ", "ﾒｯｾｰｼﾞ長不正", rcvData.ToDumpString, "")
            Console.WriteLine("ShowMonStat({0})", ex.Message)
            Exit Sub
        End Try
    End Sub

    ' 受信データの書式化
    Private Sub BuildRxData(ByVal cData As Byte)
        Dim eStatus As RxData.StoreStatus

        ' ヘッダ検出
        If cData = RxData.cHeader Then
            If m_rxData.DataStore <> RxData.StoreStatus.Immediate Then
                ' 中途半端なデータの無説明書棄却
                If m_rxData.Length > 0 Then
                    ' A partial message cut off by a new header is logged as an error before it is
                    ' discarded.
                    ShowMonStat("通信ｴﾗｰ", "ﾍｯﾀﾞ検出", m_rxData.ToDumpString)
                End If
                ' データの初期化
                m_rxData.Clear()
            End If
        Else
            ' ヘッダ未検出によるバッファ未作成の場合、検査をスルー
            If m_rxData.Length <= 0 Then
                Return
            End If
        End If

        ' データ格納
        eStatus = m_rxData.Add(cData)
        ' データ完結時は通信モニタに表示
        If eStatus = RxData.StoreStatus.Completed Then
            ShowMonStat(m_rxData)
            ' データの初期化
            m_rxData.Clear()
        End If
    End Sub
End Class
