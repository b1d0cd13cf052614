Imports System.Management

Namespace Core.Licensing
    ''' <summary>
    ''' Reads hardware identifiers through WMI and returns them as strings.
    ''' </summary>
    Public Class HardwareInfo
        Public Shared Function GetHDSerial() As String

            ' Queries the logical disk with DeviceID C: and returns its volume serial number; it
            ' fails with an exception if that disk or value is missing.
            Dim disk As ManagementObject = New ManagementObject("Win32_LogicalDisk.DeviceID=""C:""")
            Return disk.Properties("VolumeSerialNumber").Value.ToString

        End Function


        Public Shared Function GetCPUId() As String

            Dim CPUId As String = String.Empty
            Dim CPUSerial As String = String.Empty

            Dim mc As ManagementClass = New ManagementClass("Win32_Processor")
            Dim moc As ManagementObjectCollection = mc.GetInstances

            ' Keeps the first non-empty ProcessorId that WMI returns and ignores the rest; if
            ' there are no processors, the result is an empty string.
            For Each mo As ManagementObject In moc

                If (CPUId = String.Empty) Then
                    CPUId = mo.Properties("ProcessorId").Value.ToString
                End If

            Next

            Return CPUId

        End Function

    End Class
End Namespace
