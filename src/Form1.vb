' Loads up to three text files of hex sound bytes into one memory image, adds a 24-byte
' information record for each sound, and writes that image to a device over a USB serial port.
' Files come in through the menu's file dialog or by dropping them on the three name boxes. The
' first line of each file goes through SetSoundSection, its data lines through SetSoundRdData, and
' the file as a whole through SetSoundWtData, which appends it to SoundWriteData.
' cmdWriteSound_Click runs the write in a fixed order: size check, model query, erase, packet
' write, then checksum command. Every exchange goes through SendAscData or SendBinData into
' InBuff, and RfOKorNG classifies the reply.
Imports System.IO
Imports System.Threading
Imports System.IO.Ports
Imports System.Management


''' <summary>
''' All load and write state lives in form fields. The two 16 MB sound arrays are allocated with the
''' form and reallocated on every reset. Each routine reads the counters and flags that earlier
''' routines left in these fields.
''' </summary>
Public Class Form1
    '***************************************************
    '//アルバトロス関連
    Const VER_VAL As Integer = 190528
    ''' <summary>
    ''' UART_WRITE and UART_READ pick which command table Uart_SetItem uses. SendBinData also
    ''' accepts UART_WRITE as a case that sends nothing.
    ''' </summary>
    Const UART_WRITE As Byte = &H0
    Const UART_READ As Byte = &H1
    ''' <summary>
    ''' Replies are read whole, echo included, into 300-byte buffers. A 264-byte binary packet plus
    ''' its 4-byte answer needs 268 bytes, so it fits. If more bytes than that are pending, the send
    ''' routines return PrmIntError.
    ''' </summary>
    Const INBUFF_SIZE As Short = 300
    Const START_ADDRESS As Integer = &H400      'スタートアドレス
    Const END_ADDRESS As Integer = &H2400 - 1   '最終アドレス
    Const WRITE_END_ADDRESS As Integer = &H2400 - 1   '最終アドレス

    ''' <summary>
    ''' RfOKorNG returns these codes. RF_VAL_OK (0) is also the success value of the whole-step
    ''' functions, so cmdWriteSound_Click compares every step with it. Callers expect CT after
    ''' AL~SDCONNECT and PG after each data packet, not OK.
    ''' </summary>
    Const RF_VAL_OK As Short = 0
    Const RF_VAL_NG As Short = 1        'NG
    Const RF_VAL_ED As Short = 2        'ED
    Const RF_VAL_CT As Short = 3        'CT
    Const RF_VAL_PG As Short = 5        'PG
    Const RF_VAL_XX As Short = 8

    Const RF_ANS_NG As Short = 256

    Const PrmStrError As String = "ERROR"   'エラー
    Const PrmIntError As Integer = -1       'エラー

    ''' <summary>
    ''' Size of both 16 MB sound arrays, and the upper bound SetSoundSection accepts for the total
    ''' size and the data size.
    ''' </summary>
    Const SOUND_MAX_SIZE As Integer = &H1000000         '全体サイズ  　　　　　　　     16777216
    Const SOUND_MAX_SIZE_DE As Integer = &H360000       '全体サイズ  　　　　　　　   　 3538944
    ''' <summary>
    ''' Upper bound on the sound count when the header is not a combined-voice header; combined
    ''' headers allow at most 3.
    ''' </summary>
    Const SOUND_MAX_NUMBER As Integer = &HC8                      '組み合せ音声の個数     200
    ''' <summary>
    ''' Three slots, matching the three name boxes. The file-name arrays are sized by it, and the
    ''' dialog and load loops stop at it.
    ''' </summary>
    Const SOUND_CMB_LIMIT_NUMBER As Integer = &H3               'ファイルリミット個数     3(ファイル最大2)
    ''' <summary>
    ''' 256 serves several roles: the most data bytes per write packet, the size the information
    ''' area must be a multiple of, the row count of the record arrays, and the base when
    ''' SetSoundWtData rebuilds multi-byte values.
    ''' </summary>
    Const SOUND_NUMBER As Integer = &H100                      '個数　　　　　　　　   256
    ''' <summary>
    ''' Bytes per sound information record, offsets 0x00 to 0x17.
    ''' </summary>
    Const SOUND_STATE_BIT As Integer = &H18                 '1つの情報サイズ `　　　　24
    ''' <summary>
    ''' Device-address offset of the sound data. Data packets go to 0x300000 plus the buffer offset,
    ''' so loaded data may fill only SoundFlashSize minus this value.
    ''' </summary>
    Const SOUND_CMB_SIZE As Integer = &H300000          '組み合せ音声  1	  	　   3MB
    ''' <summary>
    ''' SoundModelCheck puts this in SoundVerCheck so that WriteRoutine queries the model. It is
    ''' also the one SendBinData case that transmits the packet.
    ''' </summary>
    Const SOUND_SEL As Byte = &H1

    ''' <summary>
    ''' True when the startup port scan found no USB serial port; the write handlers then scan again
    ''' before using COM_Set.
    ''' </summary>
    Private COM_GET_RETRY As Boolean = False
    ''' <summary>
    ''' Cleared by SetSoundRdData and tested by both file readers after every line; a nonzero value
    ''' aborts the read as a bad file.
    ''' </summary>
    Dim intErrCode As Short
    Private OutBuffStr As String
    ''' <summary>
    ''' Holds the device's whole reply, starting with the echoed command. The send routines re-zero
    ''' it first so that bytes from an earlier reply cannot match in RfOKorNG.
    ''' </summary>
    Private InBuff(INBUFF_SIZE - 1) As Byte

    Dim COM_name As String
    ''' <summary>
    ''' Asc2Bin reads characters from UartVal and writes their digit values to the same index of
    ''' BinUartVal.
    ''' </summary>
    Private UartVal(INBUFF_SIZE - 1) As Byte        '文字列 -> ASCII変換データ
    Private BinUartVal(INBUFF_SIZE - 1) As Byte     'ASCII変換データ -> 0～9 Byte変換
    Dim Uart_Items As Byte
    Dim Uart_WriteRead As Byte
    Dim intUartAnswerByte As Short
    Dim StrUartVal As String            'ASCIIに変換
    Dim sample As Integer

    Dim ReadVerTelop As String
    '************************************************
    '//組み合わせ音声用
    Dim SoundSectionFlg As Boolean          'セクションフラグ
    ''' <summary>
    ''' SoundModel holds the ten characters taken from a file's header line. SoundSetModel collects
    ''' the model answer read from the device.
    ''' </summary>
    Dim SoundModel As String                '機種
    Dim SoundSetModel As String             '機種
    ''' <summary>
    ''' Sizes from the section header, all set together by SetSoundSection: the allowed sound count,
    ''' the total size, the information-area size (total minus data) and the data size.
    ''' </summary>
    Dim SoundNumber As Integer              '個数
    Dim SoundAllSize As Integer             '全体サイズ
    Dim SoundStateSize As Integer           '付与情報サイズ
    Dim SoundFlashSize As Integer           'データサイズ
    '                       
    Dim SoundReadData(SOUND_MAX_SIZE - 1) As Byte       '読み込み時 音声データ
    ''' <summary>
    ''' Record being built for the current sound: 0x00 number, 0x01-0x03 start address, 0x04-0x06
    ''' size, 0x07-0x10 title, 0x11-0x14 byte sum, 0x15 fixed 0xFF, 0x16-0x17 checksum of 0x00-0x15.
    ''' </summary>
    Dim SoundReadState(SOUND_STATE_BIT - 1) As Byte     '書き込み用付随情報
    Dim SoundWriteData(SOUND_MAX_SIZE - 1) As Byte  '書き込み時 音声データ
    ''' <summary>
    ''' SoundFileState keeps a copy of each finished record at row SoundSetNumber - 1.
    ''' </summary>
    Dim SoundFileState(SOUND_NUMBER - 1, SOUND_STATE_BIT - 1) As Byte      '読み込み時付随情報
    Dim SoundUnitState(SOUND_NUMBER - 1, SOUND_STATE_BIT - 1) As Byte      '書き込み時付随情報


    ''' <summary>
    ''' Running totals over the loaded sounds: SoundSetSum sums the data bytes, SoundSetSize counts
    ''' bytes stored so far, SoundSetNumber counts sounds, and SoundStateSum adds up the record
    ''' checksums.
    ''' </summary>
    Dim SoundSetSum As Long
    Dim SoundSetSize As Integer
    Dim SoundSetNumber As Short
    Dim SoundSetCode As Long
    Dim SoundStateSum As Long           '付与情報
    ''' <summary>
    ''' SoundModelCheck sets this to SOUND_SEL only for the duration of its WriteRoutine call.
    ''' </summary>
    Dim SoundVerCheck As Byte
    ''' <summary>
    ''' Set True once a file's first line is recognized. It selects the combined header layout in
    ''' SetSoundSection, adds 202 to record numbers, and picks the error message after a failed
    ''' load.
    ''' </summary>
    Private SoundCombFile As Boolean             '組み合わせ音声ファイル
    Dim strCmbFileName(SOUND_CMB_LIMIT_NUMBER - 1) As String        'ファイル名
    ''' <summary>
    ''' Binary packet, indices 0 to 0x107: three command letters, a 3-byte address, the count minus
    ''' one, up to 256 data bytes and one checksum byte.
    ''' </summary>
    Dim OutBuff1(&H107) As Byte
    ''' <summary>
    ''' DragDropEnb and OpenFileDialogEnb record how the current files came in. A drop on the first
    ''' box is refused while OpenFileDialogEnb is set.
    ''' </summary>
    Dim DragDropEnb As Boolean              'ドラック＆ドロップフラグ
    Dim OpenFileDialogEnb As Boolean        'オープンファイルフラグ
    ''' <summary>
    ''' Index of the next empty slot after a load: 1 or 2, or 0 when no slot or all three slots are
    ''' filled. When it is nonzero, the dialog loops start from it.
    ''' </summary>
    Dim FileStoreCount As Byte              'ファイル格納個数
    ''' <summary>
    ''' When True, setSoundText only shows the name; when False it also advances FileStoreCount.
    ''' </summary>
    Dim FileStateText As Boolean            'テキスト制御フラグ


    '************************************************
    Sub New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化を InitializeComponent() 呼び出しの後で追加します。
        init_ver_index()
        ' Runs after InitializeComponent because it fills COM_Set, which must already exist.
        init_com_index()

        init_set_value()


    End Sub

    ''' <summary>
    ''' Zeroes the memory and write counters, and makes the file-name and counter boxes read-only
    ''' and skipped by Tab. They then change only through loading, dropping and the progress
    ''' routines.
    ''' </summary>
    Private Sub init_set_value()
        txtMemoryPer.Text = "0"
        txtMemoryNow.Text = "0"
        txtMemoryMax.Text = "0"
        txtWritePer.Text = "0"
        txtWriteNow.Text = "0"
        txtWriteMax.Text = "0"
        txtSound001.TabStop = False
        txtSound002.TabStop = False
        txtSound003.TabStop = False
        txtMemoryPer.TabStop = False
        txtMemoryNow.TabStop = False
        txtMemoryMax.TabStop = False
        txtWritePer.TabStop = False
        txtWriteNow.TabStop = False
        txtWriteMax.TabStop = False
        COM_Set.TabStop = False

        txtSound001.ReadOnly = True
        txtSound002.ReadOnly = True
        txtSound003.ReadOnly = True
        txtMemoryPer.ReadOnly = True
        txtMemoryNow.ReadOnly = True
        txtMemoryMax.ReadOnly = True
        txtWritePer.ReadOnly = True
        txtWriteNow.ReadOnly = True
        txtWriteMax.ReadOnly = True
    End Sub

    Private Sub init_ver_index()
        ' The form must allow transparent back colors before Ver_Text can take Color.Transparent.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Ver_Text.BackColor = Color.Transparent
        Ver_Text.Text = "Ver. " & CStr(VER_VAL)

    End Sub

    ''' <summary>
    ''' Lists the ports whose device caption matches the USB serial pattern, from the WMI
    ''' Win32_PnPEntity instances, and selects the first one found.
    ''' </summary>
    Private Sub init_com_index()

        Dim SerialPortName1 As String
        Dim mc As ManagementClass
        Dim mo As ManagementObject
        Dim SerialPortName2 As String
        '[COM] 入力文字列
        COM_Set.DropDownStyle = ComboBoxStyle.DropDownList
        COM_Set.FlatStyle = FlatStyle.Flat

        'プロジェクト > 参照の追加 をクリックして
        'dotnetでシステムライブラリ(System.Managementを参照に追加 
        'といっても追加するのは1個目のシステム.Management )
        mc = New ManagementClass("Win32_PnPEntity")

        ' Each mo is one Plug and Play device, and only its Caption is read.
        For Each mo In mc.GetInstances()
            SerialPortName2 = CType(mo.GetPropertyValue("Caption"), String)

            ' In Like, ? matches one character, so this branch takes one-digit ports and the next
            ' takes two-digit ports. The prefix "USB Serial Port (" is 17 characters, so
            ' Substring(17, 4) of "USB Serial Port (COM3)" gives "COM3" and Substring(17, 5) of
            ' "(COM12)" captions gives "COM12". Captions with three-digit port numbers match
            ' neither branch.
            If SerialPortName2 Like "USB Serial Port (COM?)" Then
                SerialPortName1 = SerialPortName2.Substring(17, 4)
                COM_Set.Items.Add(SerialPortName1)

            ElseIf SerialPortName2 Like "USB Serial Port (COM??)" Then
                SerialPortName1 = SerialPortName2.Substring(17, 5)
                COM_Set.Items.Add(SerialPortName1)
            End If

        Next
        ' SerialPortName1 keeps only the last name added, and stays unset when nothing matched. In
        ' that case no item is selected, and COM_GET_RETRY makes the write handlers scan again.
        If SerialPortName1 <> "" Then
            COM_Set.SelectedIndex = 0
            COM_GET_RETRY = False
        Else
            COM_GET_RETRY = True
        End If

    End Sub

    ''' <summary>
    ''' Every caller passes 115200. The framing is fixed: 8 data bits, one stop bit, no parity, no
    ''' handshake.
    ''' </summary>
    Private Sub SetBaudRat(ByRef Rate As Integer)
        MSComm1.BaudRate = Rate
        MSComm1.DataBits = 8
        MSComm1.StopBits = IO.Ports.StopBits.One
        MSComm1.Parity = IO.Ports.Parity.None
        MSComm1.Handshake = IO.Ports.Handshake.None
    End Sub

    ''' <summary>
    ''' Closes an open port first, so a routine that opens the port and then calls SetRfUnitCmd with
    ''' OpePort True simply gets it reopened. The port name comes from the COM_Set selection.
    ''' </summary>
    Private Sub OpenPort()
        If MSComm1.IsOpen Then
            MSComm1.Close()
        End If
        MSComm1.PortName = COM_Set.SelectedItem
        MSComm1.Open()
    End Sub

    Private Sub ClosePort()
        If MSComm1.IsOpen Then
            MSComm1.Close()
        End If
    End Sub

    ''' <summary>
    ''' Sends one text command ended by CR and waits up to 2 seconds for the reply. It returns
    ''' RfOKorNG's code read at the answer offset, or RF_VAL_NG when too few bytes came back or a
    ''' runtime error occurred. The reply is left in InBuff and its answer length in
    ''' intUartAnswerByte for the caller.
    ''' </summary>
    Private Function SetRfUnitCmd(ByVal CmdVal As String, ByVal OpePort As Boolean) As Short
        Dim SendBuffSize As Short
        Dim RcvBuffSize As Short
        Dim InByteData As Integer
        SetBaudRat(115200)
        OutBuffStr = ""

        ' The answer is expected from offset CmdVal.Length + 3, and at least CmdVal.Length + 15
        ' bytes must arrive, room for the 12-byte model answer. For "AL~WHO" that is offset 9 and
        ' 21 bytes.
        SendBuffSize = CmdVal.Length + 3
        RcvBuffSize = CmdVal.Length + 15

        OutBuffStr = CmdVal & Chr(&HD)

        ' From here any runtime error lands on ErrorTrapped, which still reaches the close at
        ' READY_EXIT.
        On Error GoTo ErrorTrapped
        If OpePort = True Then OpenPort()
        InByteData = SendAscData(SendBuffSize, RcvBuffSize, 2)
        ' Bytes received beyond the answer offset; a 21-byte reply to AL~WHO gives 12.
        intUartAnswerByte = InByteData - SendBuffSize
        ' A short or timed-out reply never reaches RfOKorNG, whose checks would otherwise read the
        ' zeros left in InBuff.
        If InByteData >= RcvBuffSize Then
            SetRfUnitCmd = RfOKorNG(SendBuffSize)
        Else
            SetRfUnitCmd = RF_VAL_NG
        End If
        GoTo READY_EXIT
ErrorTrapped:
        SetRfUnitCmd = RF_VAL_NG
READY_EXIT:
        If OpePort = True Then ClosePort()
    End Function

    '//**************************************************************************************************
    '//
    '//　機能：バイナリデータ 送信
    '//　引数：入力：	Timeout	受信待機時間（秒）
    '//　戻値：受信できたデータサイズ（エラーのときPrmIntError）
    '//
    '//**************************************************************************************************
    Private Function SendBinData(ByRef FlashType As Short, ByRef timeout As Short) As Short
        Dim InByteData As Integer
        Dim OutByteData As Short
        Dim OutAddSum As Integer

        OutAddSum = 0
        InBuff = Enumerable.Repeat(Of Byte)(0, INBUFF_SIZE).ToArray

        ' Clearing both driver buffers drops late bytes from an earlier exchange, so the reply
        ' count starts with this packet.
        MSComm1.DiscardInBuffer()
        MSComm1.DiscardOutBuffer()

        ' Only SOUND_SEL sends anything: all 264 bytes of OutBuff1 (0x10C minus 4). It then waits
        ' for 0x10C = 268 bytes, the echoed packet plus a 4-byte answer such as "PG" CR LF. For
        ' other types OutByteData stays 0, so the wait ends on its first check.
        Select Case FlashType
            Case UART_WRITE
            Case SOUND_SEL
                OutByteData = &H10C
                OutAddSum = 4
                MSComm1.Write(OutBuff1, 0, OutByteData - OutAddSum)
            Case 2
        End Select

        ' Timer1's Tick only disables the timer. The loop calls DoEvents so that Tick can run on
        ' the UI thread, and it also stops early once enough bytes are waiting. The timeout is in
        ' seconds, so 2 gives 2000 ms.
        Timer1.Interval = timeout * 1000
        Timer1.Enabled = True
        While Timer1.Enabled 'タイムアウト処理
            While Timer1.Enabled
                Application.DoEvents()
                '受信バイト数を満たした場合、カウントストップ
                If MSComm1.BytesToRead >= OutByteData Then Timer1.Enabled = False
            End While
        End While

        ' Reads whatever arrived, even if it is less than expected; callers compare the count with
        ' the size they need.
        InByteData = MSComm1.BytesToRead
        If InByteData > INBUFF_SIZE Then
            SendBinData = PrmIntError
        Else
            MSComm1.Read(InBuff, 0, InByteData)
            SendBinData = InByteData
        End If
    End Function

    '//**************************************************************************************************
    '//
    '//　機能：ASCIIデータ 送信
    '//　引数：入力：	WriteSize	送信データサイズ
    '//　　　　：	Timeout	受信待機時間（秒）
    '//　戻値：受信できたデータサイズ（エラーのときPrmIntError）
    '//
    '//**************************************************************************************************
    Private Function SendAscData(ByRef WriteSize As Short, ByRef ReadSize As Short, ByRef timeout As Short) As Short
        Dim InByteData As Integer

        InBuff = Enumerable.Repeat(Of Byte)(0, INBUFF_SIZE).ToArray
        MSComm1.DiscardInBuffer()
        MSComm1.DiscardOutBuffer()

        '送信時間は無視

        MSComm1.Write(OutBuffStr)

        ' Same wait as SendBinData, but it ends at ReadSize bytes or after timeout seconds, and
        ' the time spent sending counts inside that timeout.
        Timer1.Interval = timeout * 1000
        Timer1.Enabled = True
        While Timer1.Enabled 'タイムアウト処理
            Application.DoEvents()
            '受信バイト数を満たした場合、カウントストップ
            If MSComm1.BytesToRead >= ReadSize Then Timer1.Enabled = False
        End While

        ' Returns every byte received, so a caller can spot a short reply by comparing with its
        ' own ReadSize. If more than 300 bytes are pending it returns PrmIntError and leaves
        ' InBuff zeroed.
        InByteData = MSComm1.BytesToRead
        If InByteData > INBUFF_SIZE Then
            SendAscData = PrmIntError
        Else
            MSComm1.Read(InBuff, 0, InByteData)
            SendAscData = InByteData

        End If
    End Function

    ''' <summary>
    ''' Classifies the reply starting at InBuff(intTopSuffix). A two-letter status followed by CR LF
    ''' maps to its RF_VAL code. Value-style answers all map to RF_VAL_OK: the model name, L/B
    ''' temperatures, ON/OFF and short digit strings. Anything else is RF_VAL_NG. VB's And and Or do
    ''' not short-circuit, so every byte in a pattern is read even after a mismatch, and
    ''' intTopSuffix + 11 must stay inside the 300-byte buffer.
    ''' </summary>
    Private Function RfOKorNG(ByRef intTopSuffix As Short) As Short
        Dim ByteSuffix As Byte

        ByteSuffix = intUartAnswerByte - 3
        '0                   
        If (InBuff(intTopSuffix) = Asc("O") _
        And InBuff(intTopSuffix + 1) = Asc("K") _
        And InBuff(intTopSuffix + 2) = &HD _
        And InBuff(intTopSuffix + 3) = &HA _
        ) Then
            ' The first five patterns are each a letter pair followed by CR LF. Each caller checks
            ' for the one code it expects, so any other known code fails there just as NG does.
            RfOKorNG = RF_VAL_OK
            Return RfOKorNG
        End If

        '1
        If (InBuff(intTopSuffix) = Asc("N") _
            And InBuff(intTopSuffix + 1) = Asc("G") _
            And InBuff(intTopSuffix + 2) = &HD _
            And InBuff(intTopSuffix + 3) = &HA _
        ) Then
            RfOKorNG = RF_VAL_NG
            Return RfOKorNG
        End If

        '2
        If (InBuff(intTopSuffix) = Asc("E") _
            And InBuff(intTopSuffix + 1) = Asc("D") _
            And InBuff(intTopSuffix + 2) = &HD _
            And InBuff(intTopSuffix + 3) = &HA _
        ) Then
            RfOKorNG = RF_VAL_ED
            Return RfOKorNG
        End If
        '3
        If (InBuff(intTopSuffix) = Asc("C") _
            And InBuff(intTopSuffix + 1) = Asc("T") _
            And InBuff(intTopSuffix + 2) = &HD _
            And InBuff(intTopSuffix + 3) = &HA _
        ) Then
            RfOKorNG = RF_VAL_CT
            Return RfOKorNG
        End If

        '5
        If (InBuff(intTopSuffix) = Asc("P") _
            And InBuff(intTopSuffix + 1) = Asc("G") _
            And InBuff(intTopSuffix + 2) = &HD _
            And InBuff(intTopSuffix + 3) = &HA _
        ) Then
            RfOKorNG = RF_VAL_PG
            Return RfOKorNG
        End If

        ' Model answer: ten characters then CR LF. WriteRoutine copies those ten characters to
        ' SoundSetModel after this returns OK.
        If (InBuff(intTopSuffix) = Asc("M") _
            And InBuff(intTopSuffix + 1) = Asc("N") _
            And InBuff(intTopSuffix + 2) = Asc("_") _
            And InBuff(intTopSuffix + 3) = Asc("D") _
            And InBuff(intTopSuffix + 4) = Asc("K") _
            And InBuff(intTopSuffix + 5) = Asc("P") _
            And InBuff(intTopSuffix + 6) = Asc("N") _
            And InBuff(intTopSuffix + 7) = Asc("0") _
            And InBuff(intTopSuffix + 8) = Asc("1") _
            And InBuff(intTopSuffix + 9) = Asc("_") _
            And InBuff(intTopSuffix + 10) = &HD _
            And InBuff(intTopSuffix + 11) = &HA _
        ) Then
            RfOKorNG = RF_VAL_OK
            Return RfOKorNG
        End If

        'ROOPR->温度
        If ((InBuff(intTopSuffix) = Asc("L") Or InBuff(intTopSuffix) = Asc("B")) _
            And (InBuff(intTopSuffix + 1) = Asc("0") _
            Or InBuff(intTopSuffix + 1) = Asc("1")) _
            And (InBuff(intTopSuffix + 2) = Asc("0") _
            Or InBuff(intTopSuffix + 2) = Asc("1") _
            Or InBuff(intTopSuffix + 2) = Asc("2") _
            Or InBuff(intTopSuffix + 2) = Asc("3") _
            Or InBuff(intTopSuffix + 2) = Asc("4") _
            Or InBuff(intTopSuffix + 2) = Asc("5") _
            Or InBuff(intTopSuffix + 2) = Asc("6") _
            Or InBuff(intTopSuffix + 2) = Asc("7") _
            Or InBuff(intTopSuffix + 2) = Asc("8") _
            Or InBuff(intTopSuffix + 2) = Asc("9")) _
            And (InBuff(intTopSuffix + 3) = &HD) _
            And (InBuff(intTopSuffix + 4) = &HA) _
        ) Then
            ' L or B, then 0 or 1, then any digit, then CR LF; for example "B05" CR LF.
            RfOKorNG = RF_VAL_OK
            Return RfOKorNG
        End If

        'ROOPR->温度
        If ((InBuff(intTopSuffix) = Asc("L") Or InBuff(intTopSuffix) = Asc("B")) _
            And (InBuff(intTopSuffix + 1) = Asc("1") _
            Or InBuff(intTopSuffix + 1) = Asc("2")) _
            And (InBuff(intTopSuffix + 2) = Asc("0") _
            Or InBuff(intTopSuffix + 2) = Asc("1") _
            Or InBuff(intTopSuffix + 2) = Asc("2") _
            Or InBuff(intTopSuffix + 2) = Asc("3") _
            Or InBuff(intTopSuffix + 2) = Asc("4") _
            Or InBuff(intTopSuffix + 2) = Asc("5") _
            Or InBuff(intTopSuffix + 2) = Asc("6") _
            Or InBuff(intTopSuffix + 2) = Asc("7") _
            Or InBuff(intTopSuffix + 2) = Asc("8") _
            Or InBuff(intTopSuffix + 2) = Asc("9")) _
            And (InBuff(intTopSuffix + 3) = Asc("A")) _
            And (InBuff(intTopSuffix + 4) = &HD) _
            And (InBuff(intTopSuffix + 5) = &HA) _
        ) Then
            ' Same shape, but with 1 or 2 as the second character and an A before CR LF; for
            ' example "L12A" CR LF.
            RfOKorNG = RF_VAL_OK
            Return RfOKorNG
        End If

        ' The third byte must be F here, so this accepts three characters ending in F followed by
        ' CR LF, such as "OFF" or "12F".
        If ((InBuff(intTopSuffix) = Asc("O") Or InBuff(intTopSuffix) = Asc("0") Or InBuff(intTopSuffix) = Asc("1") Or InBuff(intTopSuffix) = Asc("2") Or InBuff(intTopSuffix) = Asc("3") Or InBuff(intTopSuffix) = Asc("4") Or InBuff(intTopSuffix) = Asc("5")) _
            And (InBuff(intTopSuffix + 1) = Asc("F") _
            Or InBuff(intTopSuffix + 1) = Asc("0") _
            Or InBuff(intTopSuffix + 1) = Asc("1") _
            Or InBuff(intTopSuffix + 1) = Asc("2") _
            Or InBuff(intTopSuffix + 1) = Asc("3") _
            Or InBuff(intTopSuffix + 1) = Asc("4") _
            Or InBuff(intTopSuffix + 1) = Asc("5") _
            Or InBuff(intTopSuffix + 1) = Asc("6") _
            Or InBuff(intTopSuffix + 1) = Asc("7") _
            Or InBuff(intTopSuffix + 1) = Asc("8") _
            Or InBuff(intTopSuffix + 1) = Asc("9")) _
            And (InBuff(intTopSuffix + 2) = Asc("F") _
            And ((InBuff(intTopSuffix + 3) = &HD _
            And InBuff(intTopSuffix + 4) = &HA) _
            Or (InBuff(intTopSuffix + 2) = &HD _
            And InBuff(intTopSuffix + 3) = &HA))) _
        ) Then
            RfOKorNG = RF_VAL_OK
            Return RfOKorNG
        End If

        ' With no inner parentheses, And binds before Or. The tail therefore reads as (third byte
        ' F, then CR, LF) Or (CR at +2, LF at +3). This accepts "OFF" CR LF as well as any
        ' two-character reply such as "35" CR LF.
        If ((InBuff(intTopSuffix) = Asc("O") Or InBuff(intTopSuffix) = Asc("0") Or InBuff(intTopSuffix) = Asc("1") Or InBuff(intTopSuffix) = Asc("2") Or InBuff(intTopSuffix) = Asc("3") Or InBuff(intTopSuffix) = Asc("4") Or InBuff(intTopSuffix) = Asc("5") Or InBuff(intTopSuffix) = Asc("6") Or InBuff(intTopSuffix) = Asc("7") Or InBuff(intTopSuffix) = Asc("8") Or InBuff(intTopSuffix) = Asc("9")) _
            And (InBuff(intTopSuffix + 1) = Asc("F") _
            Or InBuff(intTopSuffix + 1) = Asc("0") _
            Or InBuff(intTopSuffix + 1) = Asc("1") _
            Or InBuff(intTopSuffix + 1) = Asc("2") _
            Or InBuff(intTopSuffix + 1) = Asc("3") _
            Or InBuff(intTopSuffix + 1) = Asc("4") _
            Or InBuff(intTopSuffix + 1) = Asc("5") _
            Or InBuff(intTopSuffix + 1) = Asc("6") _
            Or InBuff(intTopSuffix + 1) = Asc("7") _
            Or InBuff(intTopSuffix + 1) = Asc("8") _
            Or InBuff(intTopSuffix + 1) = Asc("9")) _
            And (InBuff(intTopSuffix + 2) = Asc("F") _
            And InBuff(intTopSuffix + 3) = &HD _
            And InBuff(intTopSuffix + 4) = &HA _
            Or InBuff(intTopSuffix + 2) = &HD _
            And InBuff(intTopSuffix + 3) = &HA) _
        ) Then
            RfOKorNG = RF_VAL_OK
            Return RfOKorNG
        End If

        ' And again binds before Or, so this matches "ON" CR LF or "OFF" CR LF.
        If (InBuff(intTopSuffix) = Asc("O") _
            And InBuff(intTopSuffix + 1) = Asc("N") _
            And InBuff(intTopSuffix + 2) = &HD _
            And InBuff(intTopSuffix + 3) = &HA _
            Or InBuff(intTopSuffix) = Asc("O") _
            And InBuff(intTopSuffix + 1) = Asc("F") _
            And InBuff(intTopSuffix + 2) = Asc("F") _
            And InBuff(intTopSuffix + 3) = &HD _
            And InBuff(intTopSuffix + 4) = &HA _
            ) Then
            RfOKorNG = RF_VAL_OK
            Return RfOKorNG
        End If
        '********************************************************

        '********************************************************
        '//ヴォイスセンス(0)～(9)
        If ((InBuff(intTopSuffix) = Asc("0") _
            Or InBuff(intTopSuffix) = Asc("1") _
            Or InBuff(intTopSuffix) = Asc("2") _
            Or InBuff(intTopSuffix) = Asc("3") _
            Or InBuff(intTopSuffix) = Asc("4") _
            Or InBuff(intTopSuffix) = Asc("5") _
            Or InBuff(intTopSuffix) = Asc("6") _
            Or InBuff(intTopSuffix) = Asc("7") _
            Or InBuff(intTopSuffix) = Asc("8") _
            Or InBuff(intTopSuffix) = Asc("9")) _
            And InBuff(intTopSuffix + 1) = &HD _
            And InBuff(intTopSuffix + 2) = &HA _
        ) Then
            ' One digit then CR LF, for example "7" CR LF.
            RfOKorNG = RF_VAL_OK
            Return RfOKorNG
        End If

        'フィルター(00)	音量(0A)	不感知時間(0A)
        If ((InBuff(intTopSuffix) = Asc("0") _
            Or InBuff(intTopSuffix) = Asc("1") _
            Or InBuff(intTopSuffix) = Asc("2") _
            Or InBuff(intTopSuffix) = Asc("3") _
            Or InBuff(intTopSuffix) = Asc("4") _
            Or InBuff(intTopSuffix) = Asc("5") _
            Or InBuff(intTopSuffix) = Asc("6") _
            Or InBuff(intTopSuffix) = Asc("7") _
            Or InBuff(intTopSuffix) = Asc("8") _
            Or InBuff(intTopSuffix) = Asc("9")) _
            And (InBuff(intTopSuffix + 1) = Asc("0") _
            Or InBuff(intTopSuffix + 1) = Asc("1") _
            Or InBuff(intTopSuffix + 1) = Asc("2") _
            Or InBuff(intTopSuffix + 1) = Asc("3") _
            Or InBuff(intTopSuffix + 1) = Asc("4") _
            Or InBuff(intTopSuffix + 1) = Asc("5") _
            Or InBuff(intTopSuffix + 1) = Asc("6") _
            Or InBuff(intTopSuffix + 1) = Asc("7") _
            Or InBuff(intTopSuffix + 1) = Asc("8") _
            Or InBuff(intTopSuffix + 1) = Asc("9")) _
            And (InBuff(intTopSuffix + 2) = Asc("0") _
            Or InBuff(intTopSuffix + 2) = Asc("1") _
            Or InBuff(intTopSuffix + 2) = Asc("2") _
            Or InBuff(intTopSuffix + 2) = Asc("3") _
            Or InBuff(intTopSuffix + 2) = Asc("4") _
            Or InBuff(intTopSuffix + 2) = Asc("5") _
            Or InBuff(intTopSuffix + 2) = Asc("6") _
            Or InBuff(intTopSuffix + 2) = Asc("7") _
            Or InBuff(intTopSuffix + 2) = Asc("8") _
            Or InBuff(intTopSuffix + 2) = Asc("9")) _
            And InBuff(intTopSuffix + 3) = &HD _
            And InBuff(intTopSuffix + 4) = &HA _
        ) Then
            ' Three digits then CR LF, for example "010" CR LF.
            RfOKorNG = RF_VAL_OK
            Return RfOKorNG
        End If

        ' Six digits then CR LF, for example "000123" CR LF.
        If ((InBuff(intTopSuffix) = Asc("0") _
            Or InBuff(intTopSuffix) = Asc("1") _
            Or InBuff(intTopSuffix) = Asc("2") _
            Or InBuff(intTopSuffix) = Asc("3") _
            Or InBuff(intTopSuffix) = Asc("4") _
            Or InBuff(intTopSuffix) = Asc("5") _
            Or InBuff(intTopSuffix) = Asc("6") _
            Or InBuff(intTopSuffix) = Asc("7") _
            Or InBuff(intTopSuffix) = Asc("8") _
            Or InBuff(intTopSuffix) = Asc("9")) _
            And (InBuff(intTopSuffix + 1) = Asc("0") _
            Or InBuff(intTopSuffix + 1) = Asc("1") _
            Or InBuff(intTopSuffix + 1) = Asc("2") _
            Or InBuff(intTopSuffix + 1) = Asc("3") _
            Or InBuff(intTopSuffix + 1) = Asc("4") _
            Or InBuff(intTopSuffix + 1) = Asc("5") _
            Or InBuff(intTopSuffix + 1) = Asc("6") _
            Or InBuff(intTopSuffix + 1) = Asc("7") _
            Or InBuff(intTopSuffix + 1) = Asc("8") _
            Or InBuff(intTopSuffix + 1) = Asc("9")) _
            And (InBuff(intTopSuffix + 2) = Asc("0") _
            Or InBuff(intTopSuffix + 2) = Asc("1") _
            Or InBuff(intTopSuffix + 2) = Asc("2") _
            Or InBuff(intTopSuffix + 2) = Asc("3") _
            Or InBuff(intTopSuffix + 2) = Asc("4") _
            Or InBuff(intTopSuffix + 2) = Asc("5") _
            Or InBuff(intTopSuffix + 2) = Asc("6") _
            Or InBuff(intTopSuffix + 2) = Asc("7") _
            Or InBuff(intTopSuffix + 2) = Asc("8") _
            Or InBuff(intTopSuffix + 2) = Asc("9")) _
            And (InBuff(intTopSuffix + 3) = Asc("0") _
            Or InBuff(intTopSuffix + 3) = Asc("1") _
            Or InBuff(intTopSuffix + 3) = Asc("2") _
            Or InBuff(intTopSuffix + 3) = Asc("3") _
            Or InBuff(intTopSuffix + 3) = Asc("4") _
            Or InBuff(intTopSuffix + 3) = Asc("5") _
            Or InBuff(intTopSuffix + 3) = Asc("6") _
            Or InBuff(intTopSuffix + 3) = Asc("7") _
            Or InBuff(intTopSuffix + 3) = Asc("8") _
            Or InBuff(intTopSuffix + 3) = Asc("9")) _
            And (InBuff(intTopSuffix + 4) = Asc("0") _
            Or InBuff(intTopSuffix + 4) = Asc("1") _
            Or InBuff(intTopSuffix + 4) = Asc("2") _
            Or InBuff(intTopSuffix + 4) = Asc("3") _
            Or InBuff(intTopSuffix + 4) = Asc("4") _
            Or InBuff(intTopSuffix + 4) = Asc("5") _
            Or InBuff(intTopSuffix + 4) = Asc("6") _
            Or InBuff(intTopSuffix + 4) = Asc("7") _
            Or InBuff(intTopSuffix + 4) = Asc("8") _
            Or InBuff(intTopSuffix + 4) = Asc("9")) _
            And (InBuff(intTopSuffix + 5) = Asc("0") _
            Or InBuff(intTopSuffix + 5) = Asc("1") _
            Or InBuff(intTopSuffix + 5) = Asc("2") _
            Or InBuff(intTopSuffix + 5) = Asc("3") _
            Or InBuff(intTopSuffix + 5) = Asc("4") _
            Or InBuff(intTopSuffix + 5) = Asc("5") _
            Or InBuff(intTopSuffix + 5) = Asc("6") _
            Or InBuff(intTopSuffix + 5) = Asc("7") _
            Or InBuff(intTopSuffix + 5) = Asc("8") _
            Or InBuff(intTopSuffix + 5) = Asc("9")) _
            And InBuff(intTopSuffix + 6) = &HD _
            And InBuff(intTopSuffix + 7) = &HA _
        ) Then
            RfOKorNG = RF_VAL_OK
            Return RfOKorNG
        End If

        ' Anything unmatched is NG, including an all-zero buffer after a timeout.
        RfOKorNG = RF_VAL_NG
    End Function

    '//**********************************************************************************************
    '変換
    Private Sub Asc2Bin(ByRef Uart_Val_Pos As Byte)
        Dim Byte1 As Byte
        Dim cnt As Byte

        ' Converts UartVal(0) through UartVal(Uart_Val_Pos) inclusive, so Uart_Val_Pos + 1 bytes.
        ' A digit stores its value. Any other byte is appended to StrUartVal, and its slot repeats
        ' the last digit value seen, or 0 if none yet. So "4A" gives 4, 4 and "A4" gives 0, 4.
        For cnt = 0 To Uart_Val_Pos
            Dim Byte2 As Byte

            Byte2 = UartVal(cnt)

            '数字 0～9 -> 0～9 数値変換
            If Byte2 >= &H30 And Byte2 < &H3A Then
                Byte1 = Byte2 - &H30
            Else
                'エラー文字の場合、数字として処理しない
                StrUartVal = StrUartVal & Chr(Byte2)
            End If

            'カウント毎に変換した値を格納
            BinUartVal(cnt) = Byte1
        Next

        ' Sleep(0) only yields the rest of this thread's time slice.
        Thread.Sleep(0) '遅延処理

    End Sub

    '//　関数[■UARTコマンド生成(装置版)]

    '	機能	:引数からUARTコマンドを生成する


    Private Sub WRITE_SW_Click(sender As System.Object, e As System.EventArgs)
        Dim value As Short

        ' Rescans ports if the startup scan found none. It then disables the tabs, menu and port
        ' list so no other action can start during the serial exchange. They are re-enabled after
        ' the result message on both paths.
        If COM_GET_RETRY = True Then init_com_index()
        TabControl1.Enabled = False
        MenuStrip1.Enabled = False
        COM_Set.Enabled = False

        ' WriteRoutine talks to the device only when SoundVerCheck equals SOUND_SEL; otherwise it
        ' returns OK without any exchange.
        value = WriteRoutine()

        If value = RF_VAL_OK Then
            MessageBox.Show("書き込み成功", "OK", MessageBoxButtons.OK)
        Else
            MessageBox.Show("書き込み失敗", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        TabControl1.Enabled = True
        MenuStrip1.Enabled = True
        COM_Set.Enabled = True
    End Sub

    ''' <summary>
    ''' Opens the port and, when SoundVerCheck equals SOUND_SEL, sends AL~WHO through SetRfUnitCmd
    ''' and appends the model characters to SoundSetModel. It returns RF_VAL_OK, or RF_VAL_NG on a
    ''' failed answer or a runtime error. The port is closed on every way out.
    ''' </summary>
    Private Function WriteRoutine() As Short
        Dim InByte As Byte
        Dim value As Short
        Dim RfUnitCmd1 As String
        SetBaudRat(115200)
        OutBuffStr = ""
        '//**************
        On Error GoTo WRITE_NG
        '** ＣＯＭオープン **
        OpenPort()

        If Me.SoundVerCheck <> SOUND_SEL Then
        Else
            'AL~WHO
            RfUnitCmd1 = Uart_SetItem(0, UART_WRITE)
            value = SetRfUnitCmd(RfUnitCmd1, True)
            If value <> RF_VAL_OK Then GoTo WRITE_NG
            ' UARTにて 得られた値を 文字列へ 格納（返値は定数）
            For InByte = 9 To 18
                ' These are the ten model characters at the answer offset. SoundSetModel is
                ' appended to here and is not cleared in this routine.
                SoundSetModel = SoundSetModel & Chr(InBuff(InByte))
            Next
        End If
        WriteRoutine = RF_VAL_OK
        GoTo FUNC_EXIT
WRITE_NG:
        WriteRoutine = RF_VAL_NG
FUNC_EXIT:
        'Comを解放します。
        ClosePort()
    End Function

    ''' <summary>
    ''' Maps an item number to its command text. Direction UART_WRITE has only item 0; any other
    ''' direction uses the read table, which includes 0x64 and 0x65. An unmapped number gives an
    ''' empty string. The arguments are also saved in Uart_Items and Uart_WriteRead, with the item
    ''' number narrowed to a Byte.
    ''' </summary>
    Private Function Uart_SetItem(ByRef UartItems As Short, ByRef WriteRead As Short) As String
        Dim UartVal As String = ""
        UartVal = ""
        If WriteRead = UART_WRITE Then
            Select Case UartItems
                Case 0
                    UartVal = "AL~WHO"
            End Select
        Else '   (UART_READ) 
            Select Case UartItems
                Case 0
                    UartVal = "AL~SETREAD_CH"
                Case 1
                    UartVal = "AL~SETREAD_CHA"
                Case 2
                    UartVal = "AL~SETREAD_GR"
                Case 3
                    UartVal = "AL~SETREAD_INDNUM" '//★★★★★★★ 名称なし
                Case 4
                    UartVal = "AL~SETREAD_COMP"
                Case 5
                    UartVal = "AL~SETREAD_TXCOUNT"
                Case 6
                    UartVal = "AL~SETREAD_SOUNDVOL"
                Case 7
                    UartVal = "AL~SETREAD_MG"
                Case 8
                    UartVal = "AL~SETREAD_VOXSENS"
                Case 9
                    UartVal = "AL~SETREAD_TEMP"
                Case 10
                    UartVal = "AL~SETREAD_TEMPUPLOW"
                Case 11
                    UartVal = "AL~SETREAD_VIB"
                Case 12
                    UartVal = "AL~SETREAD_VOXLOWTM"
                Case 13
                    UartVal = "AL~SETREAD_TEMPLOWTM"
                Case 14
                    UartVal = "AL~SETREAD_TONEMGN"
                Case &H64
                    UartVal = "AL~ROOPR_TEMP"
                Case &H65
                    UartVal = "AL~VER"
            End Select
        End If

        'Function名に代入
        Uart_SetItem = UartVal
        'UART コマンド用 アイテム番号への変換 ******************************************
        Uart_Items = UartItems
        Uart_WriteRead = WriteRead
    End Function

    ''' <summary>
    ''' Disabling the timer is what ends the current wait loop in SendAscData or SendBinData.
    ''' Timer2's handler does the same for Timer2.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
    End Sub

    Private Sub Timer2_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
    End Sub

    ''' <summary>
    ''' A click on any menu item starts the file dialog sequence.
    ''' </summary>
    Private Sub MenuStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip1.ItemClicked
        Call Sound_File_Open()
    End Sub

    Private Sub Sound_File_Open()

        ' Asks for up to three files in turn, starting from slot FileStoreCount when earlier drops
        ' filled some slots, then parses each chosen file into the image. Cancelling the first
        ' dialog abandons the load. Cancelling a later dialog loads the files chosen so far. Any
        ' parse failure resets all loaded sounds, not only the failing file.
        Dim ByteData As Short
        Dim icou As Integer
        Dim FrameCount As Integer
        Dim FileCont As Integer
        Dim OpenFileName() As String
        Dim SoundLength As Integer
        Dim strLine As String
        Dim FileopenDlg As OpenFileDialog = New OpenFileDialog()
        Dim strReadTitle As String
        Dim alycount As Integer
        ReDim OpenFileName(SOUND_CMB_LIMIT_NUMBER - 1)

        On Error GoTo ErrorTrapped  ''エラートラップ

        icou = 0
        Do
            ' Applies only at the start: a nonzero FileStoreCount means earlier loads filled the
            ' slots before it, so the dialogs continue at the next empty box.
            If FileStoreCount <> 0 And icou = 0 Then
                icou = FileStoreCount
            End If
            With FileopenDlg
                .RestoreDirectory = True
                .Filter = "音声ファイル (*.txt)|*.txt|全てのファイル (*.*)|*.*"
                ' Gives this slot's box a single border while its dialog is open, and returns the
                ' previous box to 3D.
                Call TextBox_Frame_border(icou)
                .ShowDialog()
                'ファイル名が入力されてなければ戻る
                If Len(.FileName) = 0 And icou = 0 Then
                    Call TextBox_Frame_border_init()
                    Exit Sub
                End If

                If .FileName <> "" Then

                    ' Choosing a new first file while a first file is already shown discards all
                    ' loaded sounds before anything new is stored.
                    If txtSound001.Text <> "" And icou = 0 Then
                        '初期化
                        Call SoundFileAll_Init()
                    End If
                    OpenFileName(icou) = .FileName
                    '組み合わせファイル名
                    strCmbFileName(icou) = Path.GetFileNameWithoutExtension(OpenFileName(icou))
                    ' Cleared so the next dialog round does not read this name as a fresh choice.
                    .FileName = ""
                Else
                    Exit Do
                End If

                '//テキスト変換
                If Not (DragDropEnb) Or FileStoreCount <> 0 Then
                    FileStateText = True
                    Call setSoundText(icou + 1, strCmbFileName(icou))
                End If

            End With
            icou = icou + 1
        Loop Until icou >= SOUND_CMB_LIMIT_NUMBER


        ' From here, a runtime error discards what was loaded as a bad file does, then closes file
        ' numbers 1 to 3 and restores the cursor.
        On Error GoTo READ_DATA_ERR  ''エラートラップ
        '//１つ目のデータは最初にチェックかけるように
        FrameCount = 0
        ' Second pass: parses each stored name in slot order from the same start slot. A blank
        ' name ends the load, and for slot 1 or 2 it lets that box accept drops.
        Do
            '//オープンファイルダイアログ処理
            If FileStoreCount <> 0 And FrameCount = 0 Then
                FrameCount = FileStoreCount
            End If
            If OpenFileName(FrameCount) = "" Then
                '//ファイル充填されていないときは、処理終了（取り込んだ音声ファイル数）
                If FrameCount = 1 Then
                    txtSound002.AllowDrop = True
                ElseIf FrameCount = 2 Then
                    txtSound003.AllowDrop = True
                End If
                Exit Do
            End If

            ' FreeFile gives an unused file number. The file stays open until the FileClose after
            ' its last line, or until an error label closes it.
            FileCont = FreeFile()
            FileOpen(FileCont, OpenFileName(FrameCount), OpenMode.Input)
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            strReadTitle = System.IO.Path.GetExtension(OpenFileName(FrameCount))
            ' The extension must be exactly ".txt". The comparison is case-sensitive, so ".TXT"
            ' goes to the format error.
            If (strReadTitle = ".txt") Then
                strLine = ""
                Do While Not EOF(FileCont)
                    strReadTitle = LineInput(FileCont)
                    ' The first line must be the section header: "Al_Voice_Section_" at columns
                    ' 1-17, the 13-character size field at 18-30, and "MN_" starting at column 32.
                    ' The ten characters from column 32 are kept as SoundModel. SoundCombFile is
                    ' set before SetSoundSection so that the combined layout applies.
                    If alycount = 0 Then
                        If (Strings.Left(strReadTitle, 17) = "Al_Voice_Section_" And Mid(strReadTitle, 32, 3) = "MN_") Then
                            SoundCombFile = True
                            SoundModel = Mid(strReadTitle, 32, 10)  '最終位置
                            strLine = Mid(strReadTitle, 18, 13)         '開始位置
                            ByteData = SetSoundSection(strLine)
                            If ByteData = 0 Then
                                GoTo READ_OVER_SIZE
                            End If
                        Else
                            SoundCombFile = False
                            GoTo READ_DATA_ERR  ''エラートラップ
                        End If
                    Else
                        ' The second line may be a title header, whose 18th character becomes the
                        ' title passed to SetSoundWtData. Without that header, strLine still holds
                        ' the 13-character size field, and that field becomes the title.
                        If (Strings.Left(strReadTitle, 17) = "AlOne_Voice_Data_" And alycount = 1) Then
                            strLine = Mid(strReadTitle, 18, 1)         '開始位置
                        Else
                            ' Every other line is appended as data at SoundLength, which then
                            ' grows by the number of bytes the line held.
                            ByteData = SetSoundRdData(strReadTitle, SoundLength)
                            If ByteData = 0 Then
                                GoTo READ_DATA_ERR  ''エラートラップ
                            End If
                            SoundLength = SoundLength + ByteData
                        End If
                    End If
                    alycount = alycount + 1
                    If intErrCode <> 0 Then
                        GoTo READ_DATA_ERR  ''エラートラップ
                    End If
                Loop
                ' Marks the files as coming from the dialog, which blocks later drops on the first
                ' box.
                OpenFileDialogEnb = True
                DragDropEnb = False

                '//個数
                ByteData = SetSoundWtData(strLine, SoundLength)
                ' SetSoundWtData fails when more files arrive than the header's count allows or
                ' the data does not fit. SoundLength and alycount are then reset, so each file is
                ' staged in SoundReadData from offset 0.
                If ByteData = 0 Then
                    GoTo READ_OVER_SIZE
                End If
                SoundLength = 0
                alycount = 0
            Else
                GoTo READ_DATA_ERR  ''エラートラップ
            End If
            FileClose(FileCont)
            FrameCount = FrameCount + 1
        Loop Until FrameCount >= SOUND_CMB_LIMIT_NUMBER
        ' Runs only after all files are read: setSoundCode combines the header sizes with the
        ' summed record checksums, and the memory bar shows bytes used against data capacity.
        Call setSoundCode()
        Call ProgMemoryBerState(SoundSetSize)
        FileClose(FileCont)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Exit Sub
' Errors during the dialog phase land here. Nothing has been parsed yet, so only the borders are
' reset.
ErrorTrapped:
        FileClose(FileCont)
        Call TextBox_Frame_border_init()
        Exit Sub
' Size failures, from the header checks or from SetSoundWtData, clear all loaded sounds and both
' counter displays.
READ_OVER_SIZE:
        FileClose(FileCont)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Call SoundFileAll_Init()
        Call ProgMemoryBerState_Init()
        Call TextBox_Frame_border_init()
        MessageBox.Show("ファイルサイズがオーバーしています。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Sub
' SoundCombFile is False when the first line wasn't a section header, which picks the
' message. With no Exit, this falls through to ErrorTrapped1.
READ_DATA_ERR:
        FileClose(FileCont)
        Call SoundFileAll_Init()
        Call ProgMemoryBerState_Init()
        Call TextBox_Frame_border_init()
        If SoundCombFile = False Then
            MessageBox.Show("ファイル型式が間違っています。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("ファイルサイズがオーバーしています。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
ErrorTrapped1:
        ' Closes file numbers 1 to 3 in case an error left any of them open.
        FileClose(1)
        FileClose(2)
        FileClose(3)
        Call TextBox_Frame_border_init()
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns the loader to its empty state: it clears names, sizes, counters, sums and flags,
    ''' lets only the first box accept drops, and refills the record and sound arrays with zeros.
    ''' SoundCombFile, SoundSetModel and SoundSetCode are left unchanged. The error paths rely on
    ''' SoundCombFile surviving this call to choose their message.
    ''' </summary>
    Private Sub SoundFileAll_Init()
        'TextBox
        txtSound001.Text = ""
        txtSound002.Text = ""
        txtSound003.Text = ""

        'Class
        SoundModel = ""
        SoundNumber = 0
        SoundAllSize = 0
        SoundStateSize = 0
        SoundFlashSize = 0
        SoundSetNumber = 0
        SoundSetSize = 0

        SoundSetSum = 0
        SoundStateSum = 0

        '//フラグ
        FileStoreCount = 0
        SoundSectionFlg = False
        OpenFileDialogEnb = False
        DragDropEnb = False
        ' Drops must go in order: the second and third boxes accept drops only after the previous
        ' slot has loaded.
        txtSound001.AllowDrop = True
        txtSound002.AllowDrop = False
        txtSound003.AllowDrop = False

        '//索引変数-ファイル名
        strCmbFileName = Enumerable.Repeat(Of String)("", SOUND_CMB_LIMIT_NUMBER).ToArray

        '//管理用配列変数(parr)
        SoundReadState = Enumerable.Repeat(Of Byte)(0, SOUND_STATE_BIT).ToArray
        '// 索引変数-音声付随情報
        ReDim SoundFileState(SOUND_NUMBER - 1, SOUND_STATE_BIT - 1)

        '//索引変数-組み合わせ音声
        SoundWriteData = Enumerable.Repeat(Of Byte)(0, SOUND_MAX_SIZE).ToArray
        ' Zeroing SoundWriteData matters because SoundWrite sends the information area in whole
        ' 256-byte chunks. Bytes after the records are sent exactly as they stand in this array.
        SoundReadData = Enumerable.Repeat(Of Byte)(0, SOUND_MAX_SIZE).ToArray
    End Sub

    '書き込み状態 初期化
    Private Sub ProgMemoryBerState_Init()
        ProgMemoryBar.Maximum = 0
        ProgMemoryBar.Value = 0
        txtMemoryPer.Text = "0"
        txtMemoryNow.Text = "0"
        txtMemoryMax.Text = "0"
        txtWritePer.Text = "0"
        txtWriteNow.Text = "0"
        txtWriteMax.Text = "0"
    End Sub

    '-----------------------------------------------------------------------------------------------------
    'TextBox Frame Border
    '-----------------------------------------------------------------------------------------------------
    Private Sub TextBox_Frame_border(ByVal FrameSel As Byte)

        ' Slot 0 highlights the first box; slots 1 and 2 also return the previous box to 3D. Any
        ' other value changes nothing.
        Select Case FrameSel
            Case &H0
                txtSound001.BorderStyle = BorderStyle.FixedSingle
            Case &H1
                txtSound002.BorderStyle = BorderStyle.FixedSingle
                txtSound001.BorderStyle = BorderStyle.Fixed3D
            Case &H2
                txtSound003.BorderStyle = BorderStyle.FixedSingle
                txtSound002.BorderStyle = BorderStyle.Fixed3D
        End Select
    End Sub

    '-----------------------------------------------------------------------------------------------------
    'TextBox Frame Border
    '-----------------------------------------------------------------------------------------------------
    Private Sub TextBox_Frame_border_init()
        txtSound001.BorderStyle = BorderStyle.Fixed3D
        txtSound002.BorderStyle = BorderStyle.Fixed3D
        txtSound003.BorderStyle = BorderStyle.Fixed3D
    End Sub

    ''' <summary>
    ''' Validates the 13-character size field of a section header. Only when every check passes does
    ''' it store the count, total, information-area and data sizes and set SoundSectionFlg. It
    ''' returns 1 on success and 0 on failure, leaving the stored sizes untouched on failure.
    ''' </summary>
    Private Function SetSoundSection(ByVal strLine As String) As Short
        Dim SetSound As Integer                 '個数
        Dim SoundSize As Integer               '全体サイズ
        Dim FlashSize As Integer               'データサイズ
        Dim StateSize As Integer               '付与情報サイズ


        ' For combined files the layout is six hex digits of total size, one of sound count and
        ' six of data size. "3101001310000" gives total 0x310100, one sound and data 0x310000. Val
        ' stops at the first non-hex character and yields 0 when there is none, which the range
        ' checks reject.
        '全体サイズ
        SoundSize = CInt(Val("&H" & Mid(strLine, 1, 6)))
        ' Non-combined headers use a two-digit count (1 to 200), and the data size starts one
        ' column later. Both loaders in this form set SoundCombFile first, so they take the Else
        ' layout.
        If SoundCombFile = False Then
            '個数
            SetSound = CInt(Val("&H" & Mid(strLine, 7, 2)))
            'データサイズ
            FlashSize = CInt(Val("&H" & Mid(strLine, 9, 6)))
            If SetSound > SOUND_MAX_NUMBER Or SetSound <= 0 Then
                GoTo ErrorTrapped
            End If
        Else
            'シフト分ずらしている
            '個数
            SetSound = CInt(Val("&H" & Mid(strLine, 7, 1)))
            'データサイズ
            FlashSize = CInt(Val("&H" & Mid(strLine, 8, 6)))
            If SetSound > 3 Or SetSound <= 0 Then
                GoTo ErrorTrapped
            End If

        End If
        '付与情報サイズ
        StateSize = SoundSize - FlashSize
        '整合判断
        If StateSize < SetSound * SOUND_STATE_BIT Or _
            StateSize Mod SOUND_NUMBER <> 0 Then
            ' The information area must hold 24 bytes per sound and be a whole number of 256-byte
            ' chunks. For total 0x310100 and data 0x310000 it is 0x100: at least 1 × 24, and 0x100
            ' mod 256 = 0, so it passes. Data of 0x3100F0 would leave 0x110, and 0x110 mod 256 =
            ' 16, so it fails.
            GoTo ErrorTrapped
        End If
        'サイズ判断
        If SoundSize > SOUND_MAX_SIZE Or SoundSize <= 0 Then
            ' Both sizes must fit the 16 MB arrays. A size of 0, such as Val gives for unreadable
            ' digits, is also refused.
            GoTo ErrorTrapped
        End If
        'データサイズ
        If FlashSize > SOUND_MAX_SIZE Or FlashSize <= 0 Then
            GoTo ErrorTrapped
        End If
        '音声個数
        SoundNumber = SetSound
        '全体サイズ
        SoundAllSize = SoundSize
        '付与情報サイズ
        SoundStateSize = StateSize
        'データサイズ
        SoundFlashSize = FlashSize
        ' Set only on success. SoundWrite and SoundCheckSum refuse to run without it, and
        ' SoundErase uses it to choose its progress scale.
        SoundSectionFlg = True
        SetSoundSection = 1
        Exit Function
ErrorTrapped:
        SetSoundSection = 0
    End Function

    ''' <summary>
    ''' Parses one data line of "0xHH," entries into SoundReadData from index intCnt and returns the
    ''' number of bytes. It returns 0 when the line is under five characters, would reach
    ''' SoundFlashSize, or has an entry without "0x" or the trailing comma. Length \ 5 gives the
    ''' entry count, so leftover characters are ignored: "0x1A,0x2B" (9 characters) yields one byte,
    ''' 0x1A.
    ''' </summary>
    Private Function SetSoundRdData(ByVal strLine As String, ByVal intCnt As Integer) As Short
        Dim nCount As Short
        Dim isCount As Short
        Dim nCode As Short
        Dim SetData As Short
        Dim sk As String
        intErrCode = 0
        nCount = strLine.Length
        nCount = nCount \ 5
        ' nCount <= 0 already implies nCount < 9, so this rejects only lines with fewer than five
        ' characters.
        If nCount <= 0 And nCount < 9 Then
            GoTo ErrorTrapped
        End If
        ' The test uses >=, so a line whose last byte would land at index SoundFlashSize - 1 is
        ' refused as well.
        If (intCnt + nCount) >= SoundFlashSize Then
            GoTo ErrorTrapped
        End If
        For isCount = 0 To nCount - 1
            ' Entries start at 1-based positions 1, 6, 11 and so on. In "0x1A,0xFF," the second
            ' entry's digits are Mid(strLine, 8, 2) = "FF".
            nCode = isCount * 5 + 1
            '0x確認
            If Mid(strLine, nCode, 2) <> "0x" Or _
                Mid(strLine, nCode + 4, 1) <> "," Then
                GoTo ErrorTrapped
            End If
            sk = Mid(strLine, nCode + 2, 2)
            SetData = Val("&H" & sk)
            'Asciiコート0x00～0xFF
            If SetData < 0 Or _
               SetData > 255 Then
                GoTo ErrorTrapped
            End If

            ' intCnt is the number of bytes from earlier lines of the same file, so each line
            ' continues where the previous one ended.
            SoundReadData(intCnt + isCount) = SetData
        Next isCount
        SetSoundRdData = nCount
        Exit Function
ErrorTrapped:
        '文字化けエラートラップ
        SetSoundRdData = 0
    End Function

    ''' <summary>
    ''' Appends one loaded file to the image and builds its record. It returns 0 when the header's
    ''' sound count is already reached or the new bytes would exceed the data capacity,
    ''' SoundFlashSize - 0x300000. On success it advances SoundSetNumber and SoundSetSize, adds to
    ''' SoundSetSum and SoundStateSum, and stores the record both after the data area in
    ''' SoundWriteData and in SoundFileState.
    ''' </summary>
    Private Function SetSoundWtData(ByVal RdTitle As String, ByVal RdSize As Integer) As Short
        Dim iCount As Integer
        Dim sk As Integer
        Dim iSize As Short
        Dim StateSum As Integer
        Dim SoundSum As Long
        If SoundSetNumber < SoundNumber Then
            SoundSetNumber = SoundSetNumber + 1
        Else
            GoTo ErrorTrapped
        End If
        'サイズオーバー
        If SoundSetSize + RdSize > SoundFlashSize - SOUND_CMB_SIZE Then
            ' Capacity is measured in device addresses: data goes to 0x300000 plus its offset and
            ' must end before SoundFlashSize, where the records go. With SoundFlashSize 0x310000
            ' there are 0x10000 bytes. If 0xF000 are already stored, 0x1001 new bytes make 0x10001
            ' and fail.
            GoTo ErrorTrapped
        End If
        '合計
        SoundSum = 0
        '音声データコピー
        For iCount = 0 To RdSize - 1
            'ファイルデータ格納
            SoundWriteData(SoundSetSize + iCount) = SoundReadData(iCount)
            '合計加算
            SoundSum = SoundSum + SoundReadData(iCount)
        Next iCount
        SoundSetSize = SoundSetSize + RdSize

        '//Sect_CmbSnd用（組み合わせ音声用）
        If SoundCombFile = False Then
            SoundReadState(&H0) = SoundSetNumber
        Else
            ' Combined files number their records from 203: the first sound's byte 0 is 1 + 202.
            SoundReadState(&H0) = SoundSetNumber + 202
        End If

        '書き込み設定(組み合わせ音声用)
        '開始アドレス
        SoundReadState(&H1) = ((SOUND_CMB_SIZE + (SoundSetSize - RdSize)) >> 16) And &HFF
        ' The start address is this sound's device address in big-endian, computed as SoundSetSize
        ' - RdSize now that SoundSetSize has moved past it. A second sound after 0x1000 bytes
        ' gives 0x301000, stored as 0x30, 0x10, 0x00.
        SoundReadState(&H2) = ((SOUND_CMB_SIZE + (SoundSetSize - RdSize)) >> 8) And &HFF
        SoundReadState(&H3) = ((SOUND_CMB_SIZE + (SoundSetSize - RdSize))) And &HFF

        '音声データサイズ
        SoundReadState(&H4) = (RdSize >> 16) And &HFF
        ' The size takes three big-endian bytes, so sizes up to 0xFFFFFF can be stored.
        SoundReadState(&H5) = (RdSize >> 8) And &HFF
        SoundReadState(&H6) = (RdSize) And &HFF

        '書き込み音声用タイトル
        iSize = RdTitle.Length
        ' The ten title bytes 0x07-0x10 are zeroed first, and the title's characters are then
        ' written from 0x07. Characters past the tenth land at 0x11 onward, which the sum, 0xFF
        ' and checksum writes below replace.
        For sk = &H7 To &H10
            SoundReadState(sk) = &H0
        Next sk
        If iSize > 0 Then
            For sk = 1 To iSize
                SoundReadState(&H7 + sk - 1) = Asc(Mid(RdTitle, sk, 1)) And &HFF
            Next sk
        End If

        '合計
        SoundReadState(&H11) = (SoundSum >> 24) And &HFF&
        ' Byte sum of this sound's data, big-endian in four bytes. &HFF& makes the mask a Long to
        ' match SoundSum.
        SoundReadState(&H12) = (SoundSum >> 16) And &HFF&
        SoundReadState(&H13) = (SoundSum >> 8) And &HFF&
        SoundReadState(&H14) = (SoundSum) And &HFF&

        '不感知時間
        SoundReadState(&H15) = &HFF

        'チェックサム
        StateSum = 0
        ' The checksum is the plain sum of bytes 0x00-0x15, kept as 16 bits: a total of 0x0345 is
        ' stored as 0x03, 0x45.
        For sk = 0 To &H15
            StateSum = StateSum + SoundReadState(sk)
        Next sk
        SoundReadState(&H16) = (StateSum >> 8) And &HFF
        SoundReadState(&H17) = (StateSum) And &HFF

        '個数のコピー
        For sk = 0 To &H17
            ' Record n (1-based) goes at SoundFlashSize + (n - 1) × 24. That is the start of the
            ' information area, which SoundWrite sends to device address SoundFlashSize.
            SoundWriteData(SoundFlashSize + (SoundSetNumber - 1) * SOUND_STATE_BIT + sk) = SoundReadState(sk)
        Next sk

        '合計 0～255
        iCount = 0
        iCount = iCount + SoundReadState(&H11)
        iCount = iCount * SOUND_NUMBER + SoundReadState(&H12)
        iCount = iCount * SOUND_NUMBER + SoundReadState(&H13)
        iCount = iCount * SOUND_NUMBER + SoundReadState(&H14)
        SoundSetSum = SoundSetSum + SoundSum

        '付与情報
        iCount = 0
        ' The record checksum is rebuilt in base 256 from bytes 0x16 and 0x17 and added to
        ' SoundStateSum, which setSoundCode uses.
        iCount = iCount + SoundReadState(&H16)
        iCount = iCount * SOUND_NUMBER + SoundReadState(&H17)
        SoundStateSum = SoundStateSum + iCount

        ' Shows the name and advances FileStoreCount, except during a drag-drop load, whose
        ' handler has already done both.
        If DragDropEnb = False Or (FileStoreCount <> 0 And OpenFileDialogEnb = True) Then
            FileStateText = False
            Call setSoundText(SoundSetNumber, strCmbFileName(SoundSetNumber - 1))
        End If

        For sk = 0 To &H17
            SoundFileState(SoundSetNumber - 1, sk) = SoundReadState(sk)
        Next sk

        SetSoundWtData = 1
        Exit Function
ErrorTrapped:
        SetSoundWtData = 0
    End Function

    ''' <summary>
    ''' Writes the name to box txtNmber (1 to 3); any other number changes nothing. With
    ''' FileStateText False it also sets FileStoreCount to the next empty slot, wrapping to 0 after
    ''' the third box.
    ''' </summary>
    Private Sub setSoundText(ByVal txtNmber As Short, ByVal txtName As String)
        Dim lebl As Short

        lebl = txtNmber - 1
        Select Case lebl
            Case 0
                txtSound001.Text = txtName
                If FileStateText = False Then
                    FileStoreCount = 1
                End If
            Case 1
                txtSound002.Text = txtName
                If FileStateText = False Then
                    FileStoreCount = 2
                End If
            Case 2
                txtSound003.Text = txtName
                If FileStateText = False Then
                    FileStoreCount = 0
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Shows bytes used against the data capacity SoundFlashSize - 0x300000, as a bar, a floored
    ''' percentage and hex counts. For example, 0x8000 used of 0x10000 shows 50, "8000" and "10000".
    ''' </summary>
    Private Sub ProgMemoryBerState(ByVal NowValue As Integer)
        ProgMemoryBar.Maximum = SoundFlashSize - SOUND_CMB_SIZE
        ProgMemoryBar.Value = NowValue
        If NowValue = 0 Then
            txtMemoryPer.Text = "0"
        Else
            txtMemoryPer.Text = Math.Floor((NowValue / (SoundFlashSize - SOUND_CMB_SIZE)) * 100)
        End If
        txtMemoryNow.Text = Hex(NowValue)
        txtMemoryMax.Text = Hex(SoundFlashSize - SOUND_CMB_SIZE)
    End Sub



    ''' <summary>
    ''' Packs the loaded set into one Long. It takes the data size in 64 KB units times 0x100, adds
    ''' the sound count, multiplies by 0x40000, then adds SoundStateSum mod 0x40000. Data size
    ''' 0x310000 with one sound gives 0x3101, times 0x40000 = 0xC4040000, before the checksum part
    ''' is added. Using Long keeps the multiplication from overflowing.
    ''' </summary>
    Private Sub setSoundCode()
        SoundSetCode = 0

        '合計相当になっているため codeに変換
        SoundSetCode = SoundSetCode + SoundFlashSize
        SoundSetCode = ((SoundSetCode \ &H10000) * &H100) + SoundNumber
        SoundSetCode = SoundSetCode * &H40000
        '付与情報　×256したサム文だけ
        SoundSetCode = SoundSetCode + (SoundStateSum Mod &H40000)

    End Sub

    ''' <summary>
    ''' Returns 0 when at least one sound is stored and both counts are within the header's limits,
    ''' otherwise 1. cmdWriteSound_Click compares the result with RF_VAL_OK.
    ''' </summary>
    Private Function SoundSizeCheck() As Short
        If (SoundSetSize < 1) Or (SoundSetSize > SoundFlashSize) _
            Or (SoundSetNumber < 1) Or (SoundSetNumber > SoundNumber) Then
            GoTo Sect_rf_Unit_off
        End If
        SoundSizeCheck = 0
        Exit Function
Sect_rf_Unit_off:
        SoundSizeCheck = 1
    End Function
    ''' <summary>
    ''' Sets SoundVerCheck to SOUND_SEL so that WriteRoutine really sends AL~WHO, and clears it on
    ''' both paths because the failure label falls through to the reset. Returns 0 only when
    ''' WriteRoutine returned RF_VAL_OK, otherwise 1.
    ''' </summary>
    Private Function SoundModelCheck() As Short
        '機種名確認
        SoundVerCheck = SOUND_SEL
        Select Case CStr(WriteRoutine())
            Case "0"
                SoundModelCheck = 0
            Case Else
                GoTo Sect_rf_Unit_off
        End Select
        GoTo Sect_rf_Unit_no
Sect_rf_Unit_off:
        SoundModelCheck = 1
Sect_rf_Unit_no:
        SoundVerCheck = 0
    End Function

    ''' <summary>
    ''' Connects with AL~SDCONNECT, which must answer CT within 1 second, then sends
    ''' AL~SDCMB_BLOCK_ERASE and allows up to 60 seconds for OK. The write bar moves from 0 to half
    ''' to full. Returns RF_VAL_OK, or RF_VAL_NG on any failed answer or runtime error, and the port
    ''' is closed on both paths.
    ''' </summary>
    Private Function SoundErase() As Short
        Dim InByteData As Integer
        Dim RfUnitCmd As Short
        Dim OutByteData As Short
        Dim StateByte As Short
        Dim ProgVal As Integer
        Dim ProgWrite As Integer
        Dim ProgErm As Boolean
        SetBaudRat(115200)
        OutBuffStr = ""
        On Error GoTo SoundErase_NG
        '** ＣＯＭオープン **
        OpenPort()
        ' Without a loaded section the bar uses a fixed scale of 100 with 50 as its midpoint; with
        ' a section it counts against SoundFlashSize.
        If SoundSectionFlg = False Then
            ProgWrite = 100
            ProgVal = 50
            ProgErm = True
        Else
            ProgWrite = SoundFlashSize
            ProgVal = SoundFlashSize \ 2
        End If
        Call ProgWriteBerState(0, ProgWrite)
        ' The answer is read after the first 13 bytes, the 12-character command plus CR; 17 leaves
        ' room for two letters plus CR LF.
        OutByteData = 13
        StateByte = 17
        'UART チップカード読込 ******************************************
        OutBuffStr = "AL~SDCONNECT" & Chr(&HD)
        InByteData = SendAscData(OutByteData, StateByte, 1)
        If InByteData >= StateByte Then
            RfUnitCmd = RfOKorNG(OutByteData)
            If RfUnitCmd <> RF_VAL_CT Then GoTo SoundErase_NG
        Else
            GoTo SoundErase_NG
        End If

        'SDCMB_BLOCK_ERASE
        Call ProgWriteBerState(ProgVal, ProgWrite)
        ' Same rule: 20 characters plus CR puts the answer at offset 21, and 25 bytes are needed
        ' for the 4-byte answer.
        OutByteData = 21
        StateByte = 25
        'UART AL~SDCMB_BLOCK_ERASE ******************************************
        OutBuffStr = "AL~SDCMB_BLOCK_ERASE" & Chr(&HD)
        InByteData = SendAscData(OutByteData, StateByte, 60)
        If InByteData >= StateByte Then
            RfUnitCmd = RfOKorNG(OutByteData)
            If RfUnitCmd = RF_VAL_OK Then
                Call ProgWriteBerState(ProgWrite, ProgWrite)
                SoundErase = RfUnitCmd
            Else
                GoTo SoundErase_NG
            End If
        Else
            GoTo SoundErase_NG
        End If

        GoTo Sound_Erase_EXIT

SoundErase_NG:
        SoundErase = RF_VAL_NG

Sound_Erase_EXIT:
        ClosePort()

    End Function


    ''' <summary>
    ''' Sets the write bar and its percent and hex boxes. A zero value or zero maximum shows 0 %
    ''' without dividing. For example, 0x200 of 0x250 shows 86, the floor of 86.48.
    ''' </summary>
    Private Sub ProgWriteBerState(ByVal NowValue As Integer, ByVal MaxValue As Integer)
        ProgWriteBar.Maximum = MaxValue
        ProgWriteBar.Value = NowValue
        If NowValue = 0 Or MaxValue = 0 Then
            txtWritePer.Text = "0"
        Else
            txtWritePer.Text = Math.Floor((NowValue / MaxValue) * 100)
        End If
        txtWriteNow.Text = Hex(NowValue)
        txtWriteMax.Text = Hex(MaxValue)

    End Sub

    ''' <summary>
    ''' Sends the loaded image in three phases, retrying each packet up to 10 times: SDW packets
    ''' with sound data to addresses 0x300000 plus offset, SDW packets with the information area,
    ''' then one SDE packet. Data packets must be answered PG; AL~SDWRITE and SDE must be answered
    ''' OK. Returns 0 on success, 1 on a protocol failure or missing section, 8 after a runtime
    ''' error. StartAddress skips data already sent, and a nonzero FractionSize sets the first
    ''' packet's size.
    ''' </summary>
    Private Function SoundWrite(ByVal StartAddress As Integer, ByVal FractionSize As Integer) As Short
        Dim InByteData As Integer
        Dim OutByteData As Short
        Dim StateByte As Short
        Dim OutSizeData As Integer
        Dim OutSumData As Integer
        Dim OutRepeat As Short
        Dim SndStartAddress As Integer
        Dim SndEndAddress As Integer
        Dim WriteSize As Integer
        Dim NumAdd As Integer
        Dim upAdd As Integer
        Dim RfUnitCmd As Short
        Dim sk As Short

        SetBaudRat(115200)
        OutBuffStr = ""                     'バッファ・準備
        ' Runtime errors, such as a port that cannot open, end at SoundWrite_NG1 and return 8
        ' instead of 1; both labels still close the port.
        On Error GoTo SoundWrite_NG1
        '** ＣＯＭオープン **
        OpenPort()

        'UART チップカード読込 ******************************************
        If SoundSectionFlg = True Then
            'SD書込
            OutByteData = 11
            ' The answer comes after 11 bytes, the 10-character command plus CR, and 15 bytes
            ' include the 4-byte answer.
            StateByte = 15
            OutBuffStr = "AL~SDWRITE" & Chr(&HD)
            InByteData = SendAscData(OutByteData, StateByte, 1)
            If InByteData >= StateByte Then
                RfUnitCmd = RfOKorNG(OutByteData)
                If RfUnitCmd <> RF_VAL_OK Then GoTo SoundWrite_NG
            Else
                GoTo SoundWrite_NG
            End If
            '1** 組み合わせ音声書き込み ************************************************************
            OutByteData = &H108
            StateByte = OutByteData + 4
            SndStartAddress = StartAddress
            SndEndAddress = SoundSetSize - 1
            WriteSize = SndEndAddress - SndStartAddress
            If FractionSize <> 0 Then
                upAdd = 1
            Else
                upAdd = 0
            End If
            '送信後、送受信チェック
            Call ProgWriteBerState(SndStartAddress, SoundSetSize)
            ' The data phase sends chunks of up to 256 bytes. With SoundSetSize 0x250, packets at
            ' 0x300000 and 0x300100 carry 256 bytes each (count byte 0xFF). The last packet, at
            ' 0x300200, carries 0x50 bytes (count byte 0x4F).
            Do Until SndStartAddress >= SoundSetSize
                OutSizeData = 0
                Do
                    OutBuff1(&H0) = Asc("S")
                    OutBuff1(&H1) = Asc("D")
                    OutBuff1(&H2) = Asc("W")
                    '書込アドレス
                    If upAdd = 1 Then
                        ' A fractional first chunk uses FractionSize as given. upAdd drops to 0
                        ' after that chunk, so later chunks use 256 or the remainder.
                        NumAdd = FractionSize
                    Else
                        If SoundSetSize - SndStartAddress < SOUND_NUMBER Then
                            NumAdd = SoundSetSize - SndStartAddress
                        Else
                            NumAdd = SOUND_NUMBER
                        End If
                    End If

                    'アドレス
                    OutBuff1(&H3) = (SOUND_CMB_SIZE + SndStartAddress >> 16) And &HFF
                    ' In VB, + binds tighter than >>, so the offset is added before shifting:
                    ' 0x300000 + 0x200 gives the bytes 0x30, 0x02, 0x00.
                    OutBuff1(&H4) = (SOUND_CMB_SIZE + SndStartAddress >> 8) And &HFF
                    OutBuff1(&H5) = (SOUND_CMB_SIZE + SndStartAddress) And &HFF
                    '個数"
                    OutBuff1(&H6) = (NumAdd - 1) And &HFF
                    ' Only NumAdd data bytes are refreshed. In a short last chunk, the positions
                    ' after them still hold bytes from the previous packet, and those bytes are
                    ' sent and counted in the checksum.
                    For sk = 0 To NumAdd - 1
                        OutBuff1(&H7 + sk) = SoundWriteData(SndStartAddress + sk)
                        'TEST
                        If OutBuff1(&H7) = Asc("~") Then
                            Thread.Sleep(0)                '遅延処理
                        End If
                    Next sk

                    ' The checksum is the low byte of the sum of bytes 0 to 0x106, everything
                    ' except the checksum slot itself.
                    OutSumData = 0
                    For sk = 0 To &H106
                        OutSumData = OutSumData + OutBuff1(sk)
                    Next sk
                    'サム
                    OutBuff1(&H107) = (OutSumData) And &HFF

                    ' A negative count means more than 300 bytes were pending, and the write ends.
                    ' A short reply, or any answer other than PG, resends the same packet.
                    InByteData = SendBinData(SOUND_SEL, 2)
                    If InByteData < 0 Then
                        GoTo SoundWrite_NG
                    ElseIf InByteData >= StateByte Then
                        OutRepeat = RfOKorNG(OutByteData)
                        If OutRepeat = RF_VAL_PG Then
                            Exit Do
                        End If
                    End If
                    OutSizeData = OutSizeData + 1
                    If OutSizeData >= 10 Then
                        GoTo SoundWrite_NG
                    End If
                Loop
                ' Advances only after PG, so a retried packet keeps its address.
                upAdd = 0
                SndStartAddress = SndStartAddress + NumAdd
                Call ProgWriteBerState(SndStartAddress, SoundSetSize)
            Loop

            '本体部書き込み ************************************************************
            OutByteData = &H108
            StateByte = OutByteData + 4
            ' Information phase: here the buffer index and the device address are the same, from
            ' SoundFlashSize up to SoundAllSize, with no 0x300000 offset. For total 0x310100 and
            ' data 0x310000 this is one 256-byte packet at 0x310000 holding the record followed by
            ' zero fill.
            SndStartAddress = SoundFlashSize
            SndEndAddress = SoundAllSize - 1
            Do Until SndStartAddress >= SoundAllSize
                OutSizeData = 0
                Do
                    OutBuff1(&H0) = Asc("S")
                    OutBuff1(&H1) = Asc("D")
                    OutBuff1(&H2) = Asc("W")
                    '書込アドレス
                    If SoundAllSize - SndStartAddress < SOUND_NUMBER Then
                        NumAdd = SoundAllSize - SndStartAddress
                    Else
                        NumAdd = SOUND_NUMBER
                    End If
                    'アドレス
                    OutBuff1(&H3) = (SndStartAddress >> 16) And &HFF
                    OutBuff1(&H4) = (SndStartAddress >> 8) And &HFF
                    OutBuff1(&H5) = (SndStartAddress) And &HFF
                    '個数"
                    OutBuff1(&H6) = (NumAdd - 1) And &HFF
                    For sk = 0 To NumAdd - 1
                        OutBuff1(&H7 + sk) = SoundWriteData(SndStartAddress + sk)
                    Next sk
                    OutSumData = 0
                    For sk = 0 To &H106
                        OutSumData = OutSumData + OutBuff1(sk)
                    Next sk

                    'サム
                    OutBuff1(&H107) = (OutSumData) And &HFF


                    InByteData = SendBinData(SOUND_SEL, 2)
                    If InByteData < 0 Then
                        GoTo SoundWrite_NG
                    ElseIf InByteData >= StateByte Then
                        OutRepeat = RfOKorNG(OutByteData)
                        If OutRepeat = RF_VAL_PG Then
                            Exit Do
                        End If
                    End If
                    OutSizeData = OutSizeData + 1
                    If OutSizeData >= 10 Then
                        GoTo SoundWrite_NG
                    End If
                Loop
                SndStartAddress = SndStartAddress + NumAdd
            Loop

            '１０(正常終了)***(SDファイル送信終了)**********************************
            OutByteData = &H108
            StateByte = OutByteData + 4
            OutSizeData = 0
            ' End packet: only bytes 0 to 2 change, to "SDE". The rest of OutBuff1 is whatever the
            ' last packet left, and the checksum covers it. This packet must be answered OK.
            Do
                OutBuff1(&H0) = Asc("S")
                OutBuff1(&H1) = Asc("D")
                OutBuff1(&H2) = Asc("E")

                OutSumData = 0
                For sk = 0 To &H106
                    OutSumData = OutSumData + OutBuff1(sk)
                Next sk
                'サム
                OutBuff1(&H107) = (OutSumData) And &HFF

                InByteData = SendBinData(SOUND_SEL, 2)
                If InByteData < 0 Then
                    GoTo SoundWrite_NG
                ElseIf InByteData >= StateByte Then
                    OutRepeat = RfOKorNG(OutByteData)
                    If OutRepeat = RF_VAL_OK Then
                        Exit Do
                    End If
                End If
                OutSizeData = OutSizeData + 1
                If OutSizeData >= 10 Then
                    GoTo SoundWrite_NG
                End If
            Loop
        Else
            GoTo SoundWrite_NG
        End If
        ' 0 equals RF_VAL_OK, which cmdWriteSound_Click checks for.
        SoundWrite = 0
        GoTo SoundWrite_EXIT

SoundWrite_NG1:
        SoundWrite = &H8
        GoTo SoundWrite_EXIT

SoundWrite_NG:
        SoundWrite = 1

SoundWrite_EXIT:
        ClosePort()
    End Function

    ''' <summary>
    ''' Sends AL~SDSUM (answer after 9 bytes, 13 bytes needed) and succeeds only on OK within 1
    ''' second; it needs a loaded section. Returns RF_VAL_OK or 1 and closes the port either way.
    ''' </summary>
    Private Function SoundCheckSum() As Short
        Dim InByteData As Integer
        Dim RfUnitCmd As Short
        Dim OutByteData As Short
        Dim StateByte As Short
        SetBaudRat(115200)
        OutBuffStr = ""                 'バッファ・準備
        On Error GoTo SoundCheckSum_NG
        '** ＣＯＭオープン **
        OpenPort()
        If SoundSectionFlg = True Then
            '照合
            Call ProgWriteBerState(0, SoundFlashSize)
            '2*** 組み合わせ音声照合(SDファイル開始コマンド)**********************************
            OutByteData = 9
            StateByte = 13
            'UART チップカード読込 ******************************************
            OutBuffStr = "AL~SDSUM" & Chr(&HD)
            InByteData = SendAscData(OutByteData, StateByte, 1)
            If InByteData >= StateByte Then
                RfUnitCmd = RfOKorNG(OutByteData)
                If RfUnitCmd = RF_VAL_OK Then
                    Call ProgWriteBerState(SoundFlashSize, SoundFlashSize)
                    SoundCheckSum = RfUnitCmd
                Else
                    GoTo SoundCheckSum_NG
                End If
            Else
                GoTo SoundCheckSum_NG
            End If
        Else
            GoTo SoundCheckSum_NG
        End If
        GoTo SoundCheckSum_EXIT

SoundCheckSum_NG:
        SoundCheckSum = 1
SoundCheckSum_EXIT:
        ClosePort()
    End Function

    ''' <summary>
    ''' Runs the write in its required order and stops with a message at the first step that fails:
    ''' data present, model answer, erase, write, then the device checksum. The form's controls stay
    ''' disabled throughout, and the write bar is reset on every exit.
    ''' </summary>
    Private Sub cmdWriteSound_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWriteSound.Click
        Dim value As Short
        If COM_GET_RETRY = True Then init_com_index()
        TabControl1.Enabled = False
        MenuStrip1.Enabled = False
        COM_Set.Enabled = False

        '1* 組み合わせ音声データー ****************************************
        '組み合わせ音声データー
        value = SoundSizeCheck()
        If value <> RF_VAL_OK Then
            MessageBox.Show("組み合せ音声がありません", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GoTo FUNC_EXIT
        End If

        '機種名確認
        value = SoundModelCheck()
        If value = 3 Then
            If value <> RF_VAL_OK Then
                MessageBox.Show("Add NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                GoTo FUNC_EXIT
            End If
        ElseIf value <> RF_VAL_OK Then
            MessageBox.Show("機種確認エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GoTo FUNC_EXIT
        End If

        '3* 組み合わせ音声データー消去 ************************************
        value = SoundErase()
        If value <> RF_VAL_OK Then
            MessageBox.Show("消去エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GoTo FUNC_EXIT
        End If

        '5* 組み合わせ音声書き込み ***************************************
        value = SoundWrite(0, 0)
        ' SoundWrite(0, 0) starts at the first data byte and uses full 256-byte chunks from the
        ' start.
        If value <> RF_VAL_OK Then
            MessageBox.Show("書き込み失敗", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GoTo FUNC_EXIT
        End If

        '6* 整合 *********************************************************
        value = SoundCheckSum()
        If value <> RF_VAL_OK Then
            MessageBox.Show("整合エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            MessageBox.Show("書き込み成功", "OK", MessageBoxButtons.OK)
        End If
FUNC_EXIT:
        Call ProgWriteBerState(0, 0)
        TabControl1.Enabled = True
        MenuStrip1.Enabled = True
        COM_Set.Enabled = True
    End Sub

    ''' <summary>
    ''' Accepts only file drops, shown as a copy, and refuses other data; the second and third boxes
    ''' do the same.
    ''' </summary>
    Private Sub txtSound001_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles txtSound001.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub txtSound002_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles txtSound002.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub txtSound003_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles txtSound003.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Loads a dropped file into slot 1 only when no dialog load has happened since the last reset
    ''' and the box is empty. Only the first dropped path is used. FileStoreCount becomes 1, so a
    ''' later dialog or drop continues at slot 2, and the second box starts accepting drops.
    ''' </summary>
    Private Sub txtSound001_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles txtSound001.DragDrop
        Dim docfile() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        Dim FilePath As String
        If File.Exists(docfile(0).ToString) Then
            If OpenFileDialogEnb = False Then
                If txtSound001.Text = "" Then
                    FilePath = docfile(0).ToString
                    txtSound001.Text = Path.GetFileNameWithoutExtension(docfile(0))
                    txtSound002.AllowDrop = True
                    DragDropEnb = True
                    OpenFileDialogEnb = False
                    FileStoreCount = 1
                    Call DragDrop_FileOpen(FilePath)
                Else
                    MessageBox.Show("ファイルが選択されています。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show("ファイルが選択されています。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Here only the box's own text is checked. A successful drop sets FileStoreCount to 2 and lets
    ''' the third box accept drops.
    ''' </summary>
    Private Sub txtSound002_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles txtSound002.DragDrop
        Dim docfile() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        Dim FilePath As String
        If File.Exists(docfile(0).ToString) Then
            If txtSound002.Text = "" Then
                FilePath = docfile(0).ToString
                txtSound002.Text = Path.GetFileNameWithoutExtension(docfile(0))
                txtSound003.AllowDrop = True
                DragDropEnb = True
                OpenFileDialogEnb = False
                FileStoreCount = 2
                Call DragDrop_FileOpen(FilePath)

            Else
                MessageBox.Show("ファイルが選択されています。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' FileStoreCount goes back to 0 because all three slots are now in use.
    ''' </summary>
    Private Sub txtSound003_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles txtSound003.DragDrop
        Dim docfile() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        Dim FilePath As String
        If File.Exists(docfile(0).ToString) Then
            If txtSound003.Text = "" Then
                FilePath = docfile(0).ToString
                txtSound003.Text = Path.GetFileNameWithoutExtension(docfile(0))
                DragDropEnb = True
                OpenFileDialogEnb = False
                FileStoreCount = 0
                Call DragDrop_FileOpen(FilePath)
            Else
                MessageBox.Show("ファイルが選択されています。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub
    '--------------------------------------------------------
    ' ファイルオープン
    '--------------------------------------------------------
    Private Sub DragDrop_FileOpen(ByRef strVal As Object)
        Dim ByteData As Short
        Dim FileCont As Integer
        Dim strLine As String
        Dim strReadTitle As String
        Dim SoundLength As Integer
        Dim alycount As Integer
        ' Parses one dropped file with the same line rules as Sound_File_Open and appends it after
        ' earlier sounds; this path does not call setSoundCode. A runtime error goes through
        ' ErrorTrapped to the same full reset as a format error.
        On Error GoTo ErrorTrapped  ''エラートラップ

        FileCont = FreeFile()
        FileOpen(FileCont, strVal, OpenMode.Input)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        strReadTitle = System.IO.Path.GetExtension(strVal)
        If (strReadTitle = ".txt") Then
            strLine = ""
            Do While Not EOF(FileCont)
                strReadTitle = LineInput(FileCont)
                If alycount = 0 Then
                    ' Each dropped file must carry its own section header, and a valid header
                    ' replaces the stored count and sizes.
                    If (Strings.Left(strReadTitle, 17) = "Al_Voice_Section_" And Mid(strReadTitle, 32, 3) = "MN_") Then
                        SoundCombFile = True
                        SoundModel = Mid(strReadTitle, 32, 10)  '最終位置
                        strLine = Mid(strReadTitle, 18, 13)         '開始位置
                        ByteData = SetSoundSection(strLine)
                        If ByteData = 0 Then
                            GoTo READ_OVER_SIZE
                        End If
                    Else
                        SoundCombFile = False
                        GoTo READ_DATA_ERR  ''エラートラップ
                    End If
                Else
                    If (Strings.Left(strReadTitle, 17) = "AlOne_Voice_Data_" And alycount = 1) Then
                        strLine = Mid(strReadTitle, 18, 1)         '開始位置
                    Else
                        ByteData = SetSoundRdData(strReadTitle, SoundLength)
                        If ByteData = 0 Then
                            GoTo READ_DATA_ERR  ''エラートラップ
                        End If
                        SoundLength = SoundLength + ByteData
                    End If
                End If
                alycount = alycount + 1
                If intErrCode <> 0 Then
                    GoTo READ_DATA_ERR  ''エラートラップ
                End If
            Loop
            '個数
            ByteData = SetSoundWtData(strLine, SoundLength)
            ' SetSoundWtData skips its name and slot update here because DragDropEnb is True and
            ' OpenFileDialogEnb is False; the drop handler has already done both.
            If ByteData = 0 Then
                GoTo READ_OVER_SIZE
            End If
            SoundLength = 0
            alycount = 0
        Else
            GoTo READ_DATA_ERR  ''エラートラップ
        End If
        FileClose(FileCont)

        Call ProgMemoryBerState(SoundSetSize)

        FileClose(FileCont)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Exit Sub
' Runtime errors while reading are reported the same way as format errors.
ErrorTrapped:
        FileClose(FileCont)
        GoTo READ_DATA_ERR
READ_OVER_SIZE:
        FileClose(FileCont)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Call SoundFileAll_Init()
        Call ProgMemoryBerState_Init()
        MessageBox.Show("ファイルサイズがオーバーしています。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Sub
READ_DATA_ERR:
        FileClose(FileCont)
        Call SoundFileAll_Init()
        Call ProgMemoryBerState_Init()

        If SoundCombFile = False Then
            MessageBox.Show("ファイル型式が間違っています。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' SoundCombFile is cleared here, so the next failure is reported as a format error
            ' unless a header is recognized again first.
            SoundCombFile = False
            MessageBox.Show("ファイルサイズがオーバーしています。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
ErrorTrapped1:
        FileClose(1)
        FileClose(2)
        FileClose(3)
        Me.Cursor = System.Windows.Forms.Cursors.Default       ''アローカーソルにする
        Exit Sub
    End Sub

    ''' <summary>
    ''' Clears all loaded sounds and both counter displays. The tab control is disabled while the
    ''' arrays are reallocated.
    ''' </summary>
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        TabControl1.Enabled = False
        Call SoundFileAll_Init()
        Call ProgMemoryBerState_Init()
        Me.Cursor = System.Windows.Forms.Cursors.Default       ''アローカーソルにする
        TabControl1.Enabled = True
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
