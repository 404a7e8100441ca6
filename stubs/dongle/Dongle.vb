' Stand-in for the door-lock system's USB dongle, a device this machine does not have. It is the
' far end of a socat pty pair whose other end SydeZa opens as its serial port:
'   socat pty,raw,echo=0,link=/dev/ttyUSB0 pty,raw,echo=0,link=<far end>
'   mono Dongle.exe <far end> <serial number> <version> <type> <software>
' Serial number (four bytes) and version (two bytes) are dotted hex, as SydeZa lists them, e.g.
' 12.34.56.78 and 1.2; type is 0 (dongle) or 1 (enrollment), software 3, 4 or 5.
' Each telegram taken is printed; the dongle check (control byte 00) gets the 24-byte answer.
Module Dongle

    Const STX As Byte = 2

    Sub Main(ByVal args() As String)
        Dim answer(23) As Byte
        answer(0) = STX
        answer(1) = 24
        Dim serial() As String = args(1).Split("."c)
        Dim version() As String = args(2).Split("."c)
        For i As Integer = 0 To 3
            answer(15 + i) = Convert.ToByte(serial(i), 16)
        Next
        answer(19) = Convert.ToByte(version(0), 16)
        answer(20) = Convert.ToByte(version(1), 16)
        answer(21) = CByte(args(3))
        answer(22) = CByte(args(4))
        answer(23) = Crc(answer, 22)
        Dim reply() As Byte = Stuffed(answer)

        Using port As New IO.FileStream(args(0), IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite, 1)
            Do
                Dim telegram() As Byte = ReadTelegram(port)
                If telegram Is Nothing Then Exit Do
                Console.WriteLine("taken: " & BitConverter.ToString(telegram))
                If telegram(2) = 0 Then
                    port.Write(reply, 0, reply.Length)
                    port.Flush()
                    Console.WriteLine("answered: " & BitConverter.ToString(reply))
                End If
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' The next telegram with a valid length and CRC, unstuffed; Nothing at the end of the stream.
    ''' A data STX not followed by its 00 drops the telegram, as SydeZa's receiver does.
    ''' </summary>
    Function ReadTelegram(ByVal port As IO.Stream) As Byte()
        Do
            Dim b As Integer = port.ReadByte()
            If b < 0 Then Return Nothing
            If b <> STX Then Continue Do
            Dim length As Integer = port.ReadByte()
            If length < 3 OrElse length > 121 Then Continue Do
            Dim telegram(length - 1) As Byte
            telegram(0) = STX
            telegram(1) = CByte(length)
            Dim whole As Boolean = True
            For n As Integer = 2 To length - 1
                b = port.ReadByte()
                If b < 0 Then Return Nothing
                telegram(n) = CByte(b)
                If b = STX AndAlso port.ReadByte() <> 0 Then
                    whole = False
                    Exit For
                End If
            Next
            If Not whole Then Continue Do
            If Crc(telegram, length - 2) = telegram(length - 1) Then Return telegram
            Console.WriteLine("CRC wrong: " & BitConverter.ToString(telegram))
        Loop
    End Function

    ''' <summary>
    ''' SydeZa's checksum over bytes 0 to last: double, add, fold above 255, then 255 minus the
    ''' sum, with 2 turned into 253.
    ''' </summary>
    Function Crc(ByVal data() As Byte, ByVal last As Integer) As Byte
        Dim sum As Integer = 0
        For i As Integer = 0 To last
            sum *= 2
            If sum > 255 Then sum -= 255
            sum += data(i)
            If sum > 255 Then sum -= 255
        Next
        Dim result As Byte = CByte(255 - sum)
        If result = 2 Then result = 253
        Return result
    End Function

    ''' <summary>
    ''' Every STX after the length byte is followed by a 00.
    ''' </summary>
    Function Stuffed(ByVal telegram() As Byte) As Byte()
        Dim bytes As New List(Of Byte)
        For i As Integer = 0 To telegram.Length - 1
            bytes.Add(telegram(i))
            If i > 1 AndAlso telegram(i) = STX Then bytes.Add(0)
        Next
        Return bytes.ToArray()
    End Function

End Module
