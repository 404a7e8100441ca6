''' <summary>
''' Holds a set of parameter bytes in the single shared instance TseDat: a six-byte admin code
''' (indices 0..5, reached through the default property so TseDat(i) works), a type byte, a
''' door-mode byte and three AbrZeit bytes (0..2). The public constants give named values for the
''' type (0 to 4) and the door mode (0 to 2). The properties only store and return bytes; beyond the
''' array bounds, nothing is checked.
''' </summary>
Module TSE_Daten
    Public Const TSE6000_Standard As Byte = &H0
    Public Const TSE6000_Hotel As Byte = &H1
    Public Const TSE6000_Hotel_Transponder As Byte = &H2
    Public Const TSE6000_Hotel_Code_Transponder As Byte = &H3
    Public Const TSE6000_Objekt_Transponder As Byte = &H4

    Public Const Zimmertuer As Byte = &H0
    Public Const OptionalerEingag As Byte = &H1
    Public Const OptionalerEingag_9Stellig As Byte = &H2

    Public TseDat As New TSE_PARAMETER

    Public Class TSE_PARAMETER

        Dim AdmCode(5) As Byte 'Admincode
        Dim TSE_Type As Byte
        Dim TSE_TuerMode As Byte
        Dim AbreiseZeit(2) As Byte


        Default Public Property AdminCd(ByVal Nr As Byte) As Byte

            Get
                Return AdmCode(Nr)
            End Get

            Set(ByVal value As Byte)
                AdmCode(Nr) = value

            End Set
        End Property

        Public Property TSE6000() As Byte

            Get
                Return TSE_Type
            End Get

            Set(ByVal Value As Byte)
                TSE_Type = Value
            End Set
        End Property

        Public Property AbrZeit(ByVal zt As Byte) As Byte

            Get
                Return AbreiseZeit(zt)

            End Get

            Set(ByVal Data As Byte)
                AbreiseZeit(zt) = Data
            End Set
        End Property

        Public Property TueEinstellung() As Byte
            Get
                Return TSE_TuerMode
            End Get

            Set(ByVal Value As Byte)
                TSE_TuerMode = value
            End Set
        End Property


    End Class
End Module
