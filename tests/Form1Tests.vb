<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Drives the real Form1 against the controller stand-in.</summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Port 0 lets the system choose a free port, read back through Stub.Port; each test gets a
    ''' fresh Stub whose memory starts empty.
    ''' </summary>
    Private ReadOnly Stub As New ControllerStub.Controller(0)
    Private ReadOnly Form As New MpcipPointLoader.Form1
    ''' <summary>
    ''' Its timer runs on this thread, so a dialog opened modally by a button click is answered from
    ''' inside that dialog's message loop while PerformClick waits.
    ''' </summary>
    Private ReadOnly Dialogs As New DialogAnswerer

    Public Sub New()
        Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dialogs.Dispose()
        Form.Dispose()
    End Sub

    Private Function Find(name As String) As Control
        ' Searches nested controls too and takes the first match; a name that is not found throws.
        Return Form.Controls.Find(name, True)(0)
    End Function

    Private Function Status(n As Integer) As String
        Return CType(Find("StatusStrip1"), StatusStrip).Items("ToolStripStatusLabel" & n).Text
    End Function

    Private Sub Click(name As String)
        CType(Find(name), Button).PerformClick()
    End Sub

    Private Sub Connect(port As Integer)
        Find("ComboBox1").Text = "127.0.0.1"
        Find("ComboBox2").Text = port.ToString
        Click("Button1")
    End Sub

    ''' <summary>Reads a word of the stand-in's data memory over a link of its own.</summary>
    Private Function StubWord(adr As Integer, Optional firstPoint As Integer = 0) As Integer
        ' When firstPoint is given, word 8143 is set first so addresses 30000 to 30799 open onto
        ' that point: firstPoint 11 and address 30002 reach table cell (11 + 0) * 8 + 2 = 90.
        Dim link As New GarneLio.MPCIP, strm = New Net.Sockets.TcpClient("127.0.0.1", Stub.Port).GetStream(), dt = 0, res = 0
        If firstPoint > 0 Then link.mbk_write(strm, firstPoint, 8143, link.Size_Wrd, res)
        link.mbk_read(strm, adr, link.Size_Lng, dt, res)
        Return dt
    End Function

    ''' <summary>Names a new .P2K file for the dialog, written with the lines if any are given.</summary>
    Private Function GiveFile(ParamArray lines As String()) As String
        ' A fresh name in the temp folder on each call; with no lines nothing is created, so the
        ' file is left for the form to write.
        Dialogs.FileToGive = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString & ".P2K")
        If lines.Length > 0 Then IO.File.WriteAllLines(Dialogs.FileToGive, lines, Text.Encoding.GetEncoding("shift_jis"))
        Return Dialogs.FileToGive
    End Function

    Private Shared Function SetpLines(first As Integer, count As Integer) As String()
        ' Point n gives the values n, -n, n * 1000 and 7, so n = 11 makes "SETP 11  11 -11 11000
        ' 7", with two spaces after the point number.
        Return Enumerable.Range(first, count).Select(Function(n) "SETP " & n & "  " & n & " " & -n & " " & n * 1000 & " 7").ToArray()
    End Function

    <Fact>
    Public Sub StartOffersAddressesAndPortsWithTransferGroupsDisabled()
        Assert.Equal({"192.168.0.110", "192.168.0.117"}, CType(Find("ComboBox1"), ComboBox).Items.Cast(Of String)())
        Assert.Equal({"50001", "50002"}, CType(Find("ComboBox2"), ComboBox).Items.Cast(Of String)())
        Assert.False(Find("GroupBox1").Enabled)
        Assert.False(Find("GroupBox2").Enabled)
    End Sub

    <Fact>
    Public Sub ConnectShowsVersionsAndUnlocksTransfers()
        Connect(Stub.Port)
        Assert.Equal({"Connect", "MPC-IP FW Ver " & ControllerStub.Controller.FirmwareVersion, "MPCIP DLL Ver 8020"}, {Status(1), Status(2), Status(3)})
        Assert.True(Find("GroupBox1").Enabled AndAlso Find("GroupBox2").Enabled)
        Assert.False(Find("Button1").Enabled OrElse Find("ComboBox1").Enabled OrElse Find("ComboBox2").Enabled)
        ' The connect step is expected to have sent a MEWNET timeout that the Stub stores as 2.
        Assert.Equal(2, Stub.MewnetTimeout)
    End Sub

    <Fact>
    Public Sub ConnectToClosedPortShowsErrorAndKeepsTransfersDisabled()
        ' Binding a listener and stopping it yields a port that nothing listens on, so the
        ' connection is refused.
        Dim unused As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        unused.Start()
        Dim port = CType(unused.LocalEndpoint, Net.IPEndPoint).Port
        unused.Stop()
        Connect(port)
        Assert.StartsWith("Error " & vbCrLf, Assert.Single(Dialogs.Messages))
        Assert.False(Find("GroupBox1").Enabled OrElse Find("GroupBox2").Enabled)
        Assert.True(Find("Button1").Enabled)
    End Sub

    <Fact>
    Public Sub ConnectFailingAfterTheLinkOpensClosesTheLink()
        ' Every request is answered with error -7, and the expected message names set_mewnet_tmout
        ' as the call that failed after the link opened.
        Dim device As New DevicePeer("?E-7" & vbNullChar)
        Connect(device.Port)
        Assert.Equal("Error " & vbCrLf & "set_mewnet_tmout (-7)", Assert.Single(Dialogs.Messages))
        Assert.True(device.Closed.WaitOne(5000))
        Assert.True(Find("Button1").Enabled)
    End Sub

    <Fact>
    Public Sub PloadWritesEveryPointIncludingTheLastPartBlock()
        Connect(Stub.Port)
        GiveFile(SetpLines(11, 7))
        Click("Button3")
        Assert.StartsWith("Point Data Loaded", Assert.Single(Dialogs.Messages))
        For Each n In Enumerable.Range(11, 7)
            ' Each point's four values are expected at offsets 0, 2, 4 and 6 of its 8-word block,
            ' reached by setting word 8143 to n.
            Assert.Equal({n, -n, n * 1000, 7}, {0, 2, 4, 6}.Select(Function(v) StubWord(30000 + v, n)))
        Next
    End Sub

    <Fact>
    Public Sub PloadRefusesNonConsecutivePointsAndWritesNothing()
        Connect(Stub.Port)
        GiveFile("SETP 1  1 1 1 1", "SETP 2  2 2 2 2", "SETP 5  5 5 5 5")
        Click("Button3")
        Assert.EndsWith("は点番号が不連続なので読み込めません。" & vbCrLf, Assert.Single(Dialogs.Messages))
        ' Word 8143 still reads 0, the value of a Stub word that was never written.
        Assert.Equal(0, StubWord(8143))
    End Sub

    <Fact>
    Public Sub PsaveReadsBackTheLoadedPointsAndZerosElsewhere()
        Connect(Stub.Port)
        GiveFile(SetpLines(11, 7))
        Click("Button3")
        Dim saved = GiveFile()
        Click("Button2")
        ' There are 100 lines for points 1 to 100, where indexes 10 to 16 (points 11 to 17) keep
        ' the loaded values; for example, index 0 becomes "SETP 1  0 0 0 0". Every line ends in
        ' CrLf.
        Dim expected = String.Concat(SetpLines(1, 100).Select(Function(l, i) If(i >= 10 AndAlso i < 17, l, "SETP " & i + 1 & "  0 0 0 0") & vbCrLf))
        Assert.Equal(expected, IO.File.ReadAllText(saved, Text.Encoding.GetEncoding("shift_jis")))
        Assert.Equal(expected, Find("TextBox1").Text)
        ' The test checks the last message because the load message comes before the save one.
        Assert.StartsWith("Point Data Saved", Dialogs.Messages.Last())
    End Sub
End Class
