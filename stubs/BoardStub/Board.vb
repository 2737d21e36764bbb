' Stand-in for the RE01 board, which is a device and not on this machine. It plays the board's
' side of the update for real over the serial line it is given:
'   mono BoardStub.exe <port> <image file>
' It acknowledges START_UPDATE and BINARY_SIZE, pauses as if erasing, sends REQEST, then checks
' the address and CRC-8 of each 70-byte frame, acknowledges it and keeps its data. After the last
' frame it writes the image it assembled (the announced size) to the file, pauses as if finishing
' and sends Update_End_Success when every frame checked out, else Update_End_Fail.
Module Board
    Const UNIT_SIZE As Integer = 64
    Const FRAME_SIZE As Integer = UNIT_SIZE + 6
    Const PAUSE_MS As Integer = 500

    Function Main(args As String()) As Integer
        Dim port As New SerialPort(args(0), 115200)
        port.NewLine = vbLf
        port.ReadTimeout = 60000
        port.Open()

        Wait_For(port, "START_UPDATE")
        port.Write("ACK_OK" & vbCrLf)
        Dim size As Integer = CInt(Wait_For(port, "BINARY_SIZE").Trim().Split(" "c)(1))
        port.Write("ACK_OK" & vbCrLf)

        ' The host sends the 64-byte chunks that the image needs, padded up to a multiple of 4.
        Dim frames As Integer = (((size + UNIT_SIZE - 1) \ UNIT_SIZE + 3) \ 4) * 4
        Dim image(frames * UNIT_SIZE - 1) As Byte
        Dim frame(FRAME_SIZE - 1) As Byte
        Dim all_good As Boolean = True
        Thread.Sleep(PAUSE_MS)
        port.Write("REQEST" & vbCrLf)

        For n As Integer = 0 To frames - 1
            Dim got As Integer = 0
            Do While got < FRAME_SIZE
                got += port.Read(frame, got, FRAME_SIZE - got)
            Loop
            If BitConverter.ToInt32(frame, 0) <> n * UNIT_SIZE OrElse frame(4) <> Crc8(frame, 6, UNIT_SIZE) Then
                Console.Error.WriteLine("Frame " & n & " failed its address or CRC check")
                all_good = False
            End If
            Array.Copy(frame, 6, image, n * UNIT_SIZE, UNIT_SIZE)
            port.Write("ACK_OK" & vbCrLf)
        Next

        ReDim Preserve image(size - 1)
        File.WriteAllBytes(args(1), image)
        Thread.Sleep(PAUSE_MS)
        port.Write(If(all_good, "Update_End_Success", "Update_End_Fail") & vbCrLf)
        Thread.Sleep(PAUSE_MS)
        port.Close()
        Return If(all_good, 0, 1)
    End Function

    ' Reads lines until one holds the word, and returns that line.
    Function Wait_For(port As SerialPort, word As String) As String
        Dim line As String
        Do
            line = port.ReadLine()
        Loop Until line.Contains(word)
        Return line
    End Function

    ' CRC-8: polynomial 7, initial value 0, most significant bit first, no final XOR.
    Function Crc8(data As Byte(), offset As Integer, count As Integer) As Byte
        Dim crc As Byte = 0
        For Each b As Byte In New ArraySegment(Of Byte)(data, offset, count)
            crc = crc Xor b
            For bit As Integer = 1 To 8
                crc = If((crc And &H80) <> 0, CByte(((crc * 2) Xor 7) And &HFF), CByte((crc * 2) And &HFF))
            Next
        Next
        Return crc
    End Function
End Module
