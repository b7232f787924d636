''' <summary>
''' Connects over TCP to an MPC-IP device through the MPCIP library, then copies point data between
''' the device and P2K text files. Button1 must succeed first: it opens the shared
''' TcpClientA/MyStreamA and enables the two groups that hold the save and load actions. Saving
''' picks each 100-point block by writing its start number to word address 8143, then reads four
''' long values per point from address 30000 upward. Loading writes the same layout back in 5-point
''' blocks. Both actions disable the groups, call DoEvents while they run, and show progress and
''' elapsed time; the controls are restored afterwards whether the action finishes, fails or is
''' cancelled.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Last file chosen in either dialog, offered as the default name the next time either dialog
    ''' opens.
    ''' </summary>
    Dim PointDataName As String = ""

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Default address and port; the lists give alternatives, and any other text typed in is
        ' also used as is.
        ComboBox1.Text = "192.168.0.117"
        ComboBox1.Items.Add("192.168.0.110")
        ComboBox1.Items.Add("192.168.0.117")
        ComboBox2.Text = "50001"
        ComboBox2.Items.Add("50001")
        ComboBox2.Items.Add("50002")

        ToolStripStatusLabel1.Text = ""
        ToolStripStatusLabel2.Text = ""
        ToolStripStatusLabel3.Text = ""
        ToolStripStatusLabel4.Text = ""
        ToolStripStatusLabel5.Text = ""

        ' The groups stay disabled until Button1 connects, because both actions use MyStreamA.
        GroupBox1.Enabled = False
        GroupBox2.Enabled = False

    End Sub

    ''' <summary>
    ''' Opens the TCP link, sets timeouts and shows the firmware and library versions. On any
    ''' failure the link is closed, the groups stay disabled and the MPCIP error code is shown.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim MpcipErr As Integer

        Dim IP_Address As String
        Dim IP_Port As Integer

        Dim MpcipVer As String = ""

        MpcipErr = 0
        IP_Address = ComboBox1.Text
        ' Val reads the leading digits of the text and gives 0 when there are none.
        IP_Port = Val(ComboBox2.Text)

        ' TcpClientA and MyStreamA are not declared here, and Button2 and Button3 reuse them for
        ' every device call.
        TcpClientA = New System.Net.Sockets.TcpClient

        Try
            TcpClientA.Connect(IP_Address, IP_Port)
            ToolStripStatusLabel1.Text = "Connect"
            MyStreamA = TcpClientA.GetStream()

            ' Each MPCIP call returns a value below 1 on failure and sets MpcipErr, so the
            ' exception text names the step that failed and the Catch shows its code.
            If MPCIP.set_stream_timout(MyStreamA, 20000, 20000, MpcipErr) < 1 Then Throw New Exception("set_stream_timout")
            If MPCIP.set_stream_ID(MyStreamA, IP_Address, MpcipErr) < 1 Then Throw New Exception("set_stream_ID")
            If MPCIP.set_mewnet_tmout(MyStreamA, 2000, MpcipErr) < 1 Then Throw New Exception("set_mewnet_tmout")
            If MPCIP.get_fw_ver(MyStreamA, MpcipVer, MpcipErr) < 1 Then Throw New Exception("get_fw_ver")
            ToolStripStatusLabel2.Text = "MPC-IP FW Ver " + MpcipVer
            If MPCIP.get_dll_ver(MpcipVer, MpcipErr) < 1 Then Throw New Exception("get_dll_ver")
            ToolStripStatusLabel3.Text = "MPCIP DLL Ver " + MpcipVer

            ' After a successful connection the address controls are locked, so the link cannot be
            ' opened a second time over the live one.
            Button1.Enabled = False
            ComboBox1.Enabled = False
            ComboBox2.Enabled = False

            GroupBox1.Enabled = True
            GroupBox2.Enabled = True

        Catch ex As Exception
            TcpClientA.Close()
            MsgBox("Error " & vbCrLf & ex.Message & " (" & MpcipErr.ToString & ")")
        End Try

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim StartNum As Integer, Count As Integer
        Dim MpcipRd As Integer, MpcipErr As Integer
        Dim MpcipRec As Integer

        Dim DataLine As String = ""
        Dim DataText As String = ""

        MpcipRd = 0
        MpcipErr = 0
        MpcipRec = 0

        Dim sw As New System.Diagnostics.Stopwatch

        SaveFileDialog1.Title = "点データ保存"
        SaveFileDialog1.FileName = PointDataName
        SaveFileDialog1.Filter = "P2K File|*.P2K"

        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then

            GroupBox1.Enabled = False
            GroupBox2.Enabled = False
            PointDataName = SaveFileDialog1.FileName

            StartNum = TextBox_PointSaveStart.Text
            ' The second box counts 100-point blocks, not an end point: with start 1 and entry 3,
            ' Count is 300 and points 1 to 300 are read.
            Count = TextBox_PointSaveEnd.Text * 100
            MpcipRd = StartNum

            ToolStripProgressBar1.Minimum = 0
            ToolStripProgressBar1.Maximum = Count
            ToolStripProgressBar1.Value = 0
            ToolStripProgressBar1.Visible = True

            sw.Start()

            TextBox1.Clear()
            Try
                ' i steps through block starts (1, 101, 201 in the example above). Writing i to
                ' 8143 selects which 100 points appear in the window at 30000.
                For i = StartNum To StartNum + Count - 1 Step 100
                    If MPCIP.mbk_write(MyStreamA, i, 8143, MPCIP.Size_Wrd, MpcipErr) < 1 Then Throw New Exception("Error @ Offset Write " + MpcipErr.ToString)
                    For i2 = 0 To 99
                        DataLine = ""
                        For i3 = 0 To 6 Step 2
                            ' Point i2 takes 8 words, and its four longs sit 2 words apart; for
                            ' example, i2 = 3 reads 30024, 30026, 30028 and 30030.
                            If MPCIP.mbk_read(MyStreamA, 30000 + i2 * 8 + i3, MPCIP.Size_Lng, MpcipRec, MpcipErr) < 1 Then Throw New Exception("Error @ Data Read " + MpcipErr.ToString)
                            DataLine = DataLine + " " + MpcipRec.ToString
                        Next i3
                        ' DataLine already starts with a space, so lines look like "SETP 5  10 20
                        ' 30 40" with two spaces. The loader collapses these spaces.
                        DataLine = "SETP " + MpcipRd.ToString + " " + DataLine + vbCrLf
                        TextBox1.AppendText(DataLine)
                        ' All lines are kept in memory, so the file is written only after every
                        ' read has succeeded, and a failed read leaves no file.
                        DataText = DataText + DataLine
                        MpcipRd = MpcipRd + 1

                        ToolStripProgressBar1.Value += 1
                        ToolStripStatusLabel5.Text = sw.Elapsed.Minutes.ToString + "m" + sw.Elapsed.Seconds.ToString("00") + "s" + sw.Elapsed.Milliseconds.ToString("000")
                        ' DoEvents keeps the form painting during the long loop; the groups were
                        ' disabled so the buttons cannot start a second transfer meanwhile.
                        Application.DoEvents()

                    Next i2
                Next i
                ' Shift_JIS encoding, and False overwrites an existing file instead of appending.
                Dim fs As New System.IO.StreamWriter(PointDataName, False, System.Text.Encoding.GetEncoding("shift_jis"))
                fs.Write(DataText)
                fs.Close()
                sw.Stop()
                MessageBox.Show("Point Data Saved" & vbCrLf & PointDataName, Application.ProductName)
            Catch ex As Exception
                MessageBox.Show(ex.Message + vbCrLf, Application.ProductName)
            End Try

        End If

        ' This runs after success, error or a cancelled dialog, so the form always returns to its
        ' idle state.
        ToolStripProgressBar1.Visible = False
        ToolStripStatusLabel5.Text = ""
        GroupBox1.Enabled = True
        GroupBox2.Enabled = True
        Button2.Focus()
        Me.Refresh()

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim MpcipErr As Integer

        ' Buffer for one block: 5 points times 4 values gives 20 entries, with DataNum holding
        ' their point numbers.
        Dim DataVal(19) As Integer
        Dim Blk As Integer = 5
        Dim DataNum(Blk - 1) As Integer
        Dim DataCount As Integer = 0
        Dim DataWd As Integer = 0
        Dim strarr() As String

        MpcipErr = 0

        Dim sw As New System.Diagnostics.Stopwatch

        OpenFileDialog1.Title = "点データ読込"
        OpenFileDialog1.FileName = PointDataName
        OpenFileDialog1.Filter = "P2K File|*.P2K"

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then

            GroupBox1.Enabled = False
            GroupBox2.Enabled = False
            PointDataName = OpenFileDialog1.FileName

            Try

                Dim sr1 As New System.IO.StreamReader(PointDataName, System.Text.Encoding.GetEncoding("shift_jis"))
                ' Trimming removes trailing newlines, so the line count below matches the number
                ' of data lines.
                TextBox1.Text = sr1.ReadToEnd().Trim(" "c, ControlChars.Cr, ControlChars.Lf)
                sr1.Close()

                Dim sr2 As New System.IO.StringReader(TextBox1.Text)

                Dim StartPointNum As Integer
                Dim EndPointNum As Integer

                Dim MpcipLoadLine As String = ""

                ' Field 1 of the first and last lines gives the start and end point numbers.
                MpcipLoadLine = Trim(TextBox1.Lines(0))
                MpcipLoadLine = MpcipLoadLine.Replace(vbTab, " ")
                strarr = MpcipLoadLine.Split(Chr(&H20))
                StartPointNum = strarr(1)
                MpcipLoadLine = Trim(TextBox1.Lines(TextBox1.Lines.Count - 1))
                MpcipLoadLine = MpcipLoadLine.Replace(vbTab, " ")
                strarr = MpcipLoadLine.Split(Chr(&H20))
                EndPointNum = strarr(1)

                ' Point numbers must run without gaps, one per line: 250 lines numbered 1 to 250
                ' pass because 249 = 250 - 1. Otherwise the message says the file cannot be read
                ' because its point numbers are not consecutive.
                If EndPointNum - StartPointNum <> TextBox1.Lines.Count - 1 Then
                    Throw New Exception(PointDataName + vbCrLf + "は点番号が不連続なので読み込めません。")
                End If

                ToolStripProgressBar1.Minimum = 0
                ToolStripProgressBar1.Maximum = TextBox1.Lines.Count
                ToolStripProgressBar1.Value = 0
                ToolStripProgressBar1.Visible = True

                sw.Start()

                Dim LoadLine As Integer
                For LoadLine = 0 To TextBox1.Lines.Count - 1
                    MpcipLoadLine = sr2.ReadLine().Trim
                    ' Blank lines are skipped and do not fill a block slot.
                    If MpcipLoadLine.Length > 0 Then
                        MpcipLoadLine = MpcipLoadLine.Replace(vbTab, " ")
                        ' One replace turns the double space written by the save routine into one
                        ' space, so field 2 to field 5 are the four values.
                        MpcipLoadLine = MpcipLoadLine.Replace("  ", " ")
                        strarr = MpcipLoadLine.Split(Chr(&H20))
                        DataNum(DataCount) = strarr(1)
                        DataVal(DataWd) = strarr(2)
                        DataWd += 1
                        DataVal(DataWd) = strarr(3)
                        DataWd += 1
                        DataVal(DataWd) = strarr(4)
                        DataWd += 1
                        DataVal(DataWd) = strarr(5)
                        DataWd += 1
                        DataCount += 1

                        ' Each full block is sent like a saved block: the first point number goes
                        ' to 8143, then value k goes to 30000 + 2k. The values of point j
                        ' therefore land at 30000 + 8j to 30000 + 8j + 6, the same addresses the
                        ' save routine reads.
                        If DataCount = Blk Then
                            If MPCIP.mbk_write(MyStreamA, DataNum(0), 8143, MPCIP.Size_Wrd, MpcipErr) < 1 Then Throw New Exception("Error @ Offset Write " + MpcipErr.ToString)
                            For i3 = 0 To 16 Step 4
                                For i4 = 0 To 3
                                    If MPCIP.mbk_write(MyStreamA, DataVal(i3 + i4), 30000 + (i3 * 2 + i4 * 2), MPCIP.Size_Lng, MpcipErr) < 1 Then Throw New Exception("Error @ Data Write " + MpcipErr.ToString)
                                Next i4
                            Next i3
                            ToolStripProgressBar1.Value = LoadLine
                            DataCount = 0
                            DataWd = 0
                            ' Clearing the buffer means any slot not filled by a later partial
                            ' block is sent as zero.
                            Array.Clear(DataVal, 0, DataVal.Length)
                        End If

                    End If

                    ToolStripStatusLabel5.Text = sw.Elapsed.Minutes.ToString + "m" + sw.Elapsed.Seconds.ToString("00") + "s" + sw.Elapsed.Milliseconds.ToString("000")
                    Application.DoEvents()

                Next LoadLine

                ' Leftover points are sent the same way. With 12 points, two full blocks go first,
                ' then a block with points 11 and 12, and the 12 unused slots are written as
                ' zeros.
                If DataCount > 0 Then
                    If MPCIP.mbk_write(MyStreamA, DataNum(0), 8143, MPCIP.Size_Wrd, MpcipErr) < 1 Then Throw New Exception("Error @ Offset Write " + MpcipErr.ToString)
                    For i3 = 0 To 16 Step 4
                        For i4 = 0 To 3
                            If MPCIP.mbk_write(MyStreamA, DataVal(i3 + i4), 30000 + (i3 * 2 + i4 * 2), MPCIP.Size_Lng, MpcipErr) < 1 Then Throw New Exception("Error @ Data Write " + MpcipErr.ToString)
                        Next i4
                    Next i3
                End If

                sw.Stop()
                ' Shows the final time in the status bar; the cleanup below clears it once the
                ' message box closes.
                ToolStripStatusLabel5.Text = sw.Elapsed.Minutes.ToString + "m" + sw.Elapsed.Seconds.ToString("00") + "s" + sw.Elapsed.Milliseconds.ToString("000")

                MessageBox.Show("Point Data Loaded" + vbCrLf + PointDataName, Application.ProductName)

            Catch ex As Exception
                MessageBox.Show(ex.Message + vbCrLf, Application.ProductName)
            End Try

        End If

        ToolStripProgressBar1.Visible = False
        ToolStripStatusLabel5.Text = ""
        GroupBox1.Enabled = True
        GroupBox2.Enabled = True
        Button3.Focus()
        Me.Refresh()

    End Sub

End Class
