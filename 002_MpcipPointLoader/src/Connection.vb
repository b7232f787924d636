''' <summary>
''' The library instance and the one TCP link that Form1's buttons share.
''' </summary>
Module Connection
    Public MPCIP As New GarneLio.MPCIP
    Public TcpClientA As System.Net.Sockets.TcpClient
    Public MyStreamA As System.Net.Sockets.NetworkStream
End Module
