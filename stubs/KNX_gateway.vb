' Stand-in for the maker's KNX gateway library and the KNX bus device behind it, which can't be
' had here. Its licence check always refuses, so it runs in demo mode: the bus lives in memory and
' is shared by every open connection in the process.

Namespace KNX_gateway

    Public Class KNX_connection

        Private Shared lastTelegram As New Dictionary(Of String, Object)
        Private Shared openConnections As New List(Of KNX_connection)

        Private demo As Boolean = True

        Public Event KNX_event(ByVal address As String, ByVal data As Object)

        Public Function open(ByVal application As String, ByVal productFamily As String, ByVal product As String, ByVal flag As Boolean) As String
            demo = Not licenceValid(product)
            If Not openConnections.Contains(Me) Then openConnections.Add(Me)
            If demo Then
                Return "Demo mode: no licence for " & productFamily & " (" & product & ")"
            End If
            Return "Connected"
        End Function

        ' There is no licence server here: the check always refuses.
        Private Function licenceValid(ByVal product As String) As Boolean
            Return False
        End Function

        Public Function getDemo() As Boolean
            Return demo
        End Function

        Public Sub close()
            openConnections.Remove(Me)
        End Sub

        ' An address that nothing has written gives no answer on the bus, as a read time-out.
        Public Function read(ByVal address As String) As Object
            If Not lastTelegram.ContainsKey(address) Then
                Throw New TimeoutException("No answer from group address " & address)
            End If
            Return lastTelegram(address)
        End Function

        ' With bit True the value is the text "0" or "1" and goes out as one byte; else it is the
        ' Byte() of a data-point conversion.
        Public Sub write(ByVal address As String, ByVal value As Object, ByVal bit As Boolean)
            Dim data As Byte() = If(bit, New Byte() {CByte(value)}, CType(value, Byte()))
            lastTelegram(address) = data
            For Each connection As KNX_connection In openConnections.ToArray()
                connection.receive(address, data)
            Next
        End Sub

        Private Sub receive(ByVal address As String, ByVal data As Object)
            RaiseEvent KNX_event(address, data)
        End Sub

    End Class

End Namespace
