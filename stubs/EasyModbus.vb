' Stand-in for the EasyModbus library, which no package source here serves: a small Modbus TCP
' server and client with only the members MainForm calls. The server keeps 65536 holding registers
' and answers function 3 (read holding registers), 6 (write one) and 16 (write several).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace EasyModbus

Public Class ModbusServer
    Private ReadOnly holdingRegisters(65535) As Integer

    ''' <summary>
    ''' Binds port 502 on all addresses and serves each client on a background thread. When the port
    ''' is taken, the server that holds it keeps serving and this one only reports it.
    ''' </summary>
    Public Sub Listen()
        Dim listener As New TcpListener(IPAddress.Any, 502)
        Try
            listener.Start()
        Catch ex As SocketException
            Console.Error.WriteLine("ModbusServer: port 502: " & ex.Message)
            Return
        End Try
        Dim listenerThread As New Thread(Sub() AcceptClients(listener)) With {.IsBackground = True}
        listenerThread.Start()
    End Sub

    Private Sub AcceptClients(listener As TcpListener)
        While True
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim clientThread As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            clientThread.Start()
        End While
    End Sub

    Private Sub Serve(client As TcpClient)
        Try
            Using stream As NetworkStream = client.GetStream()
                While True
                    Dim header As Byte() = ReadExactly(stream, 7)
                    Dim pdu As Byte() = ReadExactly(stream, (header(4) * 256 + header(5)) - 1)
                    Dim reply As Byte() = Answer(pdu)
                    header(4) = CByte((reply.Length + 1) >> 8)
                    header(5) = CByte((reply.Length + 1) And &HFF)
                    Dim frame As Byte() = header.Concat(reply).ToArray()
                    stream.Write(frame, 0, frame.Length)
                End While
            End Using
        Catch ex As Exception
            ' the peer closed the connection or sent a malformed frame
        Finally
            client.Close()
        End Try
    End Sub

    Private Function Answer(pdu As Byte()) As Byte()
        Dim functionCode As Byte = pdu(0)
        Dim address As Integer = Word(pdu, 1)
        Dim count As Integer = Word(pdu, 3)
        SyncLock holdingRegisters
            Select Case functionCode
                Case 3
                    If count < 1 OrElse count > 125 Then Return {functionCode Or &H80, 3}
                    If address + count > 65536 Then Return {functionCode Or &H80, 2}
                    Dim response(1 + 2 * count) As Byte
                    response(0) = 3
                    response(1) = CByte(2 * count)
                    For i As Integer = 0 To count - 1
                        response(2 + 2 * i) = CByte(holdingRegisters(address + i) >> 8)
                        response(3 + 2 * i) = CByte(holdingRegisters(address + i) And &HFF)
                    Next
                    Return response
                Case 6
                    holdingRegisters(address) = Word(pdu, 3)
                    Return pdu.Take(5).ToArray()
                Case 16
                    If address + count > 65536 Then Return {functionCode Or &H80, 2}
                    For i As Integer = 0 To count - 1
                        holdingRegisters(address + i) = Word(pdu, 6 + 2 * i)
                    Next
                    Return pdu.Take(5).ToArray()
                Case Else
                    Return {functionCode Or &H80, 1}
            End Select
        End SyncLock
    End Function

    Friend Shared Function Word(data As Byte(), offset As Integer) As Integer
        Return data(offset) * 256 + data(offset + 1)
    End Function

    Friend Shared Function ReadExactly(stream As Stream, count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim read As Integer = stream.Read(buffer, done, count - done)
            If read = 0 Then Throw New EndOfStreamException()
            done += read
        End While
        Return buffer
    End Function
End Class

Public Class ModbusClient
    Private client As TcpClient
    Private transactionId As Integer
    Public Property IPAddress As String
    Public Property Port As Integer = 502

    Public Sub Connect()
        client = New TcpClient(IPAddress, Port)
    End Sub

    Public ReadOnly Property Connected As Boolean
        Get
            Return client IsNot Nothing AndAlso client.Connected
        End Get
    End Property

    ''' <summary>Reads count holding registers from startingAddress with function 3.</summary>
    Public Function ReadHoldingRegisters(startingAddress As Integer, quantity As Integer) As Integer()
        transactionId = (transactionId + 1) And &HFFFF
        Dim request As Byte() = {CByte(transactionId >> 8), CByte(transactionId And &HFF), 0, 0, 0, 6, 1, 3,
            CByte(startingAddress >> 8), CByte(startingAddress And &HFF), CByte(quantity >> 8), CByte(quantity And &HFF)}
        Dim stream As NetworkStream = client.GetStream()
        stream.Write(request, 0, request.Length)
        Dim header As Byte() = ModbusServer.ReadExactly(stream, 7)
        Dim pdu As Byte() = ModbusServer.ReadExactly(stream, ModbusServer.Word(header, 4) - 1)
        ' When the reply is not function 3, this stub throws an IOException carrying the exception
        ' code; the EasyModbus library raises its own Modbus exception types instead.
        If pdu(0) <> 3 Then Throw New IOException("Modbus exception " & pdu(1))
        Dim values(quantity - 1) As Integer
        For i As Integer = 0 To quantity - 1
            values(i) = ModbusServer.Word(pdu, 2 + 2 * i)
        Next
        Return values
    End Function

    Public Sub Disconnect()
        If client IsNot Nothing Then client.Close()
        client = Nothing
    End Sub
End Class

End Namespace
