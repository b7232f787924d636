''' <summary>
''' Example of the MPCIP library: connects to the controller at the address and port given as
''' arguments and shows a handful of calls at work.
''' </summary>
Module Program
    Sub Main(args As String())
        ' Both the address and the port are required; a port that is not a number makes CInt throw
        ' before any link is opened.
        If args.Length < 2 Then
            Console.WriteLine("usage: Example.exe address port")
            Return
        End If
        Dim link As New GarneLio.MPCIP
        ' TcpClient connects in its constructor, so an unreachable controller fails here, and this
        ' one stream goes to every call below.
        Dim strm = New System.Net.Sockets.TcpClient(args(0), CInt(args(1))).GetStream()
        Dim res As Integer, text As String = "", value As Integer, temp As Double, humi As Double

        ' Switching message boxes off first means a failing call shows up only as its result code
        ' in res, not as a dialog.
        link.dll_msgbox_enabled(False, res)
        link.set_stream_ID(strm, args(0), res)
        link.set_stream_timout(strm, 5000, 5000, res)

        link.get_dll_ver(text, res)
        Console.WriteLine("Library version: " & text)
        link.get_fw_ver(strm, text, res)
        Console.WriteLine("Firmware version: " & text & " (result " & res & ")")
        link.get_fw_IP(strm, text, res)
        Console.WriteLine("Firmware IP address: " & text & " (result " & res & ")")

        link.mbk_write(strm, 12345, 100, link.Size_Wrd, res)
        ' The word is read back with the same size it was written with.
        link.mbk_read(strm, 100, link.Size_Wrd, value, res)
        Console.WriteLine("Word 100 written 12345, read back: " & value & " (result " & res & ")")

        link.b_on(strm, 2, res)
        link.b_sw(strm, 2, value, res)
        Console.WriteLine("Output bit 2 on, input bit 2 reads: " & value & " (result " & res & ")")

        link.temp_measure(strm, temp, humi, res)
        Console.WriteLine("Temperature: " & temp.ToString("0.00") & " C, humidity: " & humi.ToString("0.0") & " %RH (result " & res & ")")

        link.lcd_message(strm, "Hello from MPCIP", res)
        Console.WriteLine("LCD message sent (result " & res & ")")
    End Sub
End Module
