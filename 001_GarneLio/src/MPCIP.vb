' Speaks a text request/reply protocol over NetworkStreams that the caller opens, owns and closes;
' no method here opens or closes a stream. Each device method builds its request, writes it, lets
' read_reply collect bytes up to a NUL, then reads byte 1 as the status and bytes from index 2 up
' to that NUL as the payload. Each returns Success_ret, the payload parsed with Val, or
' Exception_ret, and copies that value into its res argument. The instance holds the state all
' calls share: the stream-to-ID table used only to label message boxes, the two message flags, and
' the sleep time. Replies are matched to requests only by order, so calls on one stream must not
' overlap, and set_stream_timout should come first if a silent device must not block a read
' indefinitely.
Imports System.Threading
Imports System.Net.Sockets
Imports System.IO
''' <summary>
''' Client for one controller protocol over caller-owned NetworkStreams. Each device call writes one
''' NUL-terminated ASCII request, reads the reply up to its NUL, decodes it, and then pauses for
''' Slp_Time milliseconds. A request is two letters followed by decimal arguments separated by
''' commas.
''' </summary>
Public Class MPCIP
    Public Size_Int As Integer = 2 'データサイズ（単位：バイト）16ビット
    Public Size_Wrd As Integer = 4 'データサイズ（単位：バイト）32ビット
    Public Size_Lng As Integer = 8 'データサイズ（単位：バイト）64ビット

    ''' <summary>
    ''' Seventeen slots (indices 0 to 16) that pair a registered stream with its ID. set_stream_ID
    ''' fills them and assoc_check searches them by reference. They only feed message box text and
    ''' never change what is sent or received.
    ''' </summary>
    Dim strm_buff(16) As NetworkStream
    Dim strm_id(16) As String
    ''' <summary>
    ''' Every device method returns Success_ret on a good reply and Exception_ret when anything in
    ''' its Try throws. Otherwise it returns Val of the reply payload, and it always mirrors the
    ''' result into res.
    ''' </summary>
    Dim Success_ret As Integer = 1
    Dim Exception_ret As Integer = -256
    ''' <summary>
    ''' In the initial state only exception message boxes show and error replies stay silent.
    ''' dll_msgbox_enabled sets both flags to the same value, so this mixed pairing exists only
    ''' until that method is first called.
    ''' </summary>
    Dim dll_message_enabled As Boolean = False
    Dim dll_message_enabled_excption As Boolean = True
    ''' <summary>
    ''' Milliseconds that each device method sleeps after handling its reply, whatever the outcome.
    ''' set_dll_sleep changes it for all later calls on this instance, and set_stream_timout does
    ''' not use it.
    ''' </summary>
    Dim Slp_Time As Integer = 2


    ''' <summary>
    ''' Touches no stream and has no failure path: the version is a fixed string in the code, and
    ''' both the return value and res are always Success_ret.
    ''' </summary>
    Public Function get_dll_ver(ByRef ver As String, ByRef res As Integer) As Integer
        'DLL version read function
        ver = "8020"
        res = Success_ret
        get_dll_ver = Success_ret
    End Function

    ''' <summary>
    ''' Sends the two request letters with no arguments. On a good reply ver receives the payload
    ''' text, and on an error reply ver is set to an empty string. After an exception ver keeps
    ''' whatever the caller passed in.
    ''' </summary>
    Public Function get_fw_ver(ByVal Strm As NetworkStream, ByRef ver As String, ByRef res As Integer) As Integer
        'main firmware version read function
        Dim err_str As String = "FW Version read error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            ' The trailing NUL ends the request. Every request in this class is built the same
            ' way: the command letters, then any decimal arguments, then vbNullChar.
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BV" + vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            ' read_reply fills read_buf from index 0. Bytes 0 and 1 are therefore the first two
            ' reply bytes, and the payload starts at index 2.
            read_reply(Strm, read_buf)
            ' GetString decodes all 201 bytes, including zeros that were never overwritten. Mid
            ' from position 3 (it counts from 1) drops the two leading reply bytes.
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ' read_reply has read up to the NUL after the payload. A reply that fills the buffer
            ' or ends without one throws there, which lands in the Catch and returns
            ' Exception_ret.
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            ' Only byte 1 decides the outcome. Byte 0 is skipped by Mid and excluded from
            ' read_reply's NUL search, so no path in this class looks at it.
            If read_buf(1) = &H53 Then 'read ok?
                ver = ans_str
                get_fw_ver = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                ver = ""
                ' Val reads the leading number of the payload, and the Double is narrowed to
                ' Integer. An empty payload gives 0, and a payload such as "12abc" gives 12.
                get_fw_ver = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            ' Both a lost connection during read_reply and a reply without a NUL in the buffer end
            ' here.
            get_fw_ver = Exception_ret
        End Try
        res = get_fw_ver
        ' Runs after the Try block, so the pause happens on every path, including after an
        ' exception.
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' Same exchange and outcomes as get_fw_ver, with a different request. ip receives the payload
    ''' text as received, neither trimmed nor parsed, and after an exception ip keeps the caller's
    ''' value.
    ''' </summary>
    Public Function get_fw_IP(ByVal Strm As NetworkStream, ByRef ip As String, ByRef res As Integer) As Integer
        'FW IP address read function
        Dim err_str As String = "FW IP address read error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BY" + vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ' If the byte at index 2 is already the NUL, IndexOf returns 0 and Left returns an
            ' empty string. A good reply then passes that empty string to ip.
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then 'read ok?
                ip = ans_str
                get_fw_IP = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                ip = ""
                get_fw_IP = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            get_fw_IP = Exception_ret
        End Try
        res = get_fw_IP
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' Local bookkeeping only: nothing is sent on Strm, and the ID shows up only in message box
    ''' text.
    ''' </summary>
    Public Function set_stream_ID(ByVal Strm As NetworkStream, ByVal ID As String, ByRef res As Integer) As Integer
        '通信ID設定
        Static cnt As Integer = 0
        ' Slots fill in call order, and after the 17th the oldest slot is reused. Registering the
        ' same stream again takes a new slot, and assoc_check returns the ID of the first match.
        ' The Static counter is kept per instance.
        strm_buff(cnt) = Strm
        strm_id(cnt) = ID
        ' The counter runs from 0 to 16 and then wraps: after slot 16 is written, (16 + 1) Mod 17
        ' gives 0.
        cnt = (cnt + 1) Mod strm_buff.Length
        res = Success_ret
        set_stream_ID = Success_ret
    End Function

    ''' <summary>
    ''' One switch for both kinds of message box. The split where exceptions show and error replies
    ''' do not exists only until this is first called.
    ''' </summary>
    Public Function dll_msgbox_enabled(ByVal v As Boolean, ByRef res As Integer) As Integer
        'MsgBox制御
        dll_message_enabled = v
        dll_message_enabled_excption = v
        res = Success_ret
        dll_msgbox_enabled = Success_ret
    End Function

    ''' <summary>
    ''' Both values are in milliseconds and apply to every later call that uses this stream.
    ''' NetworkStream accepts positive values or -1 (Timeout.Infinite); 0 or other negative values
    ''' throw, and this method then returns Exception_ret. Unlike the device calls, it sends nothing
    ''' and does not sleep.
    ''' </summary>
    Public Function set_stream_timout(ByVal Strm As NetworkStream, ByVal wtmout As Integer, ByVal rtmout As Integer, ByRef res As Integer) As Integer
        '通信タイムアウト設定
        Dim err_str As String = "Stream timeout setting error"
        Try
            ' A write that runs past WriteTimeout, or a read that runs past ReadTimeout, throws
            ' IOException inside the device method's Try. The Catch there turns it into
            ' Exception_ret.
            Strm.WriteTimeout = wtmout
            Strm.ReadTimeout = rtmout
            set_stream_timout = Success_ret
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            set_stream_timout = Exception_ret
        End Try
        res = set_stream_timout
    End Function

    ''' <summary>
    ''' Stores the value as given, with no range check, and has no stream to report against.
    ''' Thread.Sleep later accepts 0 or more, or -1 to wait indefinitely, and 0 only gives up the
    ''' rest of the time slice.
    ''' </summary>
    Public Function set_dll_sleep(ByVal slp As Integer, ByRef res As Integer) As Integer
        'DLLスリープ時間設定
        Dim err_str As String = "Sleep time setting error"
        Try
            Slp_Time = slp
            set_dll_sleep = Success_ret
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            set_dll_sleep = Exception_ret
        End Try
        res = set_dll_sleep
    End Function

    ''' <summary>
    ''' Sends a bare request and parses the payload as a number into cnt. cnt is set to -1 both on
    ''' an error reply and after an exception, so every failure path overwrites it.
    ''' </summary>
    Public Function read_wdtc(ByVal Strm As NetworkStream, ByRef cnt As Integer, ByRef res As Integer) As Integer
        'Watch Dog Timer Counter read function
        Dim err_str As String = "WD Timeout Counter read error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BQ" + vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                ' Val followed by narrowing to Integer: a payload of "42" gives 42, and "3.7"
                ' rounds to 4.
                cnt = Val(ans_str)
                read_wdtc = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                cnt = -1
                read_wdtc = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            cnt = -1
            read_wdtc = Exception_ret
        End Try
        res = read_wdtc
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' A status-only exchange. The payload is parsed only to produce the error code when byte 1 is
    ''' not &amp;H53.
    ''' </summary>
    Public Function reset_awdt(ByVal Strm As NetworkStream, ByRef res As Integer) As Integer
        'Access Watch Dog Reset function
        Dim err_str As String = "Access Timeout Counter reset error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BU" + vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                reset_awdt = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                reset_awdt = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            reset_awdt = Exception_ret
        End Try
        res = reset_awdt
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' Passes cmd through unchanged after the request letters: cmd "ABC" sends "BcABC" followed by
    ''' a NUL. Both directions use Encoding.Default, and the buffer holds 251 bytes instead of 201.
    ''' ans is written only on a good reply and keeps the caller's value otherwise.
    ''' </summary>
    Public Function mpc_cmd(ByVal Strm As NetworkStream, ByVal cmd As String, ByRef ans As String, ByRef res As Integer) As Integer
        'MPC command
        Dim err_str As String = "MPC Command error"
        Dim read_buf(250) As Byte
        Dim retstr As String = ""
        ' Only CR, LF and space are removed, and only at the two ends. Tabs and inner whitespace
        ' stay in ans.
        Dim trimc As Char() = {ControlChars.Cr, ControlChars.Lf, " "c}
        Try
            ' With Encoding.Default, text outside ASCII is encoded with the platform default
            ' encoding instead of being turned into '?' as in the ASCII methods. The reply is
            ' decoded with the same encoding.
            Dim write_buf As Byte() = System.Text.Encoding.Default.GetBytes("Bc" & cmd & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            retstr = Mid(System.Text.Encoding.Default.GetString(read_buf), 3)
            retstr = Left(retstr, retstr.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then 'read ok?
                ' Trimming happens only on this path. The error path passes the untrimmed text to
                ' Val, which skips blanks and line feeds on its own.
                ans = retstr.Trim(trimc)
                mpc_cmd = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(retstr).ToString)
                End If
                mpc_cmd = Val(retstr)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            mpc_cmd = Exception_ret
        End Try
        res = mpc_cmd
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' Identical to mpc_cmd except for the request letters and the error text. It shares mpc_cmd's
    ''' encoding, buffer size, trimming and rule that ans is written only on success.
    ''' </summary>
    Public Function mpc_cmd1(ByVal Strm As NetworkStream, ByVal cmd As String, ByRef ans As String, ByRef res As Integer) As Integer
        'MPC command
        Dim err_str As String = "MPC Command1 error"
        Dim read_buf(250) As Byte
        Dim retstr As String = ""
        Dim trimc As Char() = {ControlChars.Cr, ControlChars.Lf, " "c}
        Try
            Dim write_buf As Byte() = System.Text.Encoding.Default.GetBytes("Bz" & cmd & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            retstr = Mid(System.Text.Encoding.Default.GetString(read_buf), 3)
            retstr = Left(retstr, retstr.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then 'read ok?
                ans = retstr.Trim(trimc)
                mpc_cmd1 = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(retstr).ToString)
                End If
                mpc_cmd1 = Val(retstr)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            mpc_cmd1 = Exception_ret
        End Try
        res = mpc_cmd1
        Thread.Sleep(Slp_Time)
    End Function


    ''' <summary>
    ''' The argument is divided by 1000 before it is sent, and the quotient goes out as a decimal
    ''' integer.
    ''' </summary>
    Public Function set_mewnet_tmout(ByVal Strm As NetworkStream, ByVal tm As Integer, ByRef res As Integer) As Integer
        'MEWNET response timeout setting function
        Dim err_str As String = "MEWNET timeout setting error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        ' / yields a Double, and assigning it back to the Integer rounds to the nearest value with
        ' ties to even. 2500 becomes 2, 3500 becomes 4, 1600 becomes 2, and 500 or less becomes 0.
        tm /= 1000
        Try
            ' For example, tm = 3000 on entry sends "BM3" followed by a NUL.
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BM" & tm.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then 'read ok?
                set_mewnet_tmout = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                set_mewnet_tmout = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            set_mewnet_tmout = Exception_ret
        End Try
        res = set_mewnet_tmout
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' Arguments are sent in the order value, address, size: dt=5, adr=100, siz=2 sends "BW5,100,2"
    ''' and a NUL. Only the status of the reply is used.
    ''' </summary>
    Public Function mbk_write(ByVal Strm As NetworkStream, ByVal dt As Integer, ByVal adr As Integer, ByVal siz As Integer, ByRef res As Integer) As Integer
        'Data memory write function
        Dim err_str As String = "MBK Write error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            ' Integer.ToString writes decimal digits without group separators, so commas in the
            ' request only ever separate arguments.
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BW" & dt.ToString & "," & adr.ToString & "," & siz.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                mbk_write = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                mbk_write = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            mbk_write = Exception_ret
        End Try
        res = mbk_write
        Thread.Sleep(Slp_Time)
    End Function
    ''' <summary>
    ''' Sends the address, then the size: adr=100, siz=4 gives "BR100,4". The payload is parsed as a
    ''' decimal number into dt. dt is set to 0 on an error reply, but after an exception it keeps
    ''' the caller's value.
    ''' </summary>
    Public Function mbk_read(ByVal Strm As NetworkStream, ByVal adr As Integer, ByVal siz As Integer, ByRef dt As Integer, ByRef res As Integer) As Integer
        'Data memory read function
        Dim err_str As String = "MBK Read error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BR" & adr.ToString & "," & siz.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                ' A payload larger than Integer can hold makes the narrowing throw
                ' OverflowException. The Catch turns that into Exception_ret.
                dt = Val(ans_str)
                mbk_read = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                dt = 0
                mbk_read = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            mbk_read = Exception_ret
        End Try
        res = mbk_read
        Thread.Sleep(Slp_Time)
    End Function
    ''' <summary>
    ''' Same request shape and result handling as mbk_read, with the letters "Bx": dt is 0 on an
    ''' error reply and unchanged after an exception.
    ''' </summary>
    Public Function read_rio(ByVal Strm As NetworkStream, ByVal adr As Integer, ByVal siz As Integer, ByRef dt As Integer, ByRef res As Integer) As Integer
        'RIO read function
        Dim err_str As String = "MBK Read X error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("Bx" & adr.ToString & "," & siz.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                dt = Val(ans_str)
                read_rio = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                dt = 0
                read_rio = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            read_rio = Exception_ret
        End Try
        res = read_rio
        Thread.Sleep(Slp_Time)
    End Function
    ''' <summary>
    ''' Same as read_rio but with the letters "By". These differ from get_fw_IP's "BY" only in
    ''' letter case, so the case must be kept exactly.
    ''' </summary>
    Public Function read_mio(ByVal Strm As NetworkStream, ByVal adr As Integer, ByVal siz As Integer, ByRef dt As Integer, ByRef res As Integer) As Integer
        'MIO read function
        Dim err_str As String = "MBK Read Y error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("By" & adr.ToString & "," & siz.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                dt = Val(ans_str)
                read_mio = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                dt = 0
                read_mio = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            read_mio = Exception_ret
        End Try
        res = read_mio
        Thread.Sleep(Slp_Time)
    End Function
    ''' <summary>
    ''' Same argument order as mbk_write (value, address, size), with the letters "BT". Only the
    ''' status of the reply is used.
    ''' </summary>
    Public Function mbk_out(ByVal Strm As NetworkStream, ByVal dt As Integer, ByVal adr As Integer, ByVal siz As Integer, ByRef res As Integer) As Integer
        'MBK block write function
        Dim err_str As String = "MBK OUT error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BT" & dt.ToString & "," & adr.ToString & "," & siz.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                mbk_out = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                mbk_out = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            mbk_out = Exception_ret
        End Try
        res = mbk_out
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' Same request shape and dt handling as mbk_read, with the letters "BI": dt is 0 on an error
    ''' reply and unchanged after an exception.
    ''' </summary>
    Public Function mbk_in(ByVal Strm As NetworkStream, ByVal adr As Integer, ByVal siz As Integer, ByRef dt As Integer, ByRef res As Integer) As Integer
        'MBK block read function
        Dim err_str As String = "MBK IN error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BI" & adr.ToString & "," & siz.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                dt = Val(ans_str)
                mbk_in = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                dt = 0
                mbk_in = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            mbk_in = Exception_ret
        End Try
        res = mbk_in
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' Takes only an address: adr=12 sends "BN12" and a NUL. The payload matters only when the
    ''' status is not &amp;H53.
    ''' </summary>
    Public Function mbk_on(ByVal Strm As NetworkStream, ByVal adr As Integer, ByRef res As Integer) As Integer
        'Turn ON bit in data memory
        Dim err_str As String = "MBK ON error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BN" & adr.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then 'read ok?
                mbk_on = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                mbk_on = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            mbk_on = Exception_ret
        End Try
        res = mbk_on
        Thread.Sleep(Slp_Time)
    End Function
    ''' <summary>
    ''' Mirror of mbk_on with the letters "BF": the same single address argument and the same
    ''' status-only result.
    ''' </summary>
    Public Function mbk_off(ByVal Strm As NetworkStream, ByVal adr As Integer, ByRef res As Integer) As Integer
        'Clear bit in data memory
        Dim err_str As String = "MBK OFF error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BF" & adr.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then 'read ok?
                mbk_off = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                mbk_off = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            mbk_off = Exception_ret
        End Try
        res = mbk_off
        Thread.Sleep(Slp_Time)
    End Function
    ''' <summary>
    ''' Sends "BS" with the address and parses the payload into dt. dt is 0 on an error reply and
    ''' keeps the caller's value after an exception.
    ''' </summary>
    Public Function mbk_sw(ByVal Strm As NetworkStream, ByVal adr As Integer, ByRef dt As Integer, ByRef res As Integer) As Integer
        'Read bit in data memory
        Dim err_str As String = "MBK SW error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BS" & adr.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                dt = Val(ans_str)
                mbk_sw = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                dt = 0
                mbk_sw = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            mbk_sw = Exception_ret
        End Try
        res = mbk_sw
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' Sends the number as the only argument: bitn=3 gives "BJ3" and a NUL. Only the status is
    ''' used.
    ''' </summary>
    Public Function b_on(ByVal Strm As NetworkStream, ByVal bitn As Integer, ByRef res As Integer) As Integer
        'Turn ON bit
        Dim err_str As String = "B_ON error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BJ" & bitn.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                b_on = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                b_on = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            b_on = Exception_ret
        End Try
        res = b_on
        Thread.Sleep(Slp_Time)
    End Function
    ''' <summary>
    ''' Mirror of b_on with the letters "BK".
    ''' </summary>
    Public Function b_off(ByVal Strm As NetworkStream, ByVal bitn As Integer, ByRef res As Integer) As Integer
        'Clear bit
        Dim err_str As String = "B_OFF error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BK" & bitn.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                b_off = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                b_off = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            b_off = Exception_ret
        End Try
        res = b_off
        Thread.Sleep(Slp_Time)
    End Function
    ''' <summary>
    ''' dt is sent whole as one decimal argument, for example dt=255 gives "BL255". Only the status
    ''' is used.
    ''' </summary>
    Public Function b_out(ByVal Strm As NetworkStream, ByVal dt As Integer, ByRef res As Integer) As Integer
        'Bit block OUT
        Dim err_str As String = "B_OUT error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BL" & dt.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                b_out = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                b_out = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            b_out = Exception_ret
        End Try
        res = b_out
        Thread.Sleep(Slp_Time)
    End Function
    ''' <summary>
    ''' dt is set to -1 both on an error reply and after an exception. This differs from mbk_sw,
    ''' which uses 0 and leaves dt unchanged after an exception.
    ''' </summary>
    Public Function b_sw(ByVal Strm As NetworkStream, ByVal swn As Integer, ByRef dt As Integer, ByRef res As Integer) As Integer
        'Read bit
        Dim err_str As String = "B_SW error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BA" & swn.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                dt = Val(ans_str)
                b_sw = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                ' -1 here and at the Catch means dt never keeps a stale caller value on failure.
                dt = -1
                b_sw = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            dt = -1
            b_sw = Exception_ret
        End Try
        res = b_sw
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' Same as b_sw with the letters "BP": dt gets the parsed payload, or -1 on any failure.
    ''' </summary>
    Public Function b_lsw(ByVal Strm As NetworkStream, ByVal swn As Integer, ByRef dt As Integer, ByRef res As Integer) As Integer
        'Read bit
        Dim err_str As String = "B_LSW error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BP" & swn.ToString & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                dt = Val(ans_str)
                b_lsw = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                dt = -1
                b_lsw = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            dt = -1
            b_lsw = Exception_ret
        End Try
        res = b_lsw
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' Sends no argument. On both failure paths dt is set to 16 instead of 0 or -1, so code that
    ''' recognises a failed call by dt needs a separate case for this method.
    ''' </summary>
    Public Function b_in(ByVal Strm As NetworkStream, ByRef dt As Integer, ByRef res As Integer) As Integer
        'Bit Block read function
        Dim err_str As String = "B_IN error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BB" & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                dt = Val(ans_str)
                b_in = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                dt = 16
                b_in = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            dt = 16
            b_in = Exception_ret
        End Try
        res = b_in
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' The payload is read as fixed-position hexadecimal fields. Characters 1 to 4 give the first
    ''' value and characters 7 to 10 the second, and characters 5 and 6 are not read.
    ''' </summary>
    Public Function temp_measure(ByVal Strm As NetworkStream, ByRef temp As Double, ByRef humi As Double, ByRef res As Integer) As Integer
        'Temperature and Humidity read function
        Dim err_str As String = "Temperature and Humidity read error"
        Dim read_buf(200) As Byte
        Dim c As Double = -4
        Dim b As Double = 0.0405
        Dim a As Double = -0.0000028
        Dim ans_str As String
        Dim hr As Double
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BH" & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                ' A payload starting "1A2B" gives &H1A2B = 6699, and 6699 / 100 - 39.66 = 27.33. A
                ' payload shorter than one hex digit makes Val return 0, which gives -39.66.
                temp = Val("&H" & Mid(ans_str, 1, 4)) / 100 - 39.66
                hr = Val("&H" & Mid(ans_str, 7, 4))
                ' Quadratic in hr: with hr = 1000, -4 + 0.0405*1000 - 0.0000028*1000000 = -4 +
                ' 40.5 - 2.8 = 33.7.
                humi = c + (b * hr) + (a * (hr * hr))
                temp_measure = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                ' 999 in both outputs marks an error reply. After an exception, temp and humi keep
                ' the caller's values.
                temp = 999
                humi = 999
                temp_measure = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            temp_measure = Exception_ret
        End Try
        res = temp_measure
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' msg is appended unchanged and encoded as ASCII, which turns any character outside ASCII into
    ''' '?'. "HELLO" sends "BDHELLO" followed by a NUL.
    ''' </summary>
    Public Function lcd_message(ByVal Strm As NetworkStream, ByVal msg As String, ByRef res As Integer) As Integer
        'LCD message display function
        Dim err_str As String = "Display message error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BD" & msg & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                lcd_message = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                lcd_message = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            lcd_message = Exception_ret
        End Try
        res = lcd_message
        Thread.Sleep(Slp_Time)
    End Function


    ''' <summary>
    ''' The Boolean is sent as a single digit: True gives "BE1" and False gives "BE0".
    ''' </summary>
    Public Function lcd_enabled(ByVal Strm As NetworkStream, ByVal v As Boolean, ByRef res As Integer) As Integer
        'Set LCD display enable
        Dim err_str As String = "Display enable error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Dim val_str As String = "0"
        If v Then val_str = "1"
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BE" & val_str & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                lcd_enabled = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                lcd_enabled = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            lcd_enabled = Exception_ret
        End Try
        res = lcd_enabled
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' A bare request with a status-only reply, returning the same result codes as the other
    ''' status-only calls.
    ''' </summary>
    Public Function lcd_clear(ByVal Strm As NetworkStream, ByRef res As Integer) As Integer
        'LCD Clear function
        Dim err_str As String = "Display clear error"
        Dim read_buf(200) As Byte
        Dim ans_str As String
        Try
            Dim write_buf As Byte() = System.Text.Encoding.ASCII.GetBytes("BC" & vbNullChar)
            Strm.Write(write_buf, 0, write_buf.Length)
            read_reply(Strm, read_buf)
            ans_str = Mid(System.Text.Encoding.ASCII.GetString(read_buf), 3)
            ans_str = Left(ans_str, ans_str.IndexOf(vbNullChar))
            If read_buf(1) = &H53 Then
                lcd_clear = Success_ret
            Else
                If dll_message_enabled Then
                    MsgBox(assoc_check(Strm) & vbCrLf & err_str & vbCrLf & Val(ans_str).ToString)
                End If
                lcd_clear = Val(ans_str)
            End If
        Catch ex As Exception
            If dll_message_enabled_excption Then
                MsgBox(assoc_check(Strm) & vbCrLf & err_str & " (Exception)" & vbCrLf & ex.Message)
            End If
            lcd_clear = Exception_ret
        End Try
        res = lcd_clear
        Thread.Sleep(Slp_Time)
    End Function

    ''' <summary>
    ''' Scans slots 0 to 16 in index order using reference equality (Is), so only the same stream
    ''' object that was passed to set_stream_ID matches. A stream that was never registered gives
    ''' "". Passing Nothing matches the first slot never filled, whose ID is Nothing and prints as
    ''' empty text.
    ''' </summary>
    Private Function assoc_check(ByVal Strm As NetworkStream) As String
        'Associated ID function
        For i = 0 To 16
            If (Strm Is strm_buff(i)) Then
                Return strm_id(i)
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' A single Read may return only part of the reply, so reads accumulate, each one writing after
    ''' the n bytes already received. The loop needs at least three bytes and a zero byte at index 2
    ''' or later; a zero at index 0 or 1 does not end it. Example: a reply arriving as 2 bytes, then
    ''' 5 bytes ending in NUL, leaves n=2 after the first read and n=7 after the second, when the
    ''' NUL is found. Bytes after that NUL stay in the buffer, and callers ignore them.
    ''' </summary>
    Private Sub read_reply(ByVal Strm As NetworkStream, ByVal read_buf As Byte())
        'Reads until a NUL follows the status byte, however many segments the reply comes in
        Dim n As Integer = 0
        Do
            ' The count asked for shrinks as n grows. Once the buffer is full, it asks for zero
            ' bytes.
            Dim got As Integer = Strm.Read(read_buf, n, read_buf.Length - n)
            ' Read returns 0 when the peer has closed the connection, and also when zero bytes
            ' were asked for because the buffer is full. Both cases raise this IOException.
            If got = 0 Then Throw New IOException("Reply ended without NUL")
            n += got
        Loop While n < 3 OrElse Array.IndexOf(read_buf, CByte(0), 2, n - 2) < 0
    End Sub

End Class
