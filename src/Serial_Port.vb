' Drives one serial link through Form_main.SerialPort1. Comport_Init checks that the named port
' exists and sets it to 115200 baud, 8 data bits, no parity and one stop bit. SerialPort1_Oeffnen
' and SerialPort1_Schliessen open and close the port, and TxD_Data writes either the frame
' prepared in SerData or a string. Received bytes pass one at a time through RxD_Save, reached via
' the DatenSpeichern delegate, which rebuilds the frame in SerData's receive buffer, removes
' stuffing through stx_kontrolle and checks the CRC. The shared REC structure carries the
' receiver's step, index and previous byte between calls, so bytes must be fed in arrival order.
Option Strict Off
Option Explicit On

Imports System.IO.Ports
Imports System.Text
Module Serial_Port

    Public COM_PORT As String = "COM12"

    Public RxD_Buffer(RxD_Buff_Lae) As Byte
    ''' <summary>
    ''' Replaced outright by the string path of TxD_Data with the ASCII bytes of the command, so
    ''' from then on its length follows that string, not TxD_Buff_Lae.
    ''' </summary>
    Public TxD_Buffer(TxD_Buff_Lae) As Byte

    Public str_PortListe() As String
    Public Pufferstring As String
    Public Const RECEIVE_TYPE As Integer = 2

    Private Enum Baud
        B_9600 = 9600
        B_19200 = 19200
        B_38400 = 38400
        B_48000 = 48000
        B_57600 = 57600
        B_67200 = 67200
        B_76800 = 76800
        B_86400 = 86400
        B_96000 = 96000
        B_105600 = 105600
        B_115200 = 115200
    End Enum

    ''' <summary>
    ''' Receiver state kept between RxD_Save calls: Dat is the byte to process, BtAlt the byte
    ''' before it (needed to spot a stuffed zero after STX), ti the next write index, Schritt the
    ''' step (0 wait for STX, 1 length, 2 body and CRC), PktLae the frame length, CRC_Emp and
    ''' CRC_Ber the received and computed checksums.
    ''' </summary>
    Public Structure RxD_Steuerung
        Dim Dat As Byte
        Dim BtAlt As Byte
        Dim ti As Byte
        Dim Schritt As Byte
        Dim PktLae As Integer
        Dim CRC_Emp As Byte
        Dim CRC_Ber As Byte
        Dim NewDat As Boolean
    End Structure

    Public REC As RxD_Steuerung
    ''' <summary>
    ''' Only route for outside code to run the private RxD_Save; the caller must put one received
    ''' byte into REC.Dat before each invocation.
    ''' </summary>
    Public DatenSpeichern As New DelegateSub(AddressOf RxD_Save)

    Public Delegate Sub DelegateSub()

    Private Sub RxD_Save()

        Select Case REC.Schritt

            ' Any byte other than STX is dropped here, and NewDat from the previous frame is
            ' cleared as soon as the next byte arrives.
            Case 0
                REC.NewDat = False
                REC.ti = 0
                If REC.Dat = STX Then
                    SerData.RxD_Buffer(REC.ti) = REC.Dat
                    REC.BtAlt = REC.Dat
                    REC.ti += 1
                    REC.Schritt = 1
                End If

            Case 1
                ' The length counts the whole frame from STX through the CRC, so the CRC sits at
                ' index PktLae - 1; the limit Max_Telegr_Lae + 1 = 121 puts it at index 120, the
                ' last slot of the buffer. Anything below 2 or above 121 restarts the search for
                ' STX.
                If REC.BtAlt = STX And REC.Dat >= 2 And REC.Dat <= SInt.Max_Telegr_Lae + 1 Then
                    REC.PktLae = REC.Dat
                    SerData.RxD_Buffer(REC.ti) = REC.Dat
                    REC.BtAlt = REC.Dat
                    REC.ti += 1
                    REC.Schritt +=1
                Else
                    REC.Schritt = 0
                End If

            Case 2
                ' Body bytes fill indices 2 .. PktLae - 2; for PktLae = 5 the bytes at ti 2 and 3
                ' are stored here and the byte arriving at ti 4 is taken as the CRC.
                If REC.ti < REC.PktLae - 1 Then
                    SerData.RxD_Buffer(REC.ti) = stx_kontrolle(REC.BtAlt, REC.Dat)
                    REC.BtAlt = REC.Dat
                    REC.ti += 1
                Else
                    ' An STX as last body byte is followed by a stuffed zero before the CRC;
                    ' stx_kontrolle steps ti back so it stays at PktLae - 1 and the next byte is
                    ' still read as the CRC.
                    If REC.BtAlt = STX And REC.Dat = 0 Then
                        SerData.RxD_Buffer(REC.ti) = stx_kontrolle(REC.BtAlt, REC.Dat)
                        REC.BtAlt = REC.Dat
                        REC.ti += 1
                    Else
                        SerData.RxD_Buffer(REC.ti) = stx_kontrolle(REC.BtAlt, REC.Dat)
                        REC.ti += 1
                        ' The CRC covers indices 0 .. PktLae - 2, that is STX, length and body.
                        REC.CRC_Emp = SerData.RxD_Buffer(REC.PktLae - 1)
                        SerData.RxD_Buffer(REC.PktLae - 1) = 0
                        REC.CRC_Ber = SerData.RxD_CRC(REC.PktLae - 2)
                        If REC.CRC_Ber = REC.CRC_Emp Then
                            REC.NewDat = True
                            REC.Schritt = 0
                            ' Evaluation is deferred to a 10 ms Timer2 tick instead of running
                            ' inside this byte handler; on a mismatch the frame is dropped without
                            ' notice.
                            Form_main.Timer2.Interval = 10
                            Form_main.Timer2.Enabled = True
                        Else
                            REC.Schritt = 0
                        End If
                    End If
                End If

        End Select

    End Sub


    ''' <summary>
    ''' Returns 1 only when str_COM exactly matches a system serial port name; Comport_Init uses the
    ''' byte as a Boolean.
    ''' </summary>
    Private Function Comport_Check(ByVal str_COM As String) As Byte

        Dim Check As Byte = 0
        For Each str_com1 As String In My.Computer.Ports.SerialPortNames
            If str_COM = str_com1 Then
                Check = 1
            End If
        Next

        Return Check
    End Function

    ''' <summary>
    ''' Only configures the port, and only if it exists and is closed; SerialPort1_Oeffnen must
    ''' follow to open it. Resetting REC.Schritt first discards any half-received frame.
    ''' </summary>
    Public Sub Comport_Init(ByVal str_COM As String)

        REC.Schritt = 0
        If Comport_Check(str_COM) Then
            With Form_main.SerialPort1
                If Not .IsOpen Then

                    Try

                        If str_COM <> Nothing Then

                            .PortName = str_COM
                            .BaudRate = Baud.B_115200
                            .DataBits = 8
                            .Parity = Parity.None
                            .StopBits = StopBits.One
                            .WriteTimeout = 1
                            .ReadTimeout = 1

                        Else
                            MsgBox("Ungültige COM_Nummer")
                        End If

                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "COM zugriff fehgeschlagen", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    End Try

                End If

            End With
        End If


    End Sub

    Public Sub SerialPort1_Oeffnen()
        With Form_main.SerialPort1           'serielle Port 1 Offnen
            If Not .IsOpen Then
                Try

                    .Open()


                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Offnen SerialPort1 fehlgeschlagen")
                End Try
            End If
        End With

    End Sub

    Public Sub SerialPort1_Schliessen()

        With Form_main.SerialPort1
            If .IsOpen = True Then
                Try
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                    .Close()
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Schließen SerialPort1 fehlgeschlagen")
                End Try
            End If
        End With

    End Sub

    ''' <summary>
    ''' TXD_TYPE_BYTE sends SerData.B_TxD_Data as built by TxD_Vorbereiten and ignores the other
    ''' arguments; TXD_TYPE_STRING sends the first TxD_Length ASCII bytes of str_Befehl;
    ''' TXD_TYPE_BLÖCKE passes the whole string to SerialPort.Write. Exceptions end in a message
    ''' box, not in the caller.
    ''' </summary>
    Public Function TxD_Data(ByVal TxD_Type As Integer, _
                    ByRef TxD_Length As Byte, ByVal str_Befehl As String) As Byte

        Dim Ascii As Encoding = New ASCIIEncoding()

        With Form_main.SerialPort1
            Try

                Select Case TxD_Type
                    Case Enumerated.Type.TXD_TYPE_BYTE
                        '============================================================================
                        '=====TxD_Length = Anzahl den Empfangenen Bytes==============================
                        .BaseStream.Write(SerData.B_TxD_Data, 0, SerData.B_TxD_LAE)
                        '============================================================================

                    Case Enumerated.Type.TXD_TYPE_STRING
                        TxD_Buffer = Ascii.GetBytes(str_Befehl)
                        .BaseStream.Write(TxD_Buffer, 0, TxD_Length)

                    Case Enumerated.Type.TXD_TYPE_BLÖCKE
                        .Write(str_Befehl)

                    Case Else
                        MessageBox.Show("Transmitt_Type Error ")

                End Select



            Catch ex As Exception
                MessageBox.Show(ex.Message, "Serialport Transmitt_ERROR ")
            End Try

        End With

    End Function


    Public Function TxD_Data() As Byte

        With Form_main.SerialPort1
            Try

                .BaseStream.Write(SerData.B_TxD_Data, 0, SerData.B_TxD_LAE)
                .BaseStream.Flush()

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Serialport Transmitt_ERROR ")
            End Try
        End With
    End Function

    ''' <summary>
    ''' Undoes the sender's stuffing, where each STX after the length byte is followed by 0: after
    ''' an STX a 0 is absorbed by stepping REC.ti back and returning STX, any other byte aborts the
    ''' frame by setting REC.Schritt to 0, and bytes not after an STX pass unchanged.
    ''' </summary>
    Private Function stx_kontrolle(ByVal D_alt As Byte, ByVal D_neu As Byte) As Byte

        If D_alt = STX Then
            If D_neu = 0 Then
                REC.ti -= 1
                Return STX
            Else
                REC.Schritt = 0
                Return 0
            End If
        Else
            Return D_neu
        End If

    End Function


End Module

''' <summary>
''' Kinds of sending that TxD_Data(TxD_Type, ...) takes.
''' </summary>
Public Class Enumerated
    Public Enum [Type] As Integer
        TXD_TYPE_BYTE = 0
        TXD_TYPE_STRING = 1
        TXD_TYPE_BLÖCKE = 2
    End Enum
End Class
