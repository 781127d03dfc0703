' Stand-in for the DK-PN01 unit on the serial line, for machines without one. It opens a
' pseudo-terminal, links its slave side as COMn (the name on its command line) in the working
' directory, where the WMI stand-in lists it, and answers Form1's commands as worked out from
' Form1's callers: each answer follows an echo of every byte received for the command. It keeps a
' 16 MiB memory (0xFF when erased) and saves it as COMn.bin beside the link when a write ends.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Public Class UnitStandIn
    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &H100
    Private Const PACKET_SIZE As Integer = &H108

    <DllImport("libc")> Private Shared Function posix_openpt(ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function grantpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function unlockpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function ptsname(ByVal fd As Integer) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function open(ByVal path As String, ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function tcgetattr(ByVal fd As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Shared Sub cfmakeraw(ByVal termios As Byte())
    End Sub
    <DllImport("libc")> Private Shared Function tcsetattr(ByVal fd As Integer, ByVal actions As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Shared Function read(ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function write(ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function symlink(ByVal target As String, ByVal link As String) As Integer
    End Function

    Public ReadOnly Memory(&HFFFFFF) As Byte
    Private ReadOnly Master As Integer
    Private ReadOnly LinkName As String
    Private ReadOnly Received As New List(Of Byte)
    Private Binary As Boolean
    Private Written As Boolean

    Public Shared Sub Main(ByVal args As String())
        Dim unit As New UnitStandIn(If(args.Length > 0, args(0), "COM3"))
        Console.WriteLine("unit ready on " & unit.LinkName)
        unit.Serve()
    End Sub

    Public Sub New(ByVal portName As String)
        Master = posix_openpt(O_RDWR Or O_NOCTTY)
        If Master < 0 OrElse grantpt(Master) <> 0 OrElse unlockpt(Master) <> 0 Then
            Throw New IOException("no pseudo-terminal")
        End If
        Dim slavePath As String = Marshal.PtrToStringAnsi(ptsname(Master))
        ' The slave side stays open here, so the program can open and close it again and again.
        Dim slave As Integer = open(slavePath, O_RDWR Or O_NOCTTY)
        Dim termios(255) As Byte
        tcgetattr(slave, termios)
        cfmakeraw(termios)
        tcsetattr(slave, 0, termios)
        LinkName = Path.GetFullPath(portName)
        File.Delete(LinkName)
        If symlink(slavePath, LinkName) <> 0 Then Throw New IOException("cannot link " & LinkName)
        EraseMemory()
    End Sub

    Public Sub Serve()
        Dim buffer(4095) As Byte
        Do
            Dim count As Integer = read(Master, buffer, New IntPtr(buffer.Length)).ToInt32()
            If count <= 0 Then Return
            For i As Integer = 0 To count - 1
                Received.Add(buffer(i))
                If Binary And Received.Count = PACKET_SIZE Then
                    Answer(Packet())
                ElseIf Not Binary And buffer(i) = &HD Then
                    Answer(Command(Encoding.ASCII.GetString(Received.ToArray(), 0, Received.Count - 1)))
                End If
            Next
        Loop
    End Sub

    Private Sub EraseMemory()
        For i As Integer = 0 To Memory.Length - 1
            Memory(i) = &HFF
        Next
        Written = False
    End Sub

    Private Function Command(ByVal text As String) As String
        Console.WriteLine(text)
        Select Case text
            Case "AL~WHO"
                Return vbCrLf & "MN_DKPN01_"
            Case "AL~SDCONNECT"
                Return "CT"
            Case "AL~SDCMB_BLOCK_ERASE"
                EraseMemory()
                Return "OK"
            Case "AL~SDWRITE"
                Binary = True
                Return "OK"
            Case "AL~SDSUM"
                Return If(Written, "OK", "NG")
        End Select
        Return "NG"
    End Function

    Private Function Packet() As String
        Dim data As Byte() = Received.ToArray()
        Dim sum As Integer = 0
        For i As Integer = 0 To PACKET_SIZE - 2
            sum += data(i)
        Next
        Dim kind As String = Encoding.ASCII.GetString(data, 0, 3)
        Dim address As Integer = (CInt(data(3)) << 16) Or (CInt(data(4)) << 8) Or data(5)
        Dim count As Integer = data(6) + 1
        If (sum And &HFF) <> data(PACKET_SIZE - 1) Then
            Console.WriteLine(kind & " bad sum")
            Return "NG"
        ElseIf kind = "SDW" And address + count <= Memory.Length Then
            Console.WriteLine("SDW {0:X6} {1} bytes", address, count)
            Array.Copy(data, 7, Memory, address, count)
            Return "PG"
        ElseIf kind = "SDE" Then
            Console.WriteLine("SDE, saved " & LinkName & ".bin")
            Binary = False
            Written = True
            File.WriteAllBytes(LinkName & ".bin", Memory)
            Return "OK"
        End If
        Return "NG"
    End Function

    Private Sub Answer(ByVal reply As String)
        Received.AddRange(Encoding.ASCII.GetBytes(reply & vbCrLf))
        write(Master, Received.ToArray(), New IntPtr(Received.Count))
        Received.Clear()
    End Sub
End Class
