Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test runs Form1, shown, in a folder of its own that is the working directory, where the WMI
' stand-in looks for COMn entries and the unit stand-in links its port.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Its section code is the one SetSoundSection_ChecksCountHeaderAreaAndSizes accepts: a
    ''' 0x310000 flash area, a 0x100 state size and three sounds. SoundFile puts it on the first
    ''' line unless told otherwise.
    ''' </summary>
    Private Const Header As String = "Al_Voice_Section_3101003310000_MN_DKPN01_"
    ' The same header declaring one sound, so a second file is refused.
    Private Const OneSoundHeader As String = "Al_Voice_Section_3101001310000_MN_DKPN01_"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own random folder under the
    ''' temp path.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private Form As Form1

    ''' <summary>
    ''' The working directory belongs to the whole process. The assembly attribute above turns off
    ''' parallel tests so that one test cannot move another's folder away.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Folder)
        Directory.SetCurrentDirectory(Folder)
    End Sub

    ''' <summary>
    ''' Form stays Nothing in a test that never calls Start.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then Form.Dispose()
    End Sub

    Private Sub Start()
        Form = New Form1()
        Form.Show()
    End Sub

    ''' <summary>
    ''' Calls a non-public instance method by name. An exception thrown inside it arrives wrapped in
    ''' a TargetInvocationException, and a name that does not exist fails here with a
    ''' NullReferenceException.
    ''' </summary>
    Private Function Run(ByVal name As String, ParamArray args As Object()) As Object
        Return GetType(Form1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, args)
    End Function

    ''' <summary>
    ''' Values come back boxed, so callers convert them to the field's own type (CShort, CInt,
    ''' CBool) before comparing.
    ''' </summary>
    Private Function Field(ByVal name As String) As Object
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    Private Sub SetField(ByVal name As String, ByVal value As Object)
        GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Form, value)
    End Sub

    ''' <summary>
    ''' Searching all children finds controls nested in tab pages and panels. A name with no match
    ''' throws at the (0).
    ''' </summary>
    Private Function Box(ByVal name As String) As Control
        Return Form.Controls.Find(name, True)(0)
    End Function

    ''' <summary>
    ''' Bytes step by 7 from the seed and wrap at 256. For seed 1 they run 1, 8, 15 … 253, then 4,
    ''' so a shifted or misplaced byte changes the comparison.
    ''' </summary>
    Private Shared Function Data(ByVal length As Integer, ByVal seed As Integer) As Byte()
        Return Enumerable.Range(0, length).Select(Function(i) CByte((i * 7 + seed) Mod 256)).ToArray()
    End Function

    ' Writes a combined-sound text file: the header, the sound-number line, then 16 groups a line.
    Private Function SoundFile(ByVal name As String, ByVal bytes As Byte(), Optional ByVal firstLine As String = Header) As String
        ' For 300 bytes this writes 18 full lines and one line of 12 groups. Every group keeps its
        ' trailing comma, which SetSoundRdData needs to count it.
        Dim lines As New List(Of String) From {firstLine, "AlOne_Voice_Data_1"}
        For i As Integer = 0 To bytes.Length - 1 Step 16
            lines.Add(String.Concat(bytes.Skip(i).Take(16).Select(Function(b) "0x" & b.ToString("X2") & ",")))
        Next
        ' The name without ".txt" is what the tests expect to see in the sound boxes.
        Dim file As String = Path.Combine(Folder, name & ".txt")
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    ''' <summary>
    ''' Calls the DragDrop handler directly with Copy allowed and chosen. A drop made outside
    ''' Answering must not open a message box, since nothing would close it.
    ''' </summary>
    Private Sub Drop(ByVal box As String, ByVal file As String)
        Dim data As New DataObject(DataFormats.FileDrop, New String() {file})
        Run(box & "_DragDrop", Me.Box(box), New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    ' Runs action while answering the modal dialogs it opens: each open dialog takes the next of
    ' files, and cancels once they run out, and each message box is closed with its text kept (Mono's
    ' MessageBox form holds it in msgbox_text).
    Private Function Answering(ByVal action As Action, ParamArray files As String()) As List(Of String)
        Dim messages As New List(Of String)
        Dim answers As New Queue(Of String)(files)
        ' A Windows Forms timer ticks on the UI thread, and only while a message loop runs. The
        ' modal dialogs opened by action supply that loop while action is blocked.
        Dim timer As New Windows.Forms.Timer() With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                ' The list is copied first because closing a dialog changes OpenForms during the
                ' loop.
                For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If dialog Is Form OrElse Not dialog.Visible Then Continue For
                    Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If text IsNot Nothing Then
                        messages.Add(CStr(text.GetValue(dialog)))
                        ' Setting DialogResult on a modal form closes it, and ShowDialog returns
                        ' that result.
                        dialog.DialogResult = DialogResult.OK
                    ElseIf answers.Count = 0 Then
                        dialog.DialogResult = DialogResult.Cancel
                    Else
                        ' Any other dialog is taken as the open-file dialog. The next file goes
                        ' into its editable combo box, and its accept button is clicked as if the
                        ' user had typed the name.
                        dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = answers.Dequeue()
                        CType(dialog.AcceptButton, Button).PerformClick()
                    End If
                Next
            End Sub
        timer.Start()
        ' Runs on the test thread, which is the UI thread, so the timer is stopped only after
        ' every dialog action opened has been closed.
        action()
        timer.Stop()
        Return messages
    End Function

    Private Function FileMenu(ParamArray files As String()) As List(Of String)
        ' A single menu click loads several files: the queue answers one open dialog per file in
        ' order, and the next dialog is cancelled. With no files, the first dialog is cancelled.
        Return Answering(Sub() Run("MenuStrip1_ItemClicked", Nothing, Nothing), files)
    End Function

    Private Function Write() As List(Of String)
        Return Answering(Sub() CType(Box("cmdWriteSound"), Button).PerformClick())
    End Function

    Private Function StartUnit() As UnitStandIn
        Dim unit As New UnitStandIn("COM3")
        ' A background thread, so a unit still serving does not keep the test process alive.
        Dim serving As New Thread(AddressOf unit.Serve) With {.IsBackground = True}
        serving.Start()
        Return unit
    End Function

    ' The 24-byte record SetSoundWtData builds for a sound with title "1".
    Private Shared Function Record(ByVal number As Integer, ByVal start As Integer, ByVal bytes As Byte()) As Byte()
        Dim sum As Integer = bytes.Sum(Function(b) CInt(b))
        Dim fields As New List(Of Byte) From {CByte(number), CByte(start >> 16), CByte((start >> 8) And &HFF), CByte(start And &HFF),
            CByte(bytes.Length >> 16), CByte((bytes.Length >> 8) And &HFF), CByte(bytes.Length And &HFF), CByte(Asc("1"))}
        fields.AddRange(New Byte(8) {})
        ' Reverses BitConverter's order. On a little-endian machine this puts the sum's most
        ' significant byte first.
        fields.AddRange(BitConverter.GetBytes(sum).Reverse())
        fields.Add(&HFF)
        ' The check adds the 22 bytes before it. At most 22 × 255 = 5610, so the high byte never
        ' overflows.
        Dim check As Integer = fields.Sum(Function(b) CInt(b))
        fields.AddRange({CByte(check >> 8), CByte(check And &HFF)})
        Return fields.ToArray()
    End Function

    Private Function Slice(ByVal memory As Byte(), ByVal start As Integer, ByVal length As Integer) As Byte()
        Return memory.Skip(start).Take(length).ToArray()
    End Function

    <Fact>
    Public Sub Start_ShowsVersionAndListsUsbSerialPorts()
        For Each name As String In {"COM3", "COM12", "COM123", "other"}
            IO.File.WriteAllText(name, "")
        Next
        Start()
        Assert.Equal("Ver. 190528", Box("Ver_Text").Text)
        Dim ports As ComboBox = CType(Box("COM_Set"), ComboBox)
        Assert.Equal({"COM12", "COM3"}, ports.Items.Cast(Of String)())
        Assert.Equal(0, ports.SelectedIndex)
        ' Ports were found, so no retry is pending. Compare with
        ' Write_RefusesWithoutDataOrUnitAndLooksForPortsAgain, where none exist.
        Assert.False(CBool(Field("COM_GET_RETRY")))
        Assert.Equal("0", Box("txtMemoryNow").Text)
        Assert.Equal("0", Box("txtWriteMax").Text)
    End Sub

    <Fact>
    Public Sub FileMenu_LoadsFilesInSlotOrderAndBuildsTheirRecords()
        Dim first As Byte() = Data(300, 1), second As Byte() = Data(500, 2)
        Start()
        Dim messages = FileMenu(SoundFile("first", first), SoundFile("second", second))
        Assert.Empty(messages)
        Assert.Equal("first", Box("txtSound001").Text)
        Assert.Equal("second", Box("txtSound002").Text)
        Assert.Equal("", Box("txtSound003").Text)
        Assert.Equal("320", Box("txtMemoryNow").Text)
        Assert.Equal("10000", Box("txtMemoryMax").Text)
        Assert.Equal("1", Box("txtMemoryPer").Text)
        Dim image As Byte() = CType(Field("SoundWriteData"), Byte())
        ' The sound bytes are expected packed back to back at the start of the image, and their
        ' records at offset 0x310000. The record numbers start at 203 and the starts count from
        ' 0x300000, so the second starts 300 bytes later.
        Assert.Equal(first.Concat(second), Slice(image, 0, 800))
        Assert.Equal(Record(203, &H300000, first).Concat(Record(204, &H300000 + 300, second)), Slice(image, &H310000, 48))
    End Sub

    <Fact>
    Public Sub FileMenu_CancelKeepsStateAndBadFilesDiscardEverything()
        Start()
        ' No files given: the dialog is cancelled and nothing is loaded.
        Assert.Empty(FileMenu())
        Assert.Equal(0S, CShort(Field("SoundSetNumber")))

        ' The header says Data instead of Section, so the file is refused as the wrong format.
        Dim wrongForm As String = SoundFile("wrong", Data(16, 0), "Al_Voice_Data_3101003310000_MN_DKPN01_")
        Assert.Equal({"ファイル型式が間違っています。"}, FileMenu(wrongForm))
        Assert.Equal("", Box("txtSound001").Text)

        Dim refused As String = SoundFile("b", Data(16, 0), OneSoundHeader)
        ' The header allows one sound, so the second file is refused for size, and the first
        ' file's name, data and count are discarded with it.
        Dim messages = FileMenu(SoundFile("a", Data(16, 0), OneSoundHeader), refused)
        Assert.Equal({"ファイルサイズがオーバーしています。"}, messages)
        Assert.Equal("", Box("txtSound001").Text)
        Assert.Equal("0", Box("txtMemoryNow").Text)
        Assert.Equal(0S, CShort(Field("SoundSetNumber")))

        ' The same file alone loads, which shows the earlier refusal came from the count, not from
        ' the file.
        Assert.Empty(FileMenu(refused))
        Assert.Equal("b", Box("txtSound001").Text)
        Assert.Equal("10", Box("txtMemoryNow").Text)
    End Sub

    <Fact>
    Public Sub DragDrop_LoadsBoxOneThenBoxTwo()
        Start()
        ' Box two accepts drops only once box one holds a file.
        Assert.False(Box("txtSound002").AllowDrop)
        Drop("txtSound001", SoundFile("first", Data(256, 1)))
        Assert.True(Box("txtSound002").AllowDrop)
        Drop("txtSound002", SoundFile("second", Data(16, 2)))
        Assert.Equal("first", Box("txtSound001").Text)
        Assert.Equal("second", Box("txtSound002").Text)
        Assert.Equal("110", Box("txtMemoryNow").Text)
        Assert.Equal(2S, CShort(Field("SoundSetNumber")))
    End Sub

    <Fact>
    Public Sub DragDrop_RefusesAFilledBoxAndBoxOneAfterTheDialog()
        Dim file As String = SoundFile("first", Data(16, 1))
        Start()
        Drop("txtSound001", file)
        ' A second drop on a filled box brings the "file already selected" message.
        Assert.Equal({"ファイルが選択されています。"}, Answering(Sub() Drop("txtSound001", file)))

        CType(Box("Button1"), Button).PerformClick()
        FileMenu(file)
        ' The same message appears after a load through the file menu, and the count stays at one.
        Assert.Equal({"ファイルが選択されています。"}, Answering(Sub() Drop("txtSound001", file)))
        Assert.Equal(1S, CShort(Field("SoundSetNumber")))

        CType(Box("Button1"), Button).PerformClick()
        Dim refused As String = SoundFile("b", Data(16, 0), OneSoundHeader)
        Drop("txtSound001", SoundFile("a", Data(16, 0), OneSoundHeader))
        Assert.Equal({"ファイルサイズがオーバーしています。"}, Answering(Sub() Drop("txtSound002", refused)))
        ' The refusal emptied box one, so this drop is accepted.
        Drop("txtSound001", refused)
        Assert.Equal("b", Box("txtSound001").Text)
        Assert.Equal("10", Box("txtMemoryNow").Text)
    End Sub

    <Fact>
    Public Sub Reset_ClearsNamesDataAndReadouts()
        Start()
        Drop("txtSound001", SoundFile("first", Data(16, 1)))
        CType(Box("Button1"), Button).PerformClick()
        Assert.Equal("", Box("txtSound001").Text)
        Assert.Equal("0", Box("txtMemoryNow").Text)
        Assert.Equal("0", Box("txtMemoryMax").Text)
        Assert.Equal(0, CInt(Field("SoundSetSize")))
        Assert.False(CBool(Field("SoundSectionFlg")))
    End Sub

    <Fact>
    Public Sub Write_SendsBothFilesAndTheirRecordsToTheUnit()
        ' The unit is started before the form so that COM3 is listed when the form starts.
        Dim unit As UnitStandIn = StartUnit()
        Dim first As Byte() = Data(300, 1), second As Byte() = Data(500, 2)
        Start()
        Drop("txtSound001", SoundFile("first", first))
        Drop("txtSound002", SoundFile("second", second))
        Assert.Equal({"書き込み成功"}, Write())
        ' The sounds are expected at unit address 0x300000. The 256 bytes at 0x310000 must match
        ' the image at that same offset.
        Assert.Equal(first.Concat(second), Slice(unit.Memory, &H300000, 800))
        Assert.Equal(Slice(CType(Field("SoundWriteData"), Byte()), &H310000, 256), Slice(unit.Memory, &H310000, 256))
        Assert.True(Box("TabControl1").Enabled)
    End Sub

    <Fact>
    Public Sub Write_RefusesWithoutDataOrUnitAndLooksForPortsAgain()
        Start()
        ' No COMn entries existed at start, so a retry is pending.
        Assert.True(CBool(Field("COM_GET_RETRY")))
        Assert.Equal({"組み合せ音声がありません"}, Write())

        Drop("txtSound001", SoundFile("first", Data(16, 1)))
        ' There is data but no unit yet, so the model check fails.
        Assert.Equal({"機種確認エラー"}, Write())

        StartUnit()
        Assert.Equal({"書き込み成功"}, Write())
        Assert.Equal({"COM3"}, CType(Box("COM_Set"), ComboBox).Items.Cast(Of String)())

        CType(Box("Button1"), Button).PerformClick()
        ' After a reset, SoundWrite is expected to return 1 at once.
        Assert.Equal(1S, CShort(Run("SoundWrite", 0, 0)))
    End Sub

    <Fact>
    Public Sub SetSoundSection_ChecksCountHeaderAreaAndSizes()
        Start()
        ' Set first, because the test runs SetSoundSection only with this flag on.
        SetField("SoundCombFile", True)
        Assert.Equal(1S, CShort(Run("SetSoundSection", "3101003310000")))
        Assert.Equal(&H310000, CInt(Field("SoundFlashSize")))
        Assert.Equal(&H100, CInt(Field("SoundStateSize")))
        Assert.Equal(3, CInt(Field("SoundNumber")))
        For Each rejected As String In {"3101000310000", "3101004310000", "3100803310000", "3100003310000", "0001003000000"}
            Assert.Equal(0S, CShort(Run("SetSoundSection", rejected)))
        Next
        ' Rejected codes leave the fields from the accepted code in place.
        Assert.Equal(&H310000, CInt(Field("SoundFlashSize")))
    End Sub

    <Fact>
    Public Sub DataLines_NeedWholeGroupsAndRoom()
        Start()
        SetField("SoundFlashSize", &H310000)
        ' Only the two complete "0x..," groups count and are stored from index 5. The last "0x5"
        ' has no comma and is ignored.
        Assert.Equal(2S, CShort(Run("SetSoundRdData", "0x12,0xAB,0x5", 5)))
        Assert.Equal(New Byte() {&H12, &HAB}, Slice(CType(Field("SoundReadData"), Byte()), 5, 2))
        For Each rejected As String In {"0x12;", "1x12,", "0x1", ""}
            Assert.Equal(0S, CShort(Run("SetSoundRdData", rejected, 0)))
        Next
        ' Refused even at 0x30FFFF, the last index below SoundFlashSize.
        Assert.Equal(0S, CShort(Run("SetSoundRdData", "0x12,", &H30FFFF)))

        SetField("SoundNumber", 3)
        SetField("SoundSetSize", &HFFF0)
        ' SoundSetSize 0xFFF0 plus a 0x20 sound is 0x10010, which the test expects to be refused.
        Assert.Equal(0S, CShort(Run("SetSoundWtData", "1", &H20)))
    End Sub

    <Fact>
    Public Sub RfOKorNG_ClassifiesTheAnswerAfterTheEcho()
        Start()
        SetField("intUartAnswerByte", 10S)
        For Each answer As KeyValuePair(Of String, Short) In New Dictionary(Of String, Short) From {
                {"OK", 0}, {"NG", 1}, {"ED", 2}, {"CT", 3}, {"PG", 5}, {"MN_DKPN01_", 0}, {"MN_DKPN02_", 1}, {"XX", 1}}
            Dim buffer(299) As Byte
            ' The 9-byte echo "AL~SDSUM" plus CR comes first, so the argument 9 points RfOKorNG at
            ' the answer. The rest of the 300-byte buffer stays zero.
            Text.Encoding.ASCII.GetBytes("AL~SDSUM" & vbCr & answer.Key & vbCrLf).CopyTo(buffer, 0)
            SetField("InBuff", buffer)
            Assert.Equal(answer.Value, CShort(Run("RfOKorNG", 9S)))
        Next
    End Sub
End Class
