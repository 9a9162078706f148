' Stand-in for Windows' WMI (System.Management), which this machine lacks. It holds only the
' members that src/nsProcessorID/CPUId.vb calls. Win32_Processor.processorId and
' Win32_OperatingSystem.SerialNumber both read this machine's /etc/machine-id.

Namespace System.Management

    Public Class ObjectQuery
        Friend ClassName As String
    End Class

    Public Class SelectQuery
        Inherits ObjectQuery

        Public Sub New(className As String)
            Me.ClassName = className
        End Sub
    End Class

    Public Class ManagementBaseObject
        Friend ReadOnly Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                ' An unknown property name throws KeyNotFoundException in this stub, unlike
                ' System.Management, which throws ManagementException.
                Return Properties(propertyName)
            End Get
        End Property
    End Class

    Public Class ManagementObject
        Inherits ManagementBaseObject
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly query As ObjectQuery

        Public Sub New(query As ObjectQuery)
            Me.query = query
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim found As New List(Of ManagementObject)
            Dim id As String = IO.File.ReadAllText("/etc/machine-id").Trim()
            Dim item As New ManagementObject
            ' Any other class name gives an empty collection here, whereas real WMI raises a
            ' ManagementException for an invalid class.
            Select Case query.ClassName.ToLowerInvariant()
                Case "win32_processor"
                    item.Properties("processorId") = id
                    found.Add(item)
                Case "win32_operatingsystem"
                    item.Properties("SerialNumber") = id
                    found.Add(item)
            End Select
            Return New ManagementObjectCollection(found)
        End Function
    End Class

    Public Class ManagementObjectCollection
        Private ReadOnly items As List(Of ManagementObject)

        Friend Sub New(items As List(Of ManagementObject))
            Me.items = items
        End Sub

        Public Function GetEnumerator() As ManagementObjectEnumerator
            Return New ManagementObjectEnumerator(items.GetEnumerator())
        End Function

        Public Class ManagementObjectEnumerator
            Implements IDisposable

            Private inner As List(Of ManagementObject).Enumerator

            Friend Sub New(inner As List(Of ManagementObject).Enumerator)
                Me.inner = inner
            End Sub

            Public Function MoveNext() As Boolean
                Return inner.MoveNext()
            End Function

            Public ReadOnly Property Current As ManagementBaseObject
                Get
                    Return inner.Current
                End Get
            End Property

            Public Sub Dispose() Implements IDisposable.Dispose
            End Sub
        End Class
    End Class

End Namespace
