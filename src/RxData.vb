' Builds one received telegram byte by byte and reads its fields back out. Callers pass each
' incoming byte to Add, which checks DataStore after each byte. The frame is InComplete until the
' length byte at index 5 arrives, Immediate once the body it announces is stored, and Completed
' after one more trailing byte; from then on Add ignores input. The field properties read the
' shared buffer up to m_nLength and throw IndexOutOfRangeException when their byte has not
' arrived, so call Clear before reusing an instance for the next frame.
Option Explicit On
Option Strict On
Public Class RxData
    '-- Enumeration Variables
    Public Enum BlockParaId As Byte
        ''' <summary>
        ''' Each member takes its value from the matching parameter-kind constant below, so it can
        ''' be compared directly with ParaKind.
        ''' </summary>
        BPID_CALLER_NUMBER = cParaNumber                        '発信者番号
        BPID_HIDDEN_REASON = cParaReason                        '非通知理由
        BPID_DIAL_IN = cParaDialIn                              'ダイヤルイン番号
    End Enum
    '-- Constant Variables
    Public Const nIdHeader As Integer = 0                       '電文先頭(必ず0x80)
    Public Const nIdLineNumber2 As Integer = 1                  '電話回線番号
    Public Const nIdCommand As Integer = 2                      'コマンド／要求／応答内容
    Public Const nIdLineNumber As Integer = 3                   '情報（ビット）
    Public Const nIdService As Integer = 4                      '情報（ビット）
    ''' <summary>
    ''' DataStore adds this value to index 5 to find where the frame ends.
    ''' </summary>
    Public Const nIdMsgLength As Integer = 5                    '本文(nIdParaKind～チェックサム前)のバイト長（0x02～）
    Public Const nIdParaKind As Integer = 6                     'パラメータの種類
    Public Const nIdParaLength As Integer = 7                   'パラメータデータ長
    Public Const nIdInformation As Integer = 8
    ''' <summary>
    ''' The longest frame is 6 leading bytes, a body of up to 255 bytes and one trailing byte, which
    ''' makes 262.
    ''' </summary>
    Public Const nMaxLength As Integer = 262                    '電文の最大長
    Public Const cHeader As Byte = &H80                         '0x80
    '-- Public Variables
    Public Const cCmdCallNumber As Byte = &H1                   'かかってきた電話番号通知
    Public Const cSvPreNotice As Byte = &H40                    '予告記録起動指令
    Public Const cParaNumber As Byte = &H2                       '識別番号(発信者番号)
    Public Const cParaReason As Byte = &H4                      '留守番電話起動理由
    Public Const cParaDialIn As Byte = &H9                      'ダイヤルイン番号
    '-- Private variables
    Private m_caBuffer(nMaxLength * 2 - 1) As Byte
    ''' <summary>
    ''' Count of bytes stored so far, which is also the index Add writes next.
    ''' </summary>
    Private m_nLength As Integer = 0
    '-- Public Sub&Functions
    '----------------------------------------------------------------------------
    '-- Class construct
    '----------------------------------------------------------------------------
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Copies only the first Length bytes; the rest of the new buffer stays zero.
    ''' </summary>
    Public Sub New(ByRef source As RxData)
        For i As Integer = 0 To source.Length - 1
            m_caBuffer(i) = source.GetAt(i)
        Next
        m_nLength = source.Length
    End Sub
    '----------------------------------------------------------------------------
    '-- Public Property
    '----------------------------------------------------------------------------
    Public ReadOnly Property Length() As Integer     'パケットデータ長（ステータス以降）
        Get
            Return m_nLength
        End Get
    End Property
    '----------------------------------------------------------------------------
    '-- Public Read Only Property
    '----------------------------------------------------------------------------
    Public ReadOnly Property BufferLength() As Integer
        Get
            Return m_caBuffer.Length
        End Get
    End Property
    '----------------------------------------------------------------------------
    '-- Public Function&Sub
    '----------------------------------------------------------------------------
    Public ReadOnly Property Header() As Byte
        Get
            ' Each field property throws until the buffer holds its index, so it never returns a
            ' byte that has not been received.
            If m_nLength <= nIdHeader Then Throw New IndexOutOfRangeException
            Return m_caBuffer(nIdHeader)
        End Get
    End Property
    Public ReadOnly Property LineNumber2() As Byte
        Get
            If m_nLength <= nIdLineNumber2 Then Throw New IndexOutOfRangeException
            Return m_caBuffer(nIdLineNumber2)
        End Get
    End Property
    Public ReadOnly Property Command() As Byte
        Get
            If m_nLength <= nIdCommand Then Throw New IndexOutOfRangeException
            Return m_caBuffer(nIdCommand)
        End Get
    End Property
    Public ReadOnly Property LineNumber() As Byte
        Get
            If m_nLength <= nIdLineNumber Then Throw New IndexOutOfRangeException
            Return m_caBuffer(nIdLineNumber)
        End Get
    End Property
    Public ReadOnly Property Service() As Byte
        Get
            If m_nLength <= nIdService Then Throw New IndexOutOfRangeException
            Return m_caBuffer(nIdService)
        End Get
    End Property
    Public ReadOnly Property MsgLength() As Byte
        Get
            If m_nLength <= nIdMsgLength Then Throw New IndexOutOfRangeException
            Return m_caBuffer(nIdMsgLength)
        End Get
    End Property
    Public ReadOnly Property ParaKind() As Byte
        Get
            If m_nLength <= nIdParaKind Then Throw New IndexOutOfRangeException
            Return m_caBuffer(nIdParaKind)
        End Get
    End Property
    Public ReadOnly Property ParaLength() As Byte
        Get
            If m_nLength <= nIdParaLength Then Throw New IndexOutOfRangeException
            Return m_caBuffer(nIdParaLength)
        End Get
    End Property
    Public ReadOnly Property InfoString() As String
        Get
            Dim l As Integer = ParaLength
            ' ParaLength is capped at the body size less its two leading bytes, ParaKind and
            ' ParaLength. For example, MsgLength 5 with ParaLength 9 reads 3 bytes.
            If l > MsgLength - 2 Then l = MsgLength - 2
            ' This throws when MsgLength is below 2 or when the bytes have not all arrived yet.
            If l < 0 Or m_nLength < nIdInformation + l Then Throw New IndexOutOfRangeException
            Return System.Text.Encoding.GetEncoding("Shift_JIS").GetString(m_caBuffer, nIdInformation, l)
        End Get
    End Property
    Public ReadOnly Property InfoData() As Byte()
        Get
            Dim l As Integer = ParaLength
            If l > MsgLength - 2 Then l = MsgLength - 2
            If l < 0 Or m_nLength < nIdInformation + l Then Throw New IndexOutOfRangeException

            ' When l is 0, the declaration gives an empty array.
            Dim cba(l - 1) As Byte
            For i As Integer = 0 To l - 1
                cba(i) = m_caBuffer(nIdInformation + i)
            Next
            Return cba
        End Get
    End Property
    Public ReadOnly Property EndCode() As Byte
        Get
            ' The last byte exists only once the frame is Completed.
            If DataStore <> StoreStatus.Completed Then Throw New IndexOutOfRangeException
            Return m_caBuffer(m_nLength - 1)
        End Get
    End Property
    Public ReadOnly Property SumCode() As Byte
        Get
            Dim c As Integer = 0
            Dim l As Integer
            l = m_nLength
            ' When the frame is Completed, the trailing byte is left out, so the sum covers only
            ' the bytes before it.
            If DataStore = StoreStatus.Completed Then
                l = l - 1
            End If
            For i As Integer = 0 To l - 1
                c = c + m_caBuffer(i)
            Next
            ' Only the low 8 bits are kept, so bytes 0x80, 0x90 and 0x75 (sum 0x185) give 0x85.
            Return Convert.ToByte(c And &HFF)
        End Get
    End Property
    Public Enum StoreStatus
        InComplete = -1
        Completed = 0
        Immediate = 1
    End Enum
    Public ReadOnly Property DataStore() As StoreStatus
        Get
            If m_nLength > nIdMsgLength Then
                ' Example: MsgLength 4 gives l = 10. At 10 bytes the result is Immediate, and the
                ' 11th byte makes it Completed.
                Dim l As Integer = nIdMsgLength + MsgLength + 1
                If m_nLength = l Then Return StoreStatus.Immediate
                If m_nLength > l Then Return StoreStatus.Completed
            End If
            Return StoreStatus.InComplete
        End Get
    End Property
    Public Function GetAt(ByVal nID As Integer) As Byte
        Return m_caBuffer(nID)
    End Function
    '-- Reset
    Public Sub Clear()
        ' The whole buffer is zeroed, not just m_nLength bytes, so the copy constructor and GetAt
        ' see no stale data.
        For i As Integer = 0 To m_caBuffer.Length - 1
            m_caBuffer(i) = 0
        Next
        m_nLength = 0
    End Sub
    Public Function Add(ByVal cData As Byte) As StoreStatus
        ' After Completed, extra bytes are dropped and do not overwrite the frame.
        If DataStore <> StoreStatus.Completed Then
            m_caBuffer(m_nLength) = cData
            m_nLength = m_nLength + 1
        End If
        Return DataStore
    End Function
    Public Function ToDumpString() As String
        Dim strBuff As String = ""

        For i As Integer = 0 To m_nLength - 1
            strBuff = strBuff & m_caBuffer(i).ToString("X02")
            Dim j As Integer = i + 1
            ' A space goes after every fourth byte but never at the end, so six bytes print as
            ' "80010203 0405".
            If j < m_nLength AndAlso (j Mod 4) = 0 Then strBuff = strBuff & " "
        Next

        Return strBuff
    End Function
    '-- Private Sub&Function
End Class
