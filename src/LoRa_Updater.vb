' Lists the serial ports and, when Start is clicked, runs the firmware update on a background
' thread that reads a C header for the image size, target and version, loads the binary into a
' fixed buffer, and opens the port only if the header size times four equals the bytes read. The
' image is then streamed over the port: a START_UPDATE line, a BINARY_SIZE line, a wait for
' "REQEST", then 70-byte frames that each need an ACK_OK reply, and finally a wait for Update_End
' and a check for "_Success". The worker never touches controls directly: it stores text or a
' number in log_Message, status_Message or update_progress and then calls the matching Set helper,
' so each field must be written before its helper is called. update_running keeps a second update
' from starting, and a device-change message refreshes the port list.
Imports System.Threading
Imports System.IO
Imports System.IO.Ports
Imports System

Public Class LoRa_Updater

    ''' <summary>
    ''' Takes no arguments, so each UI helper reads its value from a shared field rather than from a
    ''' parameter.
    ''' </summary>
    Public Delegate Sub SetControlDelegate() 'デリゲートの宣言
    ''' <summary>
    ''' Copied from the combo box by Button_Start_Click before the thread starts, so a later refresh
    ''' of the list does not change the port in use.
    ''' </summary>
    Public PortName As String
    Dim trd As Thread
    ''' <summary>
    ''' Handoff fields for the Set helpers; Invoke waits until the UI thread has run the delegate,
    ''' so each value is read before the worker overwrites it.
    ''' </summary>
    Dim log_Message As String
    Dim status_Message As String
    Dim streal_status As Integer
    ''' <summary>
    ''' Set before the worker thread starts and cleared on every return path of Update_Firmware.
    ''' </summary>
    Dim update_running As Boolean
    Dim update_progress As Integer
    Dim request_stop As Boolean
    ''' <summary>
    ''' Folder of the last chosen file, used as the next dialog's start folder; before any choice
    ''' the dialog starts in the executable's folder.
    ''' </summary>
    Dim dir_former As String
    Dim image_size As Integer
    ''' <summary>
    ''' -1 means the header named no known target; 0 and 1 come from the two target values that
    ''' Load_header_Sub matches.
    ''' </summary>
    Dim firmware_update_to As Integer
    Dim firmware_version As String
    ''' <summary>
    ''' An upper bound rather than a length, so byte_data holds BYTE_DATA_MAX + 1 bytes.
    ''' </summary>
    Const BYTE_DATA_MAX As Integer = 524280
    ''' <summary>
    ''' Data bytes per binary frame; each frame adds a 6-byte header.
    ''' </summary>
    Const UNIT_SIZE As Integer = 64
    ''' <summary>
    ''' Text commands are written in pieces of at most this many characters.
    ''' </summary>
    Const SEND_SIZE As Integer = 32
    Dim byte_data(BYTE_DATA_MAX) As Byte
    ''' <summary>
    ''' Bytes actually returned by the file read; this sets the BINARY_SIZE value and the number of
    ''' frames.
    ''' </summary>
    Dim read_size As Integer
    ' WM_DEVICECHANGEメッセージ
    Const WM_DEVICECHANGE As Integer = &H219
    ''' <summary>
    ''' Used as the inclusive upper bound of the per-bit loop in CRC8_calc.
    ''' </summary>
    Const MSB_BIT As Integer = 7

    ''' <summary>
    ''' Invoke runs SetProgressSub on the UI thread and blocks until it finishes, so the worker can
    ''' call this safely while update_progress still holds the value.
    ''' </summary>
    Private Sub SetProgress()
        Invoke(New SetControlDelegate(AddressOf SetProgressSub))
    End Sub
    Private Sub SetProgressSub()
        ProgressBar_Update.Value = update_progress
    End Sub
    Private Sub SetLog()
        Invoke(New SetControlDelegate(AddressOf SetLogSub))
    End Sub
    Private Sub SetLogSub()
        TextBox_Log.AppendText(log_Message & vbCrLf)
    End Sub
    Private Sub SetStatus()
        Invoke(New SetControlDelegate(AddressOf SetStatusSub))
    End Sub
    Private Sub SetStatusSub()
        Label_Status.Text = status_Message
    End Sub

    ''' <summary>
    ''' Called on load and on every device change, so the selection is always reset to the first
    ''' port; with no ports it leaves an empty list and returns False.
    ''' </summary>
    Public Function Get_Serial_Port() As Boolean

        Dim port1 As String()
        Dim port_cnt As Integer
        Dim i As Integer
        port1 = SerialPort.GetPortNames()
        port_cnt = port1.Length
        ComboBox_Port.Items.Clear()
        ComboBox_Port.Text = ""
        If port_cnt <= 0 Then
            Return False
        End If
        For i = 0 To port_cnt - 1
            ComboBox_Port.Items.Add(port1(i))
        Next
        ComboBox_Port.SelectedIndex = 0
        Return True

    End Function

    ''' <summary>
    ''' Closes an open port first so that the new settings apply to a fresh open.
    ''' </summary>
    Public Function Open_Serial() As Boolean

        If SerialPort1.IsOpen Then
            SerialPort1.Close()
        End If

        If PortName.Substring(0, 3) <> "COM" Then
            MsgBox("Port Name Error")
            Return False
        End If

        SerialPort1.PortName = PortName
        SerialPort1.BaudRate = 115200
        SerialPort1.DataBits = 8
        SerialPort1.Parity = Parity.None
        SerialPort1.StopBits = StopBits.One
        ' XOn/XOff flow control is in use, so the device can pause the host's writes.
        SerialPort1.Handshake = Handshake.XOnXOff
        ' This 1000 ms replaces the 500 ms that Update_Firmware sets just before the call, and it
        ' is how long each ReadChar in the receive loops waits before they fail.
        SerialPort1.ReadTimeout = 1000
        SerialPort1.WriteTimeout = 500

        Try
            'シリアルポートをオープン
            SerialPort1.Open()
            Return True
        Catch ex As Exception     ' 例外が発生した時の処理
            MsgBox(PortName & " Open Error")
            Return False
        End Try

    End Function

    Public Function Close_Serial() As Boolean
        Try
            SerialPort1.Close()
            Return True
        Catch ex As Exception     ' 例外が発生した時の処理
            MsgBox("Close Error")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns only what is already buffered, which may be an empty string, with no waiting.
    ''' </summary>
    Public Function Receive_Ack(ByRef ReceiveData As String) As Boolean
        Try
            '文字列を受信する
            ReceiveData = SerialPort1.ReadExisting()
        Catch ex As Exception
            MsgBox("Receive Error")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' An empty result means the dialog was cancelled, and the existing text is kept.
    ''' </summary>
    Private Sub Button_dialog_bin_name_Click(sender As Object, e As EventArgs) Handles Button_dialog_bin_name.Click
        Dim input_filename As String
        input_filename = Set_Filename("Binary File|*.bin")
        If input_filename = "" Then
            Exit Sub
        End If
        TextBox_binary_name.Text = input_filename
    End Sub

    Private Sub Button_dialog_header_name_Click(sender As Object, e As EventArgs) Handles Button_dialog_header_name.Click
        Dim input_filename As String
        input_filename = Set_Filename("Header File|*.h")
        If input_filename = "" Then
            Exit Sub
        End If
        TextBox_header_name.Text = input_filename
    End Sub

    ''' <summary>
    ''' Returns the chosen path, or "" on cancel, and remembers its folder in dir_former for the
    ''' next call.
    ''' </summary>
    Public Function Set_Filename(ByVal file_filter As String) As String
        Dim Path As String
        Dim file_name As String
        If dir_former = "" Then
            Path = System.Reflection.Assembly.GetExecutingAssembly.Location
            OpenFileDialog1.InitialDirectory = System.IO.Path.GetDirectoryName(Path)
        Else
            OpenFileDialog1.InitialDirectory = dir_former

        End If
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = file_filter
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

        Else
            Return ""
        End If
        file_name = OpenFileDialog1.FileName
        dir_former = System.IO.Path.GetDirectoryName(file_name)
        Return file_name
    End Function


    ''' <summary>
    ''' Runs on the worker thread, so it reads the text box through Invoke; it returns a boxed
    ''' Boolean that Update_Firmware compares with False.
    ''' </summary>
    Private Function Read_Header()
        Dim file_name As String
        Dim read_line As String
        Dim header_file As System.IO.StreamReader
        file_name = Invoke(New Func(Of String)(Function() TextBox_header_name.Text))
        If file_name = "" Then
            MsgBox("Please Input Header File Name")
            Return False
        End If
        Try
            header_file = My.Computer.FileSystem.OpenTextFileReader(file_name, System.Text.Encoding.Default)
        Catch ex As Exception     ' 例外が発生した時の処理
            MsgBox("Can't Open Initialize File,  " & file_name)
            Return False
        End Try

        ' Reset before parsing so that values from an earlier run cannot survive a header that
        ' lacks a macro.
        image_size = 0
        firmware_update_to = -1
        firmware_version = ""
        Do While Not header_file.EndOfStream()


            read_line = header_file.ReadLine()
            Load_header_Sub(read_line)

        Loop
        header_file.Close()
        log_Message = "Image Size=" & image_size.ToString & vbCrLf
        SetLog()
        log_Message = "firmware_update_to=" & firmware_update_to.ToString & vbCrLf
        SetLog()
        log_Message = "firmware_version=" & firmware_version & vbCrLf
        SetLog()
        ' Also catches a missing or unparsable size, because those leave image_size at 0.
        If image_size < 1000 Then
            MsgBox("Binary image Size is incorrect")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Splits on single spaces only, so "#define LR1110_FIRMWARE_IMAGE_SIZE 961" sets image_size to
    ''' 961, but extra spaces or tabs between tokens stop a match; the return value is ignored by
    ''' Read_Header.
    ''' </summary>
    Private Function Load_header_Sub(line1 As String) As Boolean
        Dim line_split As String()
        Dim directive As String
        Dim macro_name As String
        Dim value1 As String
        Dim line_cnt As Integer
        line_split = line1.Split(New [Char]() {" "c})
        line_cnt = line_split.Length
        If line_cnt < 3 Then
            Return False
        End If
        directive = line_split(0).Trim
        macro_name = line_split(1).Trim
        value1 = line_split(2).Trim

        If directive = "#define" Then
            If macro_name = "LR1110_FIRMWARE_IMAGE_SIZE" Then image_size = CInt_Try(value1)
            If macro_name = "LR1110_FIRMWARE_UPDATE_TO" Then
                If value1 = "LR1110_FIRMWARE_UPDATE_TO_TRX" Then firmware_update_to = 0
                If value1 = "LR1110_FIRMWARE_UPDATE_TO_MODEM" Then firmware_update_to = 1
            End If
            If macro_name = "LR1110_FIRMWARE_VERSION" Then firmware_version = value1
        End If
        Return True
    End Function

    ''' <summary>
    ''' Depends on Read_Header having set image_size, and fills byte_data from index 0 with a single
    ''' Read call.
    ''' </summary>
    Private Function Read_Binary()

        Dim file_name As String
        file_name = Invoke(New Func(Of String)(Function() TextBox_binary_name.Text))
        If file_name = "" Then
            MsgBox("Please Input Binary File Name")
            Return False
        End If
        If image_size = 0 Then
            MsgBox("Binary image Size is incorrect")
            Return False
        End If

        Try
            Using sin As New System.IO.FileStream(file_name,
                    System.IO.FileMode.Open,
                    System.IO.FileAccess.Read)

                ' A file longer than byte_data makes Read throw, which is caught below with the
                ' same message as a failed open.
                read_size = sin.Read(byte_data, 0, sin.Length)
            End Using
        Catch ex As Exception
            MsgBox("Can't Open Binary File,  " & file_name)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Used only for the first handshake: it waits a fixed 2 seconds, takes whatever has arrived,
    ''' and fails quietly so that the caller can show its own prompt.
    ''' </summary>
    Private Function Uart_Send_Receive_Try_1st(ByRef send_buffer As String, ByRef receive_buffer As String) As Boolean

        log_Message = "UART TX " & send_buffer & vbCrLf
        SetLog()
        Try
            ' WriteLine appends the port's NewLine after the vbCrLf that the caller already put in
            ' send_buffer.
            SerialPort1.WriteLine(send_buffer)
        Catch ex As Exception
            Return False
        End Try
        System.Threading.Thread.Sleep(2000)
        Try

            receive_buffer = SerialPort1.ReadExisting()

        Catch ex As Exception
            Return False
        End Try

        ' LF becomes CRLF so that each reply line breaks in the log text box.
        receive_buffer = receive_buffer.Replace(vbLf, vbCrLf)
        log_Message = receive_buffer & vbCrLf
        SetLog()

        If receive_buffer.Contains("ACK_OK") = False Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes the command in SEND_SIZE pieces; a 40-character line goes out as 32 characters from
    ''' pos 0, then the last 8 from pos 32, after which all_size falls to -24 and the loop ends.
    ''' </summary>
    Private Function Uart_Send_Receive_Try(ByRef send_buffer As String, ByRef receive_buffer As String) As Boolean
        Dim receive_temp As String
        Dim all_size As Integer
        Dim pos As Integer
        Dim send_string As String

        all_size = send_buffer.Length
        pos = 0

        Do
            If all_size > SEND_SIZE Then
                send_string = send_buffer.Substring(pos, SEND_SIZE)
            Else
                send_string = send_buffer.Substring(pos, all_size)
            End If
            log_Message = "UART TX " & send_string & vbCrLf
            SetLog()
            Try
                SerialPort1.Write(send_string)
            Catch ex As Exception
                MsgBox("Send Error")
                Return False
            End Try
            ' Pause after each piece before the next is written.
            System.Threading.Thread.Sleep(100)
            pos += SEND_SIZE
            all_size -= SEND_SIZE
        Loop While all_size > 0
        receive_buffer = ""

        ' ReadChar waits up to ReadTimeout for a character and throws when none comes, and
        ' ReadExisting adds what else has arrived; this loops until a line feed has arrived.
        Do
            Try
                receive_temp = ChrW(SerialPort1.ReadChar()) & SerialPort1.ReadExisting()

            Catch ex As Exception
                MsgBox("Receive Error")
                Return False
            End Try
            receive_buffer += receive_temp
        Loop While receive_buffer.Contains(vbLf) = False

        receive_buffer = receive_buffer.Replace(vbLf, vbCrLf)
        log_Message = receive_buffer & vbCrLf
        SetLog()

        ' ACK_OK may appear anywhere in the text read up to the first line feed, not only at its
        ' start.
        If receive_buffer.Contains("ACK_OK") = False Then
            MsgBox("Receive ACK Error")
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' Reads until at least one line feed has arrived and returns all the accumulated text, which
    ''' may hold several lines; it does not check for ACK_OK, so callers loop on it until their
    ''' marker appears.
    ''' </summary>
    Private Function Uart_Receive_Try(ByRef receive_buffer As String) As Boolean
        Dim receive_temp As String

        receive_buffer = ""
        Do
            Try
                receive_temp = ChrW(SerialPort1.ReadChar()) & SerialPort1.ReadExisting()

            Catch ex As Exception
                MsgBox("Receive Error")
                Return False
            End Try
            receive_buffer += receive_temp
        Loop While receive_buffer.Contains(vbLf) = False

        receive_buffer = receive_buffer.Replace(vbLf, vbCrLf)
        log_Message = receive_buffer & vbCrLf
        SetLog()

        Return True
    End Function

    ''' <summary>
    ''' Drops stale input bytes; callers ignore the result.
    ''' </summary>
    Private Function Uart_Receive_Discard_Try() As Boolean

        Try
            SerialPort1.DiscardInBuffer()

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Writes the first send_size bytes of send_buffer raw, then reads until a line feed and needs
    ''' ACK_OK in that text.
    ''' </summary>
    Private Function Uart_Send_Receive_Binary_Try(ByRef send_buffer() As Byte, ByVal send_size As Integer, ByRef receive_buffer As String) As Boolean
        Dim receive_temp As String
        Dim i As Integer

        log_Message = "UART TX BIN "

        For i = 0 To send_size
            log_Message = log_Message & send_buffer(i).ToString & " "
        Next
        log_Message = log_Message & vbCrLf

        Try
            SerialPort1.Write(send_buffer, 0, send_size)
        Catch ex As Exception
            MsgBox("Send Error")
            Return False
        End Try

        receive_buffer = ""
        Do
            Try
                receive_temp = ChrW(SerialPort1.ReadChar()) & SerialPort1.ReadExisting()

            Catch ex As Exception
                MsgBox("Receive Error")
                Return False
            End Try
            receive_buffer += receive_temp
        Loop While receive_buffer.Contains(vbLf) = False
        log_Message = "UART RX " & receive_buffer & vbCrLf
        If receive_buffer.Contains("ACK_OK") = False Then
            MsgBox("Receive ACK Error")
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' Runs the whole device exchange and updates status and progress on the way; every failure
    ''' returns False, and Update_Firmware ignores the result.
    ''' </summary>
    Private Function Send_Binary() As Boolean
        Dim data_array(74) As Byte
        Dim ret As Boolean
        Dim crc8_value As Byte
        Dim loop_cnt As UInteger
        Dim loop_max As Integer
        Dim send_buffer(74) As Byte
        Dim receive_buffer As String
        Dim i As UInteger

        ret = True
        status_Message = "Preparing"
        SetStatus()
        update_progress = 0
        SetProgress()
        ' Clears old bytes so that the first ACK check sees only the reply to START_UPDATE.
        Uart_Receive_Discard_Try()


        ret = Uart_Send_Receive_Try_1st("START_UPDATE" & vbCrLf, receive_buffer)
        If ret = False Then

            MsgBox("Please Select RE01 COM Port and push Reset Button")
            Return False
        End If
        ' With read_size 3844 and target 0, this sends "BINARY_SIZE 3844 0 " followed by the
        ' version text and CRLF.
        ret = Uart_Send_Receive_Try("BINARY_SIZE " & read_size.ToString & " " &
                                firmware_update_to.ToString & " " &
                                firmware_version & vbCrLf,
                                         receive_buffer)
        If ret = False Then
            Return False
        End If
        ' "_Fail" is checked on each read before the loop tests for "REQEST", so a read that holds
        ' both ends the update as failed.
        Do
            ret = Uart_Receive_Try(receive_buffer)
            If ret = False Then
                Return False
            End If
            If receive_buffer.Contains("_Fail") = True Then
                status_Message = "Update Fail"
                SetStatus()
                Return False
            End If

        Loop While receive_buffer.Contains("REQEST") = False
        System.Threading.Thread.Sleep(500)
        ' "\" is integer division, so this is the count of 64-byte chunks the image needs; for
        ' example, 3844 bytes gives 3843\64 + 1 = 61 chunks.
        loop_max = ((read_size - 1) \ UNIT_SIZE) + 1

        ' Pads the chunk count up to a multiple of 4; for example, 61 gives (60\4 + 1) * 4 = 64.
        ' Padding chunks are cut from byte_data past read_size, so the padded count times 64 must
        ' not run past the end of byte_data, or ArraySegment throws.
        loop_max = ((loop_max - 1) \ 4 + 1) * 4

        For loop_cnt = 0 To loop_max - 1

            ' Progress is refreshed every 10 frames; at frame 30 of 64 this is 3000/64 = 46.875,
            ' which CInt rounds to 47.
            If loop_cnt Mod 10 = 0 Then
                update_progress = CInt((loop_cnt * 100) / loop_max)
                ' A "###" format turns 0 into an empty string, so zero is written out separately.
                If update_progress = 0 Then
                    status_Message = "Writing 0%"
                Else
                    status_Message = "Writing " & update_progress.ToString("###") & "%"
                End If
                SetStatus()
                SetProgress()
            End If

            ' Copies the 64 bytes that start at byte offset 64 * loop_cnt.
            data_array = New ArraySegment(Of Byte)(byte_data, UNIT_SIZE * loop_cnt, UNIT_SIZE).ToArray()

            crc8_value = CRC8_calc(data_array, UNIT_SIZE)


            ' Bytes 0 to 3 hold the chunk's byte offset, least significant byte first; frame 5 is
            ' offset 320 = &H140, which gives 40, 01, 00, 00 in hex.
            send_buffer(0) = ((UNIT_SIZE * loop_cnt) And &HFF)
            send_buffer(1) = (((UNIT_SIZE * loop_cnt) And &HFF00) / (2 ^ 8))
            send_buffer(2) = (((UNIT_SIZE * loop_cnt) And &HFF0000) / (2 ^ 16))
            ' The top byte is masked with &H7F, so bit 31 of the offset is never sent.
            send_buffer(3) = (((UNIT_SIZE * loop_cnt) And &H7F000000) / (2 ^ 24))
            ' Byte 4 holds the CRC of the 64 data bytes, byte 5 is 0, and bytes 6 to 69 hold the
            ' data.
            send_buffer(4) = crc8_value
            send_buffer(5) = 0
            For i = 0 To UNIT_SIZE - 1
                send_buffer(i + 6) = data_array(i)
            Next

            ' Sends UNIT_SIZE + 6 = 70 bytes; the buffer holds 75, so its last five are never
            ' sent.
            ret = Uart_Send_Receive_Binary_Try(send_buffer, UNIT_SIZE + 6, receive_buffer)
            If ret = False Then
                Return False
            End If

            System.Threading.Thread.Sleep(10)
        Next
        ' Only the text of the last read is kept, so "_Success" is seen only if it arrives in the
        ' same read as "Update_End".
        Do
            ret = Uart_Receive_Try(receive_buffer)
            If ret = False Then
                Return False
            End If

        Loop While receive_buffer.Contains("Update_End") = False

        If receive_buffer.Contains("_Success") = True Then
            update_progress = 100
            SetProgress()
            status_Message = "Update Success"
            SetStatus()
            Uart_Receive_Discard_Try()
            Return True

        Else
            update_progress = 0
            SetProgress()
            status_Message = "Update Fail"
            SetStatus()
            Uart_Receive_Discard_Try()
            Return False
        End If


    End Function

    ''' <summary>
    ''' The steps run in order: header, header fields, binary, size match, port open, transfer and
    ''' close; each early exit clears update_running, and the result is always True.
    ''' </summary>
    Public Function Update_Firmware() As Boolean
        update_running = True

        If Read_Header() = False Then
            update_running = False
            Return True
        End If
        ' Rejects a header that read without error but lacked the target or version macro.
        If image_size = 0 Or firmware_update_to = -1 Or firmware_version = "" Then
            MsgBox("Header File Format Error")
            update_running = False
            Return True
        End If
        If Read_Binary() = False Then
            update_running = False
            Return True
        End If
        ' A header size of 961 needs a 3844-byte binary.
        If (image_size * 4) <> read_size Then
            MsgBox("Mismatch Header and Binary File")
            update_running = False
            Return True
        End If

        SerialPort1.ReadTimeout = 500
        If Open_Serial() = False Then
            update_running = False
            Return True
        End If

        ' The result is ignored because the status label already shows success or failure, and the
        ' port is closed either way.
        Send_Binary()

        Close_Serial()


        update_running = False
        Return True
    End Function

    Private Sub Update_Thread()


        Update_Firmware()

    End Sub

    ''' <summary>
    ''' The base handler runs first; any device-change message then rebuilds the port list on the UI
    ''' thread.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)

        ' USB接続が変化してたら
        If m.Msg = WM_DEVICECHANGE Then
            Get_Serial_Port()
        End If
    End Sub
    ''' <summary>
    ''' update_running is set before the thread starts, so a second click made before the worker
    ''' reaches Update_Firmware is still refused.
    ''' </summary>
    Private Sub Button_Start_Click(sender As Object, e As EventArgs) Handles Button_Start.Click
        If update_running = True Then
            MsgBox("Update Already Running")
            Exit Sub
        End If

        If ComboBox_Port.SelectedIndex < 0 Then
            MsgBox("Please Connect RE01")
            Exit Sub
        End If

        PortName = ComboBox_Port.Items.Item(ComboBox_Port.SelectedIndex)


        trd = New Thread(AddressOf Update_Thread)
        ' As a background thread, it does not keep the process alive after the form closes.
        trd.IsBackground = True         ' バックグラウンドスレッドに
        update_running = True

        trd.Start()                     ' スレッドを開始
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Get_Serial_Port()
        Label_Status.Text = "Idle"

        ' Matches the 0 to 100 range that Send_Binary stores in update_progress.
        ProgressBar_Update.Minimum = 0
        ProgressBar_Update.Maximum = 100

    End Sub

    ''' <summary>
    ''' Shows a message and returns 0 when the text cannot convert, and Read_Header then rejects
    ''' that 0 as a size.
    ''' </summary>
    Private Function CInt_Try(ByVal s_in As String) As Integer
        Try
            ' 例外が発生する可能性がある処理
            Return CInt(s_in)
        Catch ex As Exception     ' 例外が発生した時の処理
            MsgBox("整数が不正です")
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as CInt_Try, returning 0.0 on failure.
    ''' </summary>
    Private Function CDbl_Try(ByVal s_in As String) As Double
        Try
            ' 例外が発生する可能性がある処理
            Return CDbl(s_in)
        Catch ex As Exception     ' 例外が発生した時の処理
            MsgBox("実数が不正です")
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter.
    ''' </summary>
    Public Shared Function Lefts(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        End If
        Return stTarget
    End Function
    ''' <summary>
    ''' Returns the text from iStart, or an empty string when iStart is at or past the end.
    ''' </summary>
    Public Shared Function Mids(ByVal stTarget As String, ByVal iStart As Integer) As String
        If iStart >= stTarget.Length Then
            Return String.Empty
        End If
        Return stTarget.Substring(iStart)
    End Function
    ''' <summary>
    ''' Clamps the length to the end of the string: Mids("ABCDE", 3, 5) gives "DE".
    ''' </summary>
    Public Shared Function Mids(ByVal stTarget As String, ByVal iStart As Integer, ByVal iLength As Integer) As String
        If iStart >= stTarget.Length Then
            Return String.Empty
        End If
        If (iStart + iLength) > stTarget.Length Then
            Return stTarget.Substring(iStart)
        End If
        Return stTarget.Substring(iStart, iLength)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters: Rights("ABCDE", 2) gives "DE".
    ''' </summary>
    Public Shared Function Rights(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        End If
        Return stTarget
    End Function

    ''' <summary>
    ''' An MSB-first CRC-8 with polynomial &amp;H07, start value 0 and no final XOR; for the single
    ''' byte &amp;H01, seven shifts give &amp;H80, and the eighth gives &amp;H100 Xor 7 = &amp;H107,
    ''' which masks to &amp;H07.
    ''' </summary>
    Private Function CRC8_calc(ByRef buff() As Byte, ByVal size As Integer) As Byte
        Dim i As Integer
        Dim j As Integer
        Dim crc8 As Integer

        crc8 = 0 ' 初期値設定


        For i = 0 To size - 1
            crc8 = crc8 Xor buff(i)

            ' MSB_BIT is 7, so this runs 8 times, once per bit.
            For j = 0 To MSB_BIT
                ' Only bit 7 decides whether the polynomial is applied; the bits that shift above
                ' it never reach the low 8 bits again.
                If (crc8 And &H80) <> 0 Then
                    crc8 = crc8 << 1
                    crc8 = crc8 Xor &H7
                Else
                    crc8 = crc8 << 1
                End If
            Next

        Next
        ' Drops the bits that the shifts pushed above bit 7.
        crc8 = (crc8 And &HFF)
        Return crc8
    End Function


End Class
