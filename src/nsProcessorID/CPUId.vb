' Reads an identifier for the current machine through WMI. GetProcessorId returns the processorId
' of the last Win32_Processor instance and, on any exception, falls back to GetWindowsSerial,
' which returns the operating system's SerialNumber instead. Either returns an empty string when
' the query yields no instance.
Imports System
Imports System.Management
Namespace nsProcessorID
Public Class CPUId

    'permet de vérifier que le logiciel n'est pas utilisé sur un autre PC

    Public Shared Function GetProcessorId() As String
        Try
            Dim strProcessorId As String = ""
            Dim query As New SelectQuery("Win32_processor")
            Dim search As New ManagementObjectSearcher(query)
            Dim info As ManagementObject

            ' Each pass overwrites the value, so with several processors the last one wins; a null
            ' processorId makes ToString throw, which sends control to the fallback.
            For Each info In search.Get()
                strProcessorId = info("processorId").ToString()
            Next
            Return strProcessorId
        Catch ex As Exception
            Return (GetWindowsSerial())
        End Try
    End Function

    ''' <summary>
    ''' Has no Try, so a WMI failure here reaches the caller of GetProcessorId.
    ''' </summary>
    Public Shared Function GetWindowsSerial() As String
        Dim serialNumber As String = ""

        Dim query As New Management.SelectQuery("Win32_OperatingSystem")
        Dim searcher As New Management.ManagementObjectSearcher(query)
        Dim info As ManagementObject

        For Each info In searcher.Get
            serialNumber = info.Item("SerialNumber").ToString
        Next
        Return serialNumber
    End Function


End Class
End Namespace
