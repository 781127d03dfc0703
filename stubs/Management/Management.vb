' Stand-in for Windows' WMI (System.Management), which Mono does not implement. It knows one
' class, Win32_PnPEntity, and reports one entity captioned "USB Serial Port (COMn)" for each entry
' of the working directory named COM followed by digits, the path Mono's SerialPort opens for
' that port name (for a real adapter: ln -s /dev/ttyUSB0 COM3).
Imports System.Collections.Generic
Imports System.IO
Imports System.Text.RegularExpressions

Namespace System.Management

    Public Class ManagementClass
        Private ReadOnly ClassName As String

        Public Sub New(ByVal path As String)
            ClassName = path
        End Sub

        Public Function GetInstances() As List(Of ManagementObject)
            Dim found As New List(Of ManagementObject)
            If ClassName <> "Win32_PnPEntity" Then Return found
            Dim entries As String() = Directory.GetFileSystemEntries(Directory.GetCurrentDirectory())
            Array.Sort(entries, StringComparer.Ordinal)
            For Each entry As String In entries
                Dim name As String = Path.GetFileName(entry)
                If Regex.IsMatch(name, "^COM[0-9]+$") Then
                    found.Add(New ManagementObject("USB Serial Port (" & name & ")"))
                End If
            Next
            Return found
        End Function
    End Class

    Public Class ManagementObject
        Private ReadOnly Caption As String

        Friend Sub New(ByVal caption As String)
            Me.Caption = caption
        End Sub

        Public Function GetPropertyValue(ByVal propertyName As String) As Object
            If propertyName = "Caption" Then Return Caption
            Return Nothing
        End Function
    End Class

End Namespace
