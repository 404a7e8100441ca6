''' <summary>
''' Holds one shared TxD_Setup, created with radio channel 1 and no admin right, which stores the
''' channel and the admin flag. AdminAbmelden builds a four-byte telegram with the admin-reset
''' control byte, sends it, and then clears the flag locally.
''' </summary>
Module HTSE_SetupSenden

    Public TxDsetup As New TxD_Setup

    Public Class TxD_Setup
        Private RfidKanal As Byte
        Private AdmRecht As Boolean

        Public Sub New(Optional ByVal RfKa As Byte = 1, Optional ByVal AdmR As Boolean = False)
            ' Goes through the property setter, so any later logic added there also applies to the
            ' constructor value.
            MyClass.Funkkanal = RfKa
            AdmRecht = AdmR
        End Sub

        Public Property Funkkanal() As Byte
            Get
                Return RfidKanal
            End Get
            Set(ByVal value As Byte)
                RfidKanal = value
            End Set
        End Property
        Public Property AdminRecht() As Boolean
            Get
                Return AdmRecht
            End Get
            Set(ByVal value As Boolean)
                AdmRecht = value
            End Set
        End Property

        ''' <summary>
        ''' Sends the telegram that takes the admin right back and clears it here as well.
        ''' </summary>
        Public Sub AdminAbmelden()
            SerData.Paketlaenge = 4
            SerData.SteuerByte = STB.Adminrecht_ruecksetzen
            SerData.TxD_Vorbereiten("STANDARD")
            TxD_Data(Enumerated.Type.TXD_TYPE_BYTE, SerData.B_TxD_LAE, "")
            ' The flag is cleared after the send call without waiting for any answer.
            AdmRecht = False
        End Sub

        Public Function WakeupSenden() As Byte

        End Function

        Public Function Setup_Funkkanal() As Byte

        End Function

    End Class


End Module
