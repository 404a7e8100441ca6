' Defines the frame format shared by sending and receiving, and the handling of received frames.
' SerialData holds the unstuffed transmit frame, computes its CRC and stuffed wire copy in
' TxD_Vorbereiten, and holds the received frame that RxD_Save fills and RxD_CRC checks. A frame is
' STX, a length byte counting everything up to and including the CRC, a control byte from STB and,
' in the BW_PROTOKOLL variant, receiver and sender serial numbers plus reserved bytes at the Prtkl
' offsets, with the CRC last. Auswertung_Empfang dispatches a received frame on its control byte.
Option Strict Off
Option Explicit On

Imports System.Threading

Module Serial_Protokoll

    ' ±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±
    ' Protokoll 
    ' ±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±±± 

    Public Const STX As Byte = &H2        'Startzeichen
    Public Const STX_Lae As Byte = 1        'Startzeichen_Länge
    ''' <summary>
    ''' The single CRC byte sits at index length - CRC_Lae, right after the bytes it covers.
    ''' </summary>
    Public Const CRC_Lae As Byte = 1
    ''' <summary>
    ''' Feeds SInt.Max_Telegr_Lae, so every SerialData frame array has indices 0 .. 120.
    ''' </summary>
    Public Const TxD_Buff_Lae As Integer = 120  'Max.LaengeTelegramm_120 byte
    Public Const RxD_Buff_Lae As Integer = 120  'Max.LaengeTelegramm_120 byte
    Public Const Adr_Laenge As Byte = &H4
    '%%%%%%% Bootkonstanten %%%%%%%%%%
    Private Const Bknst01 As Integer = 60
    Private Const Bknst02 As Integer = 26
    Private Const Bknst03 As Integer = 137
    Private Const Bknst04 As Integer = 94
    Private Const Bknst05 As Integer = 72
    '%%%%%%% Bootkonstanten %%%%%%%%%%

    Public ProgVersion As Integer
    Public Freigabe As Boolean
    Public AdptVers As Byte
    Public str_Glsecret As String
    Public str_Bxsecret As String
    Public str_Cmsecret As String
    Public HistoryFileName As String
    Public UniboxMacID As String
    Public historyFolder As String
    Public EintNr As Integer
    Public BreakUp As Boolean
    Public ScannedMAC(5, 7) As Byte
    Public RxGlsecret(33) As Byte
    Public RxBxsecret(33) As Byte
    Public RxCmsecret(33) As Byte
    Public TxGlsecret(33) As Byte
    Public TxBxsecret(33) As Byte
    Public TxCmsecret(33) As Byte
    Public RndNum(6) As Byte
    Public SerData As New SerialData
    Public RxST As New Auswertung_Empfang

    ''' <summary>
    ''' Each indexed property reads or writes one element of its backing array with no check of its
    ''' own, so an index past the upper bound throws IndexOutOfRangeException; GlobalSct, BoxSct and
    ''' CommSct reach only the Tx secret arrays.
    ''' </summary>
    Public Class SerialData

        Dim B_TxD_Buffer(SInt.Max_Telegr_Lae) As Byte
        Public B_TxD_Data(SInt.Max_Telegr_Lae) As Byte
        Dim B_RxD_Buffer(SInt.Max_Telegr_Lae) As Byte
        Dim B_SNE(SInt.SN_Gr_Dif) As Byte
        Dim B_MACID(SInt.Adr_6byte) As Byte
        Dim B_SNS(SInt.SN_Gr_Dif) As Byte
        Dim B_STB As Byte
        Dim B_LAE As Byte
        Public B_TxD_LAE As Integer

        Public B_TxGlsecret(SInt.SECRET_LAE) As Byte
        Public B_RxGlsecret(SInt.SECRET_LAE) As Byte
        Public B_TxBxsecret(SInt.SECRET_LAE) As Byte
        Public B_RxBxsecret(SInt.SECRET_LAE) As Byte
        Public B_TxCmsecret(SInt.SECRET_LAE) As Byte
        Public B_RxCmsecret(SInt.SECRET_LAE) As Byte

        Public Neus_Paket As Boolean
        Public Antwort As Boolean
        Public Abbruch As Boolean

        ''' <summary>
        ''' As the default property, SerData(i) = x writes byte i of the unstuffed frame; payload
        ''' from Prtkl.Pos_NutzDat on must be set this way before TxD_Vorbereiten.
        ''' </summary>
        Default Public Property TxD_Buffer(ByVal Eint_Nr As Integer) As Byte
            Get
                TxD_Buffer = B_TxD_Buffer(Eint_Nr)
            End Get
            Set(ByVal Data As Byte)
                B_TxD_Buffer(Eint_Nr) = Data
            End Set
        End Property

        Public Property RxD_Buffer(ByVal Eint_Nr As Integer) As Byte
            Get
                RxD_Buffer = B_RxD_Buffer(Eint_Nr)
            End Get
            Set(ByVal Data As Byte)
                B_RxD_Buffer(Eint_Nr) = Data
            End Set
        End Property

        Public Property SN_Empfaenger(ByVal Eint_Nr As Byte) As Byte
            Get
                SN_Empfaenger = B_SNE(Eint_Nr)
            End Get
            Set(ByVal Data As Byte)
                B_SNE(Eint_Nr) = Data
            End Set
        End Property

        Public Property MacId_Empfaenger(ByVal EintNr As Byte) As Byte
            Get
                Return B_MACID(EintNr)
            End Get
            Set(ByVal value As Byte)
                B_MACID(EintNr) = value
            End Set
        End Property

        Public Property GlobalSct(ByVal Eint_Nr As Byte) As Byte
            Get
                GlobalSct = B_TxGlsecret(Eint_Nr)
            End Get
            Set(ByVal Data As Byte)
                B_TxGlsecret(Eint_Nr) = Data
            End Set
        End Property

        Public Property BoxSct(ByVal Eint_Nr As Byte) As Byte
            Get
                BoxSct = B_TxBxsecret(Eint_Nr)
            End Get
            Set(ByVal Data As Byte)
                B_TxBxsecret(Eint_Nr) = Data
            End Set
        End Property

        Public Property CommSct(ByVal Eint_Nr As Byte) As Byte
            Get
                CommSct = B_TxCmsecret(Eint_Nr)
            End Get
            Set(ByVal Data As Byte)
                B_TxCmsecret(Eint_Nr) = Data

            End Set
        End Property

        Public Property SN_Sender(ByVal Eint_Nr As Byte) As Byte
            Get
                SN_Sender = B_SNS(Eint_Nr)
            End Get
            Set(ByVal Data As Byte)
                B_SNS(Eint_Nr) = Data
            End Set
        End Property

        Public Property SteuerByte() As Byte
            Get
                SteuerByte = B_STB
            End Get
            Set(ByVal Data As Byte)
                B_STB = Data
            End Set
        End Property

        ''' <summary>
        ''' Control byte of the last received frame, at index 2; Empfang_Auswerten dispatches on it.
        ''' </summary>
        Public ReadOnly Property Empf_Steuerbyte() As Byte
            Get
                Empf_Steuerbyte = B_RxD_Buffer(Prtkl.Pos_SteuB)
            End Get
        End Property

        Public Property Paketlaenge As Byte
            Get
                Paketlaenge = B_LAE
            End Get
            Set(ByVal Data As Byte)
                B_LAE = Data
            End Set
        End Property

        Public ReadOnly Property Empf_PaketLaenge() As Byte
            Get
                Empf_PaketLaenge = B_RxD_Buffer(Prtkl.Pos_Laenge)
            End Get
        End Property


        ''' <summary>
        ''' Folds bytes 0 .. PaketLaenge into a value kept in 0..255: each step doubles it and adds
        ''' the next byte, subtracting 255 whenever it exceeds 255, and the CRC is 255 minus the
        ''' result. Example for bytes 2, 5: 0*2+2 = 2, 2*2+5 = 9, CRC 246. A CRC of 2 would equal
        ''' STX, so it becomes 253 and never needs stuffing.
        ''' </summary>
        Private Function TxD_CRC(ByVal PaketLaenge As Byte) As Byte

            Dim Berechn_CRC As Integer = 0
            Dim CRC_EndData As Byte

            For TDT As Byte = 0 To PaketLaenge
                Berechn_CRC *= 2
                If Berechn_CRC > 255 Then Berechn_CRC -= 255
                Berechn_CRC += B_TxD_Buffer(TDT)
                If Berechn_CRC > 255 Then Berechn_CRC -= 255
            Next

            CRC_EndData = CByte(255 - Berechn_CRC)
            If CRC_EndData = 2 Then CRC_EndData = 253
            TxD_CRC = CRC_EndData

        End Function


        ''' <summary>
        ''' Same arithmetic over the receive buffer, so a frame passes only if both sides produce
        ''' the same byte, 2-to-253 substitution included.
        ''' </summary>
        Public Function RxD_CRC(ByVal PaketLaenge As Byte) As Byte

            Dim Berechn_CRC As Integer = 0
            Dim CRC_EndData As Byte

            For RDT As Byte = 0 To PaketLaenge
                Berechn_CRC *= 2
                If Berechn_CRC > 255 Then Berechn_CRC -= 255
                Berechn_CRC += B_RxD_Buffer(RDT)
                If Berechn_CRC > 255 Then Berechn_CRC -= 255
            Next

            CRC_EndData = CByte(255 - Berechn_CRC)
            If CRC_EndData = 2 Then CRC_EndData = 253
            RxD_CRC = CRC_EndData

        End Function

        ''' <summary>
        ''' Paketlaenge and SteuerByte must be set first, since STX, B_LAE and B_STB are written
        ''' into the frame here. BW_PROTOKOLL also writes the serial bytes and zeroes the reserved
        ''' ones, STANDARD only adds the CRC, and any other Variante leaves the CRC slot untouched.
        ''' The stuffed copy goes to B_TxD_Data and its byte count to B_TxD_LAE for TxD_Data.
        ''' </summary>
        Public Sub TxD_Vorbereiten(ByVal Variante As String)

            Array.Clear(B_TxD_Data, 0, SInt.Max_Telegr_Lae - 1)

            '==================Paket_Laenge eintragen==============================
            B_TxD_Buffer(Prtkl.Pos_STX) = STX
            B_TxD_Buffer(Prtkl.Pos_Laenge) = B_LAE
            B_TxD_Buffer(Prtkl.Pos_SteuB) = B_STB

            Select Case Variante

                Case "BW_PROTOKOLL"

                    ' SN_Gr_Dif = 4 bytes per number are copied, filling positions 3..6 and 7..10;
                    ' the fifth element of each serial array is not sent.
                    Array.Copy(B_SNE, 0, B_TxD_Buffer, Prtkl.Pos_SN_E0, SInt.SN_Gr_Dif) ' SCANN Sn eintragen
                    Array.Copy(B_SNS, 0, B_TxD_Buffer, Prtkl.Pos_SN_S0, SInt.SN_Gr_Dif) ' Dongle Sn eintragen

                    B_TxD_Buffer(Prtkl.Pos_Res_0) = 0
                    B_TxD_Buffer(Prtkl.Pos_Res_1) = 0
                    B_TxD_Buffer(Prtkl.Pos_Res_2) = 0

                    B_TxD_Buffer(B_LAE - CRC_Lae) = TxD_CRC(B_LAE - 2)

                Case "STANDARD"
                    ' STANDARD puts the CRC at the last counted position, B_LAE - CRC_Lae, right
                    ' after the bytes it covers.
                    B_TxD_Buffer(B_LAE - CRC_Lae) = TxD_CRC(B_LAE - 2)

            End Select

            Dim BufIndex As Integer = 0
            B_TxD_LAE = 0

            ' Each STX after the length byte gets a 0 inserted after it, mirroring stx_kontrolle;
            ' the leading STX and the length byte go out as they are because the receiver reads
            ' them before unstuffing. With SteuerByte SannUnits (2) the wire starts 02, length,
            ' 02, 00.
            For t As Integer = 0 To B_LAE + CRC_Lae
                If t > Prtkl.Pos_Laenge And B_TxD_Buffer(t) = STX Then
                    B_TxD_Data(BufIndex) = B_TxD_Buffer(t)
                    BufIndex += 1
                    B_TxD_Data(BufIndex) = 0
                Else
                    B_TxD_Data(BufIndex) = B_TxD_Buffer(t)
                End If
                BufIndex += 1
            Next t
            ' The count includes the inserted zeros.
            B_TxD_LAE = BufIndex

        End Sub

    End Class
    '%%%%%%%%%%%%% Steuerbyte %%%%%%%%%%%%%%%%%%%%%%
    Public Enum STB As Byte

        ''' <summary>
        ''' Only Dongle_pruefen is handled by Empfang_Auswerten.
        ''' </summary>
        Dongle_pruefen = &H0
        Codeeingabe_ruecksetzen = &H1
        SannUnits = &H2
        ConnectUnit = &H3
        AdminCode = &H4
        Adminrecht_ruecksetzen = &H5

        Ruecksetzen_LiteMode = &H12

        TuerEinstellung = &H1A

        TSE6000_TypeSetup = &H1C
        FruehAbreise = &H1D
        Reorganisieren = &H1E
        ReorgFertig_abfragen = &H1F

        Komunik_Error = &HF0

    End Enum
    '%%%%%%%%%%%%% Steuerbyte %%%%%%%%%%%%%%%%%%%%%%
    '%%%%%%%%%%%%% Telegram Aufbau%%%%%%%%%%%%%%%%%%%%%%
    Public Enum Prtkl As Byte

        ''' <summary>
        ''' Byte offsets within a frame; payload starts at 14 and the CRC follows at length - 1.
        ''' </summary>
        Pos_STX = 0
        Pos_Laenge = 1
        Pos_SteuB = 2
        Pos_SN_E0 = 3
        Pos_SN_E1 = 4
        Pos_SN_E2 = 5
        Pos_SN_E3 = 6
        Pos_SN_S0 = 7
        Pos_SN_S1 = 8
        Pos_SN_S2 = 9
        Pos_SN_S3 = 10
        Pos_Res_0 = 11
        Pos_Res_1 = 12
        Pos_Res_2 = 13
        Pos_NutzDat = 14

    End Enum
    '%%%%%%%%%%%%% Telegram Aufbau%%%%%%%%%%%%%%%%%%%%%%
    '%%%%%%%%%%%%% Puffergrenzen %%%%%%%%%%%%%%%%%%%%%%
    Public Enum SInt As Integer

        ''' <summary>
        ''' Upper bounds of the SerialData arrays.
        ''' </summary>
        Max_Telegr_Lae = TxD_Buff_Lae
        SN_Gr_Dif = 4
        Adr_6byte = 6
        SECRET_LAE = 33

    End Enum
    '%%%%%%%%%%%%% Puffergrenzen %%%%%%%%%%%%%%%%%%%%%%
    Public Enum Antwz As Integer
        ''' <summary>
        ''' Waiting times in milliseconds; AdminCheckOut sleeps for ms_1500.
        ''' </summary>
        ms_400 = 400
        ms_500 = 500
        ms_600 = 600
        ms_800 = 800
        ms_1000 = 1000
        ms_1500 = 1500
        ms_2000 = 2000
        ms_2500 = 2500
        ms_3000 = 3000
        ms_5000 = 5000
        ms_8000 = 8000
        ms_10000 = 10000
    End Enum

    Public Class Auswertung_Empfang

        Public AdminCheckOutthread As Thread
        Public RegStart As Boolean

        ''' <summary>
        ''' Thread body: unless RegStart is set it waits 1.5 s and then calls
        ''' TxDsetup.AdminAbmelden; with RegStart set it suspends the thread held in
        ''' AdminCheckOutthread instead.
        ''' </summary>
        Private Sub AdminCheckOut()

            If Not RegStart Then
                System.Threading.Thread.Sleep(Antwz.ms_1500)
                TxDsetup.AdminAbmelden()
            Else
                AdminCheckOutthread.Suspend()
            End If

        End Sub

        ''' <summary>
        ''' Called by Form_main.Timer2 once RxD_Save has taken a frame with a matching CRC.
        ''' </summary>
        Public Sub Empfang_Auswerten()

            ' Any other control byte is ignored.
            Select Case SerData.Empf_Steuerbyte
                Case STB.Dongle_pruefen
                    Dongle_Pruefen_0x68()
            End Select

        End Sub

        ''' <summary>
        ''' Maps both 0 and 10 to "0"; other values become decimal text, e.g. 37 gives "37".
        ''' </summary>
        Private Function DatConvert(ByVal Bdat As Byte) As String

            If (Bdat = 0 Or Bdat = 10) Then
                DatConvert = Convert.ToString(0)
            Else
                DatConvert = Convert.ToString(Bdat)
            End If

        End Function

        Private Sub Dongle_Pruefen_0x68()

            ' Only length 24 is accepted, which puts the CRC at index 23 and the fields read below
            ' at payload indices 15..22.
            If SerData.RxD_Buffer(Prtkl.Pos_Laenge) = 24 Then ' Check if correct adapter
                ' Convert.ToString with base 16 gives lowercase hex without leading zeros, so
                ' bytes 0x0A and 0x05 appear as a and 5.
                Dim USBSN As String = "USB-SN: " & Convert.ToString(SerData.RxD_Buffer(15), 16) & "." & Convert.ToString(SerData.RxD_Buffer(16), 16) _
                                      & "." & Convert.ToString(SerData.RxD_Buffer(17), 16) & "." & Convert.ToString(SerData.RxD_Buffer(18), 16)
                Form_main.ListBox1.Items.Add(USBSN)
                Dim Version As String = "Version: " & Convert.ToString(SerData.RxD_Buffer(19), 16) & "." & Convert.ToString(SerData.RxD_Buffer(20), 16)
                Form_main.ListBox1.Items.Add(Version)
                Select Case SerData.RxD_Buffer(21)

                    Case 0

                        Form_main.ListBox1.Items.Add("Type Dongle")

                    Case 1

                        Form_main.ListBox1.Items.Add("Type Enrollment")

                End Select

                Select Case SerData.RxD_Buffer(22)

                    Case 3

                        Form_main.ListBox1.Items.Add("secuENTRY LIGHT-Software")

                    Case 4

                        Form_main.ListBox1.Items.Add("secuENTRY SYSTEM-Software")

                    Case 5

                        Form_main.ListBox1.Items.Add("secuENTRY SYSTEM PLUS-Software")

                End Select

                Form_main.ListBox1.Items.Add("===========================================")

                ' Writes the entry at USBcnt - 1, so USBcnt must be at least 1 here or the index
                ' is out of range.
                USB(USBcnt - 1).Sn = 1
                USB(USBcnt - 1).Sn0 = 2
                USB(USBcnt - 1).Sn1 = 3
                USB(USBcnt - 1).Sn2 = 4
                USB(USBcnt - 1).Sn3 = 5

                USB(USBcnt - 1).Hd = 6


                USB(USBcnt - 1).Ch = True


                OBJ_Init.ComNummer = Form_main.SerialPort1.PortName
                Freigabe = True
                Form_main.ToolStripLabel1.ForeColor = Color.Green
                AdptVers = 4

            Else

                MsgBox("!!! Wrong Adapter !!!")

            End If
            ' Runs after both outcomes, including a rejected adapter.
            DongleScann.D_Check.Adapter_pruefen(Registry.USB_Number)

        End Sub

    End Class

End Module
