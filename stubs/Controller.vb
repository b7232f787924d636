''' <summary>
''' Stand-in for the motion controller that MPCIP talks to, a device these machines lack. It
''' listens on 127.0.0.1 and answers the two-letter requests from one in-memory state that all
''' connections share. Start: ControllerStub.exe [port] [raw temperature] [raw humidity].
''' </summary>
Public Class Controller
    ''' <summary>The error number of every failure reply: unknown request or bad arguments.</summary>
    Public Const ErrorNumber As Integer = -99
    Public Const FirmwareVersion As String = "STUB-1.00"
    ''' <summary>Raw sensor values that BH reports as hex.</summary>
    Public TempRaw As Integer = 6699
    Public HumiRaw As Integer = 1000
    Public MewnetTimeout As Integer

    ' Number of arguments each request takes; Bc, Bz and BD take text instead.
    Private Shared ReadOnly ArgCount As New Dictionary(Of String, Integer) From {
        {"BW", 3}, {"BT", 3}, {"BR", 2}, {"BI", 2}, {"Bx", 2}, {"By", 2}, {"BN", 1}, {"BF", 1},
        {"BS", 1}, {"BJ", 1}, {"BK", 1}, {"BL", 1}, {"BA", 1}, {"BP", 1}, {"BM", 1}, {"BE", 1},
        {"BV", 0}, {"BY", 0}, {"BQ", 0}, {"BU", 0}, {"BB", 0}, {"BH", 0}, {"BC", 0}}
    ' Point table cells are kept in the same memory, above every word address.
    Private Const PointTable As Long = &H100000000L
    Private ReadOnly Memory As New Dictionary(Of Long, Integer)
    Private ReadOnly MemoryBits As New HashSet(Of Integer)
    Private Outputs As Integer
    Private ReadOnly Watchdog As Stopwatch = Stopwatch.StartNew()
    Private ReadOnly Listener As TcpListener

    Public Sub New(port As Integer)
        Listener = New TcpListener(IPAddress.Loopback, port)
        Listener.Start()
        Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(Listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Shared Sub Main(args As String())
        Dim stub As New Controller(If(args.Length > 0, CInt(args(0)), 50001))
        If args.Length > 1 Then stub.TempRaw = CInt(args(1))
        If args.Length > 2 Then stub.HumiRaw = CInt(args(2))
        Console.WriteLine("Controller stand-in listening on 127.0.0.1:" & stub.Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Private Sub AcceptLoop()
        Do
            Dim client = Listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ''' <summary>Answers each NUL-terminated request with one write.</summary>
    Private Sub Serve(client As TcpClient)
        Dim local = CType(client.Client.LocalEndPoint, IPEndPoint).Address.ToString
        Dim strm = client.GetStream()
        Dim buf(4095) As Byte
        Dim request As New List(Of Byte)
        Try
            Do
                Dim n = strm.Read(buf, 0, buf.Length)
                If n = 0 Then Exit Do
                For i = 0 To n - 1
                    If buf(i) <> 0 Then
                        request.Add(buf(i))
                        Continue For
                    End If
                    Dim reply = Encoding.Default.GetBytes(Answer(Encoding.Default.GetString(request.ToArray()), local) & vbNullChar)
                    strm.Write(reply, 0, reply.Length)
                    request.Clear()
                Next
            Loop
        Catch ex As IO.IOException
        End Try
        client.Close()
    End Sub

    ''' <summary>Byte 0 echoes the request's first letter, byte 1 is S or E, then the payload.</summary>
    Private Function Answer(request As String, local As String) As String
        Dim payload As String = Nothing
        If request.Length >= 2 Then
            SyncLock Memory
                payload = Run(request.Substring(0, 2), request.Substring(2), local)
            End SyncLock
        End If
        If payload Is Nothing Then Return "?E" & ErrorNumber
        Return request(0) & "S" & payload
    End Function

    ''' <summary>Does one request; Nothing means a failure reply.</summary>
    Private Function Run(code As String, text As String, local As String) As String
        Select Case code
            Case "Bc", "Bz"
                Return text & vbCrLf
            Case "BD"
                Console.WriteLine("LCD: " & text)
                Return ""
        End Select
        Dim a As New List(Of Integer)
        If text <> "" Then
            For Each s In text.Split(","c)
                Dim v As Integer
                If Not Integer.TryParse(s, v) Then Return Nothing
                a.Add(v)
            Next
        End If
        If Not ArgCount.ContainsKey(code) OrElse ArgCount(code) <> a.Count Then Return Nothing
        If {"BJ", "BK", "BA", "BP"}.Contains(code) AndAlso (a(0) < 0 OrElse a(0) > 31) Then Return Nothing
        Select Case code
            Case "BW", "BT"
                Memory(Address(a(1))) = a(0)
            Case "BR", "BI"
                Return Peek(Address(a(0))).ToString
            Case "BN"
                MemoryBits.Add(a(0))
            Case "BF"
                MemoryBits.Remove(a(0))
            Case "BS"
                Return If(MemoryBits.Contains(a(0)), "1", "0")
            Case "BJ"
                Outputs = Outputs Or (1 << a(0))
            Case "BK"
                Outputs = Outputs And Not (1 << a(0))
            Case "BL"
                Outputs = a(0)
            Case "BA", "BP"
                ' Inputs are wired to outputs.
                Return ((Outputs >> a(0)) And 1).ToString
            Case "BB", "Bx", "By"
                Return Outputs.ToString
            Case "BM"
                MewnetTimeout = a(0)
            Case "BE"
                Console.WriteLine(If(a(0) = 0, "LCD off", "LCD on"))
            Case "BC"
                Console.WriteLine("LCD cleared")
            Case "BV"
                Return FirmwareVersion
            Case "BY"
                Return local
            Case "BQ"
                Return (Watchdog.ElapsedMilliseconds \ 1000).ToString
            Case "BU"
                Watchdog.Restart()
            Case "BH"
                Return TempRaw.ToString("X4") & ", " & HumiRaw.ToString("X4")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Addresses 30000 to 30799 are a window onto the point table: 8 words a point, starting at
    ''' the point number held in word 8143.
    ''' </summary>
    Private Function Address(adr As Integer) As Long
        If adr < 30000 OrElse adr > 30799 Then Return adr
        Return PointTable + (Peek(8143) + (adr - 30000) \ 8) * 8L + (adr - 30000) Mod 8
    End Function

    Private Function Peek(key As Long) As Integer
        Dim v As Integer
        Memory.TryGetValue(key, v)
        Return v
    End Function
End Class
