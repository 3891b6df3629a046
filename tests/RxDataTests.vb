''' <summary>
''' Builds a fresh RxData from the first nCount bytes of one fixed packet through Collect and checks
''' what it reports at each stage. Add gives InComplete up to the tenth byte's arrival, Immediate at
''' the tenth, and Completed at the end byte and after it, where a further byte leaves Length at 11.
''' Accessors for parts not yet received throw IndexOutOfRangeException.
''' </summary>
Public Class RxDataTests
    ' Header, line 2, command, line, service, body length 4, parameter kind, parameter length 9
    ' (more than the body holds), data "1" and "ｱ" in Shift_JIS, end byte.
    Private ReadOnly m_caPacket As Byte() = {&H80, &H1, &H1, &H1, &H40, &H4, &H2, &H9, &H31, &HB1, &H7F}

    Private Function Collect(ByVal nCount As Integer) As RxData
        Dim rx As New RxData
        For i As Integer = 0 To nCount - 1
            rx.Add(m_caPacket(i))
        Next
        Return rx
    End Function

    <Fact>
    Public Sub Packet_GoesInCompleteImmediateCompleted_AndDropsLaterBytes()
        Dim rx As RxData = Collect(9)
        Assert.Equal(RxData.StoreStatus.InComplete, rx.DataStore)
        Assert.Throws(Of IndexOutOfRangeException)(Function() rx.EndCode)
        Assert.Equal(RxData.StoreStatus.Immediate, rx.Add(m_caPacket(9)))
        Assert.Equal(RxData.StoreStatus.Completed, rx.Add(m_caPacket(10)))
        Assert.Equal(RxData.StoreStatus.Completed, rx.Add(&H55))
        Assert.Equal(11, rx.Length)
        Assert.Equal(&H7F, CInt(rx.EndCode))
    End Sub

    <Fact>
    Public Sub Info_IsCappedByBodyLength_AndThrowsOnShortOrBadPacket()
        ' Only 31 B1 are given, though the parameter length says 9, because the body length of 4
        ' ends there.
        Assert.Equal("1ｱ", Collect(11).InfoString)
        Assert.Equal(New Byte() {&H31, &HB1}, Collect(11).InfoData)
        Dim rxShort As RxData = Collect(9)
        Assert.Throws(Of IndexOutOfRangeException)(Function() rxShort.InfoString)
        Dim rxBad As New RxData
        For Each c As Byte In New Byte() {&H80, &H1, &H1, &H1, &H40, &H1, &H2, &H0}
            rxBad.Add(c)
        Next
        Assert.Equal(RxData.StoreStatus.Completed, rxBad.DataStore)
        Assert.Throws(Of IndexOutOfRangeException)(Function() rxBad.InfoData)
    End Sub

    <Fact>
    Public Sub SumCode_LeavesOutTheEndByteOnceCompleted()
        Assert.Equal(&H82, CInt(Collect(3).SumCode))
        ' The sum runs to 1B4, whose low byte B4 is expected; the end byte 7F is not counted.
        Assert.Equal((&H80 + &H1 + &H1 + &H1 + &H40 + &H4 + &H2 + &H9 + &H31 + &HB1) And &HFF, CInt(Collect(11).SumCode))
    End Sub

    <Fact>
    Public Sub ToDumpString_PutsASpaceAfterEveryFourthByteButTheLast()
        Assert.Equal("80010101", Collect(4).ToDumpString)
        ' Eleven bytes split 4, 4 and 3, with no space after the last group.
        Assert.Equal("80010101 40040209 31B17F", Collect(11).ToDumpString)
    End Sub
End Class
