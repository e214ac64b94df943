' Stand-in for System.Management (WMI), which is a Windows service: Mono's searcher throws
' NotImplementedException. Answers the classes that the machine fingerprint queries from this
' machine's own files, and never with Nothing.
Namespace System.Management

    Public Class ManagementObjectSearcher

        ' Each class's value is the first of these files that exists and holds text.
        Private Shared ReadOnly Sources As New Dictionary(Of String, String()) From {
            {"Win32_Processor", {"/proc/cpuinfo"}},
            {"Win32_BaseBoard", {"/sys/class/dmi/id/board_serial", "/sys/class/dmi/id/board_name"}},
            {"Win32_BIOS", {"/sys/class/dmi/id/bios_version"}},
            {"Win32_DiskDrive", {"/sys/block/sda/device/model", "/sys/block/vda/device/serial", "/sys/block/nvme0n1/device/serial"}},
            {"Win32_NetworkAdapterConfiguration", {"/sys/class/net/eth0/address"}},
            {"Win32_VideoController", {"/sys/class/drm/card0/device/device"}},
            {"Win32_PhysicalMemory", {"/proc/meminfo"}},
            {"Win32_OperatingSystem", {"/etc/machine-id", "/var/lib/dbus/machine-id"}}
        }

        Private ReadOnly _className As String

        ''' <summary>Takes a query of the form "SELECT * FROM ClassName".</summary>
        Public Sub New(queryString As String)
            _className = queryString.Substring(queryString.LastIndexOf(" "c) + 1)
        End Sub

        Public Function [Get]() As List(Of ManagementObject)
            Dim files As String() = Nothing
            Dim value As String = Nothing
            If Sources.TryGetValue(_className, files) Then
                For Each file In files
                    value = ReadFirstLine(file)
                    If value <> "" Then Exit For
                Next
            End If
            If value = "" Then value = Environment.MachineName
            Return New List(Of ManagementObject) From {New ManagementObject(value)}
        End Function

        ' The line that identifies the hardware: a "model name" or "MemTotal" line where the file has
        ' one, else the first line.
        Private Shared Function ReadFirstLine(path As String) As String
            Try
                If Not IO.File.Exists(path) Then Return ""
                Dim lines = IO.File.ReadAllLines(path)
                For Each line In lines
                    If line.StartsWith("model name") OrElse line.StartsWith("MemTotal") Then Return line.Substring(line.IndexOf(":"c) + 1).Trim()
                Next
                Return If(lines.Length > 0, lines(0).Trim(), "")
            Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return ""
            End Try
        End Function

    End Class

    Public Class ManagementObject

        Private ReadOnly _value As String

        Public Sub New(value As String)
            _value = value
        End Sub

        ''' <summary>The class's identifying value, whichever property is asked for.</summary>
        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Return _value
            End Get
        End Property

    End Class

End Namespace
