' Stand-in for the flashing tool dprg.exe (an esptool build) and for the ESP32 board on the serial port.
' It takes esptool's erase_flash and write_flash arguments, opens the port, prints the lines that
' esptool prints and keeps the board's 4 MB flash as an image file for that port in the temp folder.
' It talks to no chip.
Module ModuleDprg

    Const flashSize As Integer = &H400000
    Const blockSize As Integer = &H400

    Function Main(args As String()) As Integer
        Dim port = args(Array.IndexOf(args, "--port") + 1)
        Dim writes As New List(Of KeyValuePair(Of Integer, String))
        If args.Contains("write_flash") Then
            For i = Array.IndexOf(args, "--flash_size") + 2 To args.Length - 2 Step 2
                If Not IO.File.Exists(args(i + 1)) Then
                    Console.Error.WriteLine("No such file or directory: " & args(i + 1))
                    Return 2
                End If
                writes.Add(New KeyValuePair(Of Integer, String)(Convert.ToInt32(args(i), 16), args(i + 1)))
            Next
        End If
        Console.WriteLine("esptool.py v3.3 (stand-in)")
        Try
            Using serial As New IO.Ports.SerialPort(port)
                serial.Open()
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 2
        End Try
        Threading.Thread.Sleep(2000) ' the board waits for its boot button
        Console.WriteLine("Connecting....")

        Dim image = IO.Path.Combine(IO.Path.GetTempPath(), "dprg-" & IO.Path.GetFileName(port) & ".bin")
        Dim flash = If(IO.File.Exists(image), IO.File.ReadAllBytes(image), Enumerable.Repeat(CByte(&HFF), flashSize).ToArray())
        If args.Contains("erase_flash") Then
            Console.WriteLine("Erasing flash (this may take a while)...")
            Threading.Thread.Sleep(1000)
            flash = Enumerable.Repeat(CByte(&HFF), flashSize).ToArray()
            Console.WriteLine("Chip erase completed successfully")
        End If
        For Each w In writes
            Dim data = IO.File.ReadAllBytes(w.Value)
            Dim blocks = Math.Max(1, (data.Length + blockSize - 1) \ blockSize)
            For b = 0 To blocks - 1
                Console.WriteLine("Writing at 0x{0:x8}... ({1} %)", w.Key + b * blockSize, (b + 1) * 100 \ blocks)
                Threading.Thread.Sleep(10)
            Next
            Array.Copy(data, 0, flash, w.Key, data.Length)
            Console.WriteLine("Wrote {0} bytes at 0x{1:x8}", data.Length, w.Key)
        Next
        IO.File.WriteAllBytes(image, flash)
        Console.WriteLine("Hard resetting via RTS pin...")
        Return 0
    End Function

End Module
