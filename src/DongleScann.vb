''' <summary>
''' Keeps a table of USB adapter identifications with a shared counter, and a Dongle object that
''' draws five random key bytes when the module is first used. USBcnt is both the number of adapters
''' already addressed and the index of the next one in Prolific_USB, so USB_IDreset must run before
''' a new scan starts. Each Adapter_pruefen call moves the serial port to the next adapter and sends
''' the dongle check.
''' </summary>
Module DongleScann


    Public Structure USB_Identifikation
        Dim Sn As String
        Dim Nm As String
        Dim Cm As String
        Dim Rs As String
        Dim Ch As Boolean
        Dim Sn0 As Byte
        Dim Sn1 As Byte
        Dim Sn2 As Byte
        Dim Sn3 As Byte
        Dim Hd As Double
    End Structure
    ''' <summary>
    ''' Shared by USB_IDreset and Adapter_pruefen and changed only by them in this module.
    ''' </summary>
    Public USBcnt As Integer
    Public USB(200) As USB_Identifikation

    Public Sub USB_IDreset()
        Dim x As Integer

        ' Resetting the counter restarts the adapter scan at the first entry of Prolific_USB.
        USBcnt = 0
        For x = 0 To 199
            USB(x).Sn = Nothing
            USB(x).Rs = Nothing
            USB(x).Nm = Nothing
            USB(x).Cm = Nothing
            USB(x).Ch = Nothing
            USB(x).Sn0 = 0
            USB(x).Sn1 = 0
            USB(x).Sn2 = 0
            USB(x).Sn3 = 0
            USB(x).Hd = 0
        Next x
    End Sub


    ''' <summary>
    ''' Created once per run, so the keys stay fixed while the program runs but differ between runs.
    ''' </summary>
    Public D_Check As Dongle = New Dongle

    Public Class Dongle
        Private ks01, ks02, ks03, ks04, ks05 As String

        Public Sub New()
            ks01 = "A0"
            ks02 = "B0"
            ks03 = "C0"
            ks04 = "D0"
            ks05 = "E0"
            ' The fixed "A0" to "E0" values are overwritten here at once, so they are never
            ' visible through the properties.
            Key_gen_hex()
        End Sub

        Private Sub Key_gen_hex()
            Dim random As New Random(Environment.TickCount)
            Randomize()

            ' Next(1, 255) excludes 255, giving 1 to 254. The "x" format is lower case and
            ' unpadded, so 10 becomes "a" and 254 becomes "fe".
            Dim Zufall As Int64 = random.Next(1, 255)

            ks01 = Trim(Zufall.ToString("x"))
            Zufall = random.Next(1, 255)

            ks02 = Trim(Zufall.ToString("x"))
            Zufall = random.Next(1, 255)

            ks03 = Trim(Zufall.ToString("x"))
            Zufall = random.Next(1, 255)

            ks04 = Trim(Zufall.ToString("x"))
            Zufall = random.Next(1, 255)

            ks05 = Trim(Zufall.ToString("x"))
        End Sub

        ''' <summary>
        ''' Sends the dongle check to the next of the Anzahl adapters in Prolific_USB. Its answer
        ''' reaches Dongle_Pruefen_0x68, which calls this again for the adapter after it.
        ''' </summary>
        Public Sub Adapter_pruefen(ByVal Anzahl As Integer)
            ' Ends the chain once every adapter has been addressed. With Anzahl 0 nothing is sent.
            If USBcnt < Anzahl Then
                SerialPort1_Schliessen()
                ' The port is set up with the adapter at USBcnt before the counter is raised, so
                ' adapter 0 is checked first.
                Comport_Init(Prolific_USB(USBcnt))
                USBcnt += 1
                SerialPort1_Oeffnen()
                ' Gives 02 04 00 EF.
                SerData.Paketlaenge = 4
                SerData.SteuerByte = STB.Dongle_pruefen
                SerData.TxD_Vorbereiten("STANDARD")
                TxD_Data(Enumerated.Type.TXD_TYPE_BYTE, SerData.B_TxD_LAE, "")
            End If
        End Sub

        ''' <summary>
        ''' Each key is a one- or two-character lower-case hex string.
        ''' </summary>
        Public ReadOnly Property Key_01() As String
            Get
                Return ks01
            End Get
        End Property
        Public ReadOnly Property Key_02() As String
            Get
                Return ks02
            End Get
        End Property
        Public ReadOnly Property Key_03() As String
            Get
                Return ks03
            End Get
        End Property
        Public ReadOnly Property Key_04() As String
            Get
                Return ks04
            End Get
        End Property
        Public ReadOnly Property Key_05() As String
            Get
                Return ks05
            End Get
        End Property

    End Class


End Module
