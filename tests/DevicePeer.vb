''' <summary>
''' A device on a loopback port that answers every request with the given pieces, each written as
''' a segment of its own, and is Closed when the other end closes the link.
''' </summary>
Public Class DevicePeer
    Public ReadOnly Port As Integer
    Public ReadOnly Closed As New Threading.ManualResetEvent(False)

    Public Sub New(ParamArray pieces As String())
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        Dim t As New Threading.Thread(
            Sub()
                Dim client = listener.AcceptTcpClient(), buf(255) As Byte
                client.NoDelay = True
                Dim peer = client.GetStream()
                While peer.Read(buf, 0, buf.Length) > 0
                    For i = 0 To pieces.Length - 1
                        If i > 0 Then Threading.Thread.Sleep(50)
                        Dim bytes = Text.Encoding.ASCII.GetBytes(pieces(i))
                        peer.Write(bytes, 0, bytes.Length)
                    Next
                End While
                Closed.Set()
            End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Function Connect() As Net.Sockets.NetworkStream
        Return New Net.Sockets.TcpClient("127.0.0.1", Port).GetStream()
    End Function
End Class
