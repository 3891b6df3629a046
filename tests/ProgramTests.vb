' Each test runs the program as its users do, through its entry point (My.MyApplication creates
' frmMain), on the handset-adapter stand-in, and works the window through its controls by name.
Public Class ProgramTests
    Implements IDisposable

    ' Under /dev and named ttyUSB*, so that the port list shows it.
    Private Const PORT As String = "/dev/ttyUSB-wt100-test"
    ''' <summary>
    ''' The window caption without its state prefix, which the tests show is "&lt;OFF&gt;" while
    ''' stopped and the port path while monitoring.
    ''' </summary>
    Private Const TITLE As String = " - ハンドセットアダプター通信モニター - VB2005"

    Private ReadOnly m_thProgram As Threading.Thread
    Private ReadOnly m_frm As Form
    Private m_adapter As Process

    Public Sub New()
        ' Runs the program's own entry point with no arguments on a thread of its own, so its
        ' message loop does not block the test thread; that thread ends when the loop ends.
        m_thProgram = New Threading.Thread(Sub() GetType(frmMain).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}}))
        ' Windows Forms dialogs and the clipboard need a single-threaded apartment, and the state
        ' must be set before Start.
        m_thProgram.SetApartmentState(Threading.ApartmentState.STA)
        m_thProgram.Start()
        m_frm = WaitForForm(Function(f) TypeOf f Is frmMain)
        WaitUntil(Function() OnUi(Function() m_frm.Text) <> TITLE)     ' until frmMain_Load has run
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the main window on its own thread ends the message loop and so the program
        ' thread; nothing is queued when a test such as the btnExit one has already ended the
        ' program.
        If m_thProgram.IsAlive Then m_frm.BeginInvoke(New MethodInvoker(AddressOf m_frm.Close))
        m_thProgram.Join(10000)
        If m_adapter IsNot Nothing AndAlso Not m_adapter.HasExited Then
            ' Closing the adapter's input is what ends it.
            m_adapter.StandardInput.Close()
            m_adapter.WaitForExit(5000)
        End If
    End Sub

    '--------------------------------------------------------------------------------------------
    '   Helpers
    '--------------------------------------------------------------------------------------------
    Private Shared Sub WaitUntil(ByVal condition As Func(Of Boolean))
        ' Polls every 50 ms and fails the test through Assert.True after 10 seconds, so a
        ' condition that never holds fails instead of hanging.
        Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
        Do Until condition()
            Assert.True(DateTime.Now < deadline, "timed out")
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Private Shared Function FindForm(ByVal match As Func(Of Form, Boolean)) As Form
        Try
            ' OpenForms is read from the test thread while the program's thread may add or remove
            ' forms; a failed read gives Nothing, which WaitUntil simply retries.
            Return Application.OpenForms.Cast(Of Form)().FirstOrDefault(match)
        Catch ex As InvalidOperationException     ' the collection changed while it was read
            Return Nothing
        End Try
    End Function

    Private Shared Function WaitForForm(ByVal match As Func(Of Form, Boolean)) As Form
        WaitUntil(Function() FindForm(Function(f) match(f) AndAlso f.Visible) IsNot Nothing)
        Return FindForm(match)
    End Function

    Private Function OnUi(Of T)(ByVal f As Func(Of T)) As T
        ' Invoke runs the function on the form's thread, waits for it and hands back its result as
        ' Object, hence the cast.
        Return CType(m_frm.Invoke(f), T)
    End Function

    Private Sub OnUi(ByVal action As Action)
        m_frm.Invoke(action)
    End Sub

    Private Function Find(Of T As Control)(ByVal name As String) As T
        ' Searches nested containers too and takes the first control of that name; a name no
        ' control has throws IndexOutOfRangeException.
        Return CType(m_frm.Controls.Find(name, True)(0), T)
    End Function

    ' A click goes through the message loop without waiting, since it may open a dialog.
    Private Sub Click(ByVal name As String)
        ' BeginInvoke only queues the click, so callers check its effects by polling, not right
        ' after this call.
        m_frm.BeginInvoke(New MethodInvoker(AddressOf Find(Of Button)(name).PerformClick))
    End Sub

    Private Function Rows() As String()()
        Return OnUi(Function() Find(Of ListView)("lstMon").Items.Cast(Of ListViewItem)().Select(
            Function(item) item.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray()).ToArray())
    End Function

    ' Waits for rows and gives each without its time column.
    Private Function WaitForRows(ByVal count As Integer) As String()
        WaitUntil(Function() Rows().Length >= count)
        ' All rows are returned, even beyond count; for example time, "", "ﾓﾆﾀｰ開始", "", "", ""
        ' becomes ",ﾓﾆﾀｰ開始,,,".
        Return Rows().Select(Function(r) String.Join(",", r.Skip(1))).ToArray()
    End Function

    ' Waits for the message box that the program shows, closes it and gives its text.
    Private Shared Function CloseDialog() As String
        Dim dialog As Form = WaitForForm(Function(f) f.GetType().Name = "MessageBoxForm")
        ' The text comes by reflection from the dialog's non-public msgbox_text field; if that
        ' field is not there, GetField gives Nothing and this line throws.
        Dim text As String = CStr(dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or
                Reflection.BindingFlags.Instance).GetValue(dialog))
        dialog.BeginInvoke(New MethodInvoker(AddressOf dialog.Close))
        ' Waiting until the dialog is gone keeps the next CloseDialog from finding this same one
        ' again.
        WaitUntil(Function() FindForm(Function(f) f Is dialog) Is Nothing)
        Return text
    End Function

    Private Sub StartAdapter()
        Dim stubs As String = IO.Path.Combine(IO.Path.GetDirectoryName(New Uri(GetType(ProgramTests).Assembly.CodeBase).LocalPath), "..", "..", "..", "..", "stubs")
        ' The adapter gets the port path as its argument and makes the device file there; its
        ' redirected input carries the hex lines that Send writes.
        Dim info As New ProcessStartInfo(IO.Path.Combine(stubs, "handset-adapter"), PORT)
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        m_adapter = Process.Start(info)
        WaitUntil(Function() IO.File.Exists(PORT))
    End Sub

    Private Sub Send(ByVal hex As String)
        ' One line per call, as space-separated hex bytes; Flush sends it at once rather than
        ' leaving it in the writer's buffer.
        m_adapter.StandardInput.WriteLine(hex)
        m_adapter.StandardInput.Flush()
    End Sub

    Private Sub StartMonitoring()
        StartAdapter()
        OnUi(Sub() Find(Of ComboBox)("cmbMonPort").Text = PORT)
        Click("btnMonStart")
        WaitUntil(Function() Rows().Length = 1)
    End Sub

    '--------------------------------------------------------------------------------------------
    '   One test a job
    '--------------------------------------------------------------------------------------------
    <Fact>
    Public Sub Start_ShowsTheWindowWithTheMonitorOff()
        Assert.Equal("<OFF>" & TITLE, OnUi(Function() m_frm.Text))
        Assert.Equal("モニター開始(&S)", OnUi(Function() Find(Of Button)("btnMonStart").Text))
    End Sub

    <Fact>
    Public Sub PortList_ListsTheSortedPorts_KeepsTheChosenOne_ElseTheFirst()
        Dim box As ComboBox = Find(Of ComboBox)("cmbMonPort")
        Dim items As Func(Of String()) = Function() OnUi(Function() box.Items.Cast(Of String)().ToArray())
        StartAdapter()
        OnUi(Sub()
                 box.Text = PORT
                 ' The list is read after dropping it down, and dropped down again once the port
                 ' is gone, so each check sees the ports as they then stand.
                 box.DroppedDown = True
             End Sub)
        Dim ports As String() = items()
        Assert.Equal(ports.OrderBy(Function(p) p, StringComparer.CurrentCultureIgnoreCase), ports)
        Assert.Contains(PORT, ports)
        Assert.Equal(PORT, OnUi(Function() box.Text))

        m_adapter.StandardInput.Close()
        WaitUntil(Function() Not IO.File.Exists(PORT))
        OnUi(Sub()
                 box.DroppedDown = False
                 box.DroppedDown = True
             End Sub)
        Assert.DoesNotContain(PORT, items())
        ' With the chosen port gone, the box falls back to the first listed port, or to empty text
        ' when none is left.
        Assert.Equal(If(items().FirstOrDefault(), ""), OnUi(Function() box.Text))
    End Sub

    <Fact>
    Public Sub StartMonitoring_OpensTheChosenPort_OrWarns()
        ' A blank name and a path with no device behind it each fail with a message box; only the
        ' blank one gets the text about the port.
        OnUi(Sub() Find(Of ComboBox)("cmbMonPort").Text = " ")
        Click("btnMonStart")
        Assert.StartsWith("モニター開始に失敗しました。" & vbLf & vbLf & "通信ポートを", CloseDialog())
        OnUi(Sub() Find(Of ComboBox)("cmbMonPort").Text = PORT & "-absent")
        Click("btnMonStart")
        Assert.StartsWith("モニター開始に失敗しました。" & vbLf & vbLf, CloseDialog())

        StartMonitoring()
        Assert.Equal(PORT & TITLE, OnUi(Function() m_frm.Text))
        Assert.False(OnUi(Function() Find(Of ComboBox)("cmbMonPort").Enabled))
        Assert.Equal("モニター停止(&S)", OnUi(Function() Find(Of Button)("btnMonStart").Text))
        Assert.Equal({",ﾓﾆﾀｰ開始,,,"}, WaitForRows(1))
    End Sub

    <Fact>
    Public Sub Receive_DecodesEachPacket_AndReportsTheBadOnes()
        StartMonitoring()
        ' Worked checksum: 80+01+01+01+40+04+02+02+31+32 = 12E, whose low byte 2E is the last
        ' column; the end byte 7F is left out of the sum.
        Send("01 02 80 01 01 01 40 04 02 02 31 32 7F")        ' bytes before a header are dropped
        Send("80 02 01 03 40 04 09 02 33 34 00 80 01 01 01 40 03 04 01 50 00")
        ' Kind 05 has no name and shows as <05h>; the 80 that arrives inside the next packet gives
        ' a header error row with the three bytes so far, and the packet after it, with body
        ' length 1, is reported as a bad length.
        Send("80 01 01 01 40 03 05 01 41 00 80 01 01 80 01 01 01 40 01 02 00")
        Assert.Equal({",ﾓﾆﾀｰ開始,,,",
                      "1,発信者番号,12,80010101 40040202 31327F,2E",
                      "2 - 3,ﾀﾞｲﾔﾙｲﾝ,34,80020103 40040902 333400,3C",
                      "1,非通知理由,P,80010101 40030401 5000,1B",
                      "1,<05h>,A,80010101 40030501 4100,0D",
                      ",通信ｴﾗｰ,ﾍｯﾀﾞ検出,800101,",
                      ",通信ｴﾗｰ,ﾒｯｾｰｼﾞ長不正,80010101 40010200,"}, WaitForRows(7))
    End Sub

    <Fact>
    Public Sub Receive_KeepsTheLatest1000Rows()
        StartMonitoring()
        ' 1000 packets after the start row make 1001 rows, so all 1000 rows being packets shows
        ' the oldest row, the start row, was dropped.
        Send(String.Join(" ", Enumerable.Repeat("80 01 01 01 40 03 02 01 35 00", 1000)))
        WaitUntil(Function() Rows().Count(Function(r) r(3) = "5") = 1000)
        Assert.Equal(1000, Rows().Length)
    End Sub

    <Fact>
    Public Sub Stop_ClosesThePort_WithTheUnfinishedBytes()
        StartMonitoring()
        ' The trailing 80 01 01 starts a packet that is still unfinished when monitoring stops;
        ' the stop row shows those bytes in its dump column.
        Send("80 01 01 01 40 03 02 01 35 00 80 01 01")
        WaitForRows(2)
        Click("btnMonStart")
        Assert.Equal(",ﾓﾆﾀｰ停止,,800101,", WaitForRows(3)(2))
        Assert.Equal("<OFF>" & TITLE, OnUi(Function() m_frm.Text))
        Assert.Equal("モニター開始(&S)", OnUi(Function() Find(Of Button)("btnMonStart").Text))
    End Sub

    <Fact>
    Public Sub CablePulled_StopsMonitoring_AndWarns()
        StartMonitoring()
        ' Ending the adapter stands for pulling the cable: the port reaches end of file, and the
        ' program warns and stops on its own.
        m_adapter.StandardInput.Close()
        Assert.Contains("モニター停止しました。", CloseDialog())
        Assert.Equal(",ﾓﾆﾀｰ停止,ｹｰﾌﾞﾙ取外,,", WaitForRows(2)(1))
        WaitUntil(Function() OnUi(Function() m_frm.Text) = "<OFF>" & TITLE)
    End Sub

    <Fact>
    Public Sub Clear_EmptiesTheList()
        StartMonitoring()
        Click("btnMonClear")
        WaitUntil(Function() Rows().Length = 0)
    End Sub

    <Fact>
    Public Sub Copy_PutsTheRowsOnTheClipboard()
        StartMonitoring()
        Click("btnMonClip")
        Dim row As String() = Rows()(0)
        ' A fixed heading line comes first, then each row's columns joined by a comma and a space,
        ' each line ending in CRLF.
        Dim expected As String = "Wt100Mon Monitor Info." & vbCrLf & row(0) & ", , ﾓﾆﾀｰ開始, , , " & vbCrLf
        WaitUntil(Function() OnUi(Function() Clipboard.GetText()) = expected)
    End Sub

    <Fact>
    Public Sub Close_ClosesTheWindowAndEndsTheProgram()
        StartMonitoring()
        Click("btnExit")
        ' The program thread ends only once the entry point returns, so a Join that succeeds
        ' within 10 seconds shows the program has ended.
        Assert.True(m_thProgram.Join(10000))
        Assert.Null(FindForm(Function(f) TypeOf f Is frmMain))
    End Sub
End Class
