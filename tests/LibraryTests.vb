''' <summary>Every job of the library's MPCIP class, on the controller stand-in.</summary>
Public Class LibraryTests
    Private ReadOnly Stub As New ControllerStub.Controller(0)
    Private ReadOnly Link As New GarneLio.MPCIP
    ''' <summary>
    ''' Declared after Stub because its initializer needs Stub.Port, and fields are initialized in
    ''' declaration order.
    ''' </summary>
    Private ReadOnly Strm As Net.Sockets.NetworkStream = New Net.Sockets.TcpClient("127.0.0.1", Stub.Port).GetStream()
    Private res As Integer

    Public Sub New()
        ' Message boxes stay off so failures come back as return codes;
        ' LinkSettingsReachStreamPauseAndMessageBoxes turns them back on.
        Link.dll_msgbox_enabled(False, res)
    End Sub

    <Fact>
    Public Sub VersionsComeFromLibraryAndController()
        Dim dll = "", fw = "", ip = ""
        ' A return value of 1 means success for each call.
        Assert.Equal(1, Link.get_dll_ver(dll, res))
        Assert.Equal(1, Link.get_fw_ver(Strm, fw, res))
        Assert.Equal(1, Link.get_fw_IP(Strm, ip, res))
        ' The IP is the Stub's local end of this link, which is loopback.
        Assert.Equal({"8020", ControllerStub.Controller.FirmwareVersion, "127.0.0.1"}, {dll, fw, ip})
    End Sub

    <Fact>
    Public Sub LinkSettingsReachStreamPauseAndMessageBoxes()
        Assert.Equal(1, Link.set_stream_timout(Strm, 1500, 2500, res))
        Assert.Equal({1500, 2500}, {Strm.WriteTimeout, Strm.ReadTimeout})
        Link.set_dll_sleep(300, res)
        Dim watch = Stopwatch.StartNew()
        Link.reset_awdt(Strm, res)
        ' With a 300 ms pause set, the next call must take at least that long; the 5000 only
        ' bounds a stall.
        Assert.InRange(watch.ElapsedMilliseconds, 300, 5000)
        Using dialogs As New DialogAnswerer
            ' Reconnects register again: the 18th registration reuses the oldest slot.
            For n = 1 To 17
                Link.set_stream_ID(Strm, "Old " & n, res)
            Next
            Assert.Equal(1, Link.set_stream_ID(Strm, "Robot A", res))
            Link.dll_msgbox_enabled(True, res)
            ' Bit 40 is outside 0 to 31, so the Stub answers with its error number, which comes
            ' back as the return value and in a message headed by the latest name.
            Assert.Equal(ControllerStub.Controller.ErrorNumber, Link.b_on(Strm, 40, res))
            Assert.Equal("Robot A" & vbCrLf & "B_ON error" & vbCrLf & ControllerStub.Controller.ErrorNumber, Assert.Single(dialogs.Messages))
        End Using
    End Sub

    <Fact>
    Public Sub WatchdogCountsWholeSecondsSinceReset()
        ' Starts at -5 so the test shows the value was overwritten.
        Dim cnt = -5
        Assert.Equal(1, Link.reset_awdt(Strm, res))
        Assert.Equal(1, Link.read_wdtc(Strm, cnt, res))
        Assert.Equal(0, cnt)
        Threading.Thread.Sleep(1100)
        Link.read_wdtc(Strm, cnt, res)
        ' The Stub reports whole seconds by integer division, so 1100 ms reads 1.
        Assert.Equal(1, cnt)
    End Sub

    <Fact>
    Public Sub ControllerCommandsAnswerTrimmed()
        Dim ans = "", ans1 = ""
        Assert.Equal(1, Link.mpc_cmd(Strm, " VER ", ans, res))
        Assert.Equal(1, Link.mpc_cmd1(Strm, "RUN 1", ans1, res))
        ' Bc echoes the text plus CrLf; the expected answers have the spaces and the line break
        ' trimmed.
        Assert.Equal({"VER", "RUN 1"}, {ans, ans1})
    End Sub

    <Fact>
    Public Sub MewnetTimeoutGoesOutAsWholeSecondsHalvesToEven()
        ' 1500 ms and 2500 ms both reach the Stub as 2, because 1.5 and 2.5 round half to even.
        Assert.Equal(1, Link.set_mewnet_tmout(Strm, 1500, res))
        Assert.Equal(2, Stub.MewnetTimeout)
        Link.set_mewnet_tmout(Strm, 2500, res)
        Assert.Equal(2, Stub.MewnetTimeout)
    End Sub

    <Fact>
    Public Sub DataMemoryWordsReadBackWhatWasWritten()
        Dim dt = 0, blk = 0
        ' A negative long round-trips at Size_Lng.
        Assert.Equal(1, Link.mbk_write(Strm, -123456, 500, Link.Size_Lng, res))
        Assert.Equal(1, Link.mbk_read(Strm, 500, Link.Size_Lng, dt, res))
        Assert.Equal(1, Link.mbk_out(Strm, 77, 600, Link.Size_Wrd, res))
        Assert.Equal(1, Link.mbk_in(Strm, 600, Link.Size_Wrd, blk, res))
        Assert.Equal({-123456, 77}, {dt, blk})
    End Sub

    <Fact>
    Public Sub InputAndOutputWordsReadTheOutputWord()
        Dim rio = 0, mio = 0
        Link.b_out(Strm, &H5A, res)
        ' Both reads are expected to return the output word &H5A.
        Assert.Equal(1, Link.read_rio(Strm, 0, Link.Size_Int, rio, res))
        Assert.Equal(1, Link.read_mio(Strm, 0, Link.Size_Int, mio, res))
        Assert.Equal({&H5A, &H5A}, {rio, mio})
    End Sub

    <Fact>
    Public Sub DataMemoryBitsSetClearAndRead()
        Dim onBit = 0, offBit = 0
        Assert.Equal(1, Link.mbk_on(Strm, 120, res))
        Link.mbk_on(Strm, 121, res)
        Assert.Equal(1, Link.mbk_off(Strm, 121, res))
        Assert.Equal(1, Link.mbk_sw(Strm, 120, onBit, res))
        Link.mbk_sw(Strm, 121, offBit, res)
        Assert.Equal({1, 0}, {onBit, offBit})
    End Sub

    <Fact>
    Public Sub OutputBitsReadBackThroughTheInputs()
        Dim sw = 0, lsw = 0, offSw = 0, word = 0
        Assert.Equal(1, Link.b_out(Strm, &H50, res))
        Assert.Equal(1, Link.b_on(Strm, 3, res))
        Assert.Equal(1, Link.b_off(Strm, 4, res))
        Assert.Equal(1, Link.b_sw(Strm, 3, sw, res))
        Assert.Equal(1, Link.b_lsw(Strm, 6, lsw, res))
        Link.b_sw(Strm, 4, offSw, res)
        Assert.Equal(1, Link.b_in(Strm, word, res))
        ' &H50 sets bits 4 and 6, b_on 3 makes &H58 and b_off 4 makes &H48; because the Stub wires
        ' inputs to outputs, bits 3 and 6 read 1 and bit 4 reads 0.
        Assert.Equal({1, 1, 0, &H48}, {sw, lsw, offSw, word})
    End Sub

    <Fact>
    Public Sub TemperatureAndHumidityFromRawHex()
        Dim temp, humi As Double
        Stub.TempRaw = 5000
        Stub.HumiRaw = 2000
        ' The Stub sends 5000 and 2000 as hex 1388 and 07D0; the expected readings are compared to
        ' six decimal places.
        Assert.Equal(1, Link.temp_measure(Strm, temp, humi, res))
        Assert.Equal(10.34, temp, 6)
        Assert.Equal(65.8, humi, 6)
    End Sub

    <Fact>
    Public Sub LcdShowsMessageOnOffAndClear()
        Dim before = Console.Out, shown As New IO.StringWriter
        ' The Stub runs in this process and prints LCD actions to the console, so redirecting
        ' Console.Out captures them; Finally restores it even when an assertion fails.
        Console.SetOut(shown)
        Try
            Assert.Equal(1, Link.lcd_enabled(Strm, True, res))
            Assert.Equal(1, Link.lcd_message(Strm, "Hello", res))
            Assert.Equal(1, Link.lcd_clear(Strm, res))
            Link.lcd_enabled(Strm, False, res)
        Finally
            Console.SetOut(before)
        End Try
        ' The trailing empty item comes from the newline after the last line.
        Assert.Equal({"LCD on", "LCD: Hello", "LCD cleared", "LCD off", ""}, shown.ToString.Split({vbCrLf, vbLf}, StringSplitOptions.None))
    End Sub

    <Fact>
    Public Sub DeviceErrorReturnsItsNumberWithTheDocumentedValues()
        ' Each output starts at a marker value, so the expected results show which outputs the
        ' library resets on a device error and which it leaves alone.
        Dim device = New DevicePeer("?E-7" & vbNullChar).Connect(), cnt = 5, dt = 5, word = 5, mem = 5, temp = 5.0, humi = 5.0, ver = "x", ans = "kept"
        Assert.Equal(-7, Link.read_wdtc(device, cnt, res))
        Assert.Equal(-7, Link.b_sw(device, 1, dt, res))
        Assert.Equal(-7, Link.b_in(device, word, res))
        Assert.Equal(-7, Link.temp_measure(device, temp, humi, res))
        Assert.Equal(-7, Link.mbk_read(device, 1, Link.Size_Wrd, mem, res))
        Assert.Equal(-7, Link.get_fw_ver(device, ver, res))
        Assert.Equal(-7, Link.mpc_cmd(device, "X", ans, res))
        ' res holds the error number of the last call.
        Assert.Equal(-7, res)
        Assert.Equal({-1, -1, 16, 0}, {cnt, dt, word, mem})
        Assert.Equal({999.0, 999.0}, {temp, humi})
        Assert.Equal({"", "kept"}, {ver, ans})
    End Sub

    <Fact>
    Public Sub ReplySplitAcrossSegmentsIsReadWhole()
        ' The reply arrives as two segments 50 ms apart; the second read, answered the same way,
        ' shows that nothing was left over from the first.
        Dim device = New DevicePeer("BS12", "345" & vbNullChar).Connect(), first = 0, second = 0
        Assert.Equal(1, Link.mbk_read(device, 1, Link.Size_Wrd, first, res))
        Assert.Equal(1, Link.mbk_read(device, 1, Link.Size_Wrd, second, res))
        Assert.Equal({12345, 12345}, {first, second})
    End Sub

    <Fact>
    Public Sub BrokenStreamReturnsMinus256()
        Dim cnt = 5, mem = 5, temp = 5.0, humi = 5.0
        ' NetworkStream refuses a zero timeout, and that failure is expected to return -256, as
        ' the closed stream below does.
        Assert.Equal(-256, Link.set_stream_timout(Strm, 0, 0, res))
        Strm.Close()
        Assert.Equal(-256, Link.read_wdtc(Strm, cnt, res))
        Assert.Equal(-256, Link.mbk_read(Strm, 1, Link.Size_Wrd, mem, res))
        Assert.Equal(-256, Link.temp_measure(Strm, temp, humi, res))
        Assert.Equal(-256, res)
        ' Unlike the device error case, only the watchdog count is reset to -1; the memory word
        ' and the readings keep their markers.
        Assert.Equal({-1, 5}, {cnt, mem})
        Assert.Equal({5.0, 5.0}, {temp, humi})
    End Sub
End Class
