''' <summary>
''' Holds the program's name, the directory of the running assembly, and a settings record that is
''' loaded from and saved to a fixed text file under that directory. Verzeichniss_ermitteln must run
''' before Initialisierung reads or writes. Both file methods build the path from OBJ_ProjVerz and
''' stop with a message while it is still empty. The settings file is line-based: four header lines,
''' then six value lines in a fixed order for the one known format tag. InitLaden and InitSchreiben
''' both follow that order.
''' </summary>
Module Datei_Verzeichniss
    Public Const SoftwareBezeichnung As String = "Fingerscan_Administratio Software"
    ''' <summary>
    ''' These shared instances live as long as the module. OBJ_Init reads its directory from
    ''' OBJ_ProjVerz rather than holding its own.
    ''' </summary>
    Public OBJ_ProjVerz As Projektverzeichniss = New Projektverzeichniss()
    Public OBJ_Init As Initialisierung = New Initialisierung()

    Public Class Projektverzeichniss
        ''' <summary>
        ''' This stays Nothing until Verzeichniss_ermitteln runs, and the file methods treat that as
        ''' a path error.
        ''' </summary>
        Private str_Path As String = Nothing

        Public ReadOnly Property Verzeichniss() As String
            Get
                Return str_Path
            End Get
        End Property

        Public Sub Verzeichniss_ermitteln()
            ' This uses the folder of the executing assembly file, not the current working
            ' directory, so the settings path does not depend on how the program was started. For
            ' example, an assembly at C:\App\prog.exe gives C:\App.
            str_Path = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        End Sub
    End Class
    '--------------------------------------------
    ' Initialisierungsdaten
    '--------------------------------------------
    Public Class Initialisierung

        Private str_DatVersion As String
        Private str_Erstellt As String
        Private str_letzteaenderung As String
        ''' <summary>
        ''' This is the row count from the fourth header line. It has no property and is only
        ''' carried from InitLaden to InitSchreiben unchanged.
        ''' </summary>
        Private str_AnzROW As String
        Private str_Sprache As String
        Private str_Funkkanal As String
        Private str_DongleCom As String
        Private str_AutoScann As String
        Private str_UsbType As String
        Private str_UsbSerial As String
        Private str_USBID As String

        ''' <summary>
        ''' The properties are plain accessors over the fields, and nothing reaches the file until
        ''' InitSchreiben is called.
        ''' </summary>
        Public Property InitVersion() As String
            Get
                Return str_DatVersion
            End Get
            Set(ByVal Value As String)
                str_DatVersion = Value
            End Set
        End Property
        Public Property InitErstellungDatum() As String
            Get
                Return str_Erstellt
            End Get
            Set(ByVal Value As String)
                str_Erstellt = Value
            End Set
        End Property
        Public Property InitAenderungsDatum() As String
            Get
                Return str_letzteaenderung
            End Get
            Set(ByVal Value As String)
                str_letzteaenderung = Value
            End Set
        End Property
        Public Property InitSprache() As String
            Get
                Return str_Sprache
            End Get
            Set(ByVal Value As String)
                str_Sprache = Value
            End Set
        End Property
        Public Property InitKanal() As String
            Get
                Return str_Funkkanal
            End Get
            Set(ByVal Value As String)
                str_Funkkanal = Value
            End Set
        End Property

        Public Property ComNummer() As String
            Get
                Return str_DongleCom
            End Get
            Set(ByVal Value As String)
                str_DongleCom = Value
            End Set
        End Property

        Public Property ComScann() As String
            Get
                Return str_AutoScann
            End Get
            Set(ByVal Value As String)
                str_AutoScann = Value
            End Set
        End Property

        Public Property USBtype() As String
            Get
                Return str_UsbType
            End Get
            Set(ByVal Value As String)
                str_UsbType = Value
            End Set
        End Property

        Public Property USBserial() As String
            Get
                Return str_UsbSerial
            End Get
            Set(ByVal Value As String)
                str_UsbSerial = Value
            End Set
        End Property

        Public Sub InitLaden()
            Dim str_Dir As String
            Dim srFm As IO.StreamReader

            ' In VB, comparing a String with Nothing treats Nothing as an empty string, so an
            ' unset directory and an empty one both end in the path error.
            If OBJ_ProjVerz.Verzeichniss <> Nothing Then
                str_Dir = OBJ_ProjVerz.Verzeichniss
                Try
                    ' Read as UTF-8, the encoding InitSchreiben writes. False turns off
                    ' byte-order-mark detection.
                    srFm = New IO.StreamReader(str_Dir & "\DAT\FS_2008DINIT.BWINIT", System.Text.Encoding.UTF8, False)
                Catch e As Exception
                    MessageBox.Show("ERROR : " & e.Message)
                    Exit Sub
                End Try
            Else
                MsgBox("Project-Path Error! ERROR NR.: 000001")
                Exit Sub
            End If

            ' The first four lines are read for every format. ReadLine returns Nothing once the
            ' file runs out, so a short file leaves the later fields Nothing instead of raising an
            ' error.
            Me.str_DatVersion = srFm.ReadLine()

            Me.str_Erstellt = srFm.ReadLine()

            Me.str_letzteaenderung = srFm.ReadLine()

            Me.str_AnzROW = srFm.ReadLine()

            ' Only the tag VERS_0x0001 defines the remaining six lines. Any other tag shows a
            ' warning and leaves the six value fields as they were before the call.
            Select Case Me.str_DatVersion
                Case "VERS_0x0001" '-------------------------------------------------------------------------------
                    Me.str_Sprache = srFm.ReadLine()

                    Me.str_Funkkanal = srFm.ReadLine()

                    Me.str_DongleCom = srFm.ReadLine()

                    Me.str_AutoScann = srFm.ReadLine()

                    Me.str_UsbType = srFm.ReadLine()

                    Me.str_UsbSerial = srFm.ReadLine()

                Case Else
                    MsgBox("WARNING!" & vbCr & "BW-ERROR Number 0x0001/001" & vbCr & "READ ERROR", MsgBoxStyle.Information, Datei_Verzeichniss.SoftwareBezeichnung)
                    srFm.Close()
                    Exit Sub
            End Select
            srFm.Close()

        End Sub

        Public Sub InitSchreiben()
            Dim str_Dir As String
            Dim Schreiber As IO.StreamWriter

            If OBJ_ProjVerz.Verzeichniss <> Nothing Then
                str_Dir = OBJ_ProjVerz.Verzeichniss
                Try
                    ' Opening this writer replaces the existing file content. The lines below are
                    ' written in the same order InitLaden reads them.
                    Schreiber = New IO.StreamWriter(str_Dir & "\DAT\FS_2008DINIT.BWINIT")
                Catch e As Exception
                    MessageBox.Show("ERROR : " & e.Message)
                    Exit Sub
                End Try
            Else
                MsgBox("Project-Path Error! ERROR NR.: 000001")
                Exit Sub
            End If

            Schreiber.WriteLine(str_DatVersion)
            Schreiber.WriteLine(str_Erstellt)
            Schreiber.WriteLine(str_letzteaenderung)
            Schreiber.WriteLine(str_AnzROW)

            Select Case Me.str_DatVersion
                Case "VERS_0x0001" '-------------------------------------------------------------------------------
                    Schreiber.WriteLine(str_Sprache)
                    Schreiber.WriteLine(str_Funkkanal)
                    Schreiber.WriteLine(str_DongleCom)
                    Schreiber.WriteLine(str_AutoScann)
                    Schreiber.WriteLine(str_UsbType)
                    Schreiber.WriteLine(str_UsbSerial)

                ' With an unknown tag only the four header lines are written, and the file keeps
                ' just those because it was replaced when opened.
                Case Else
                    MsgBox("WARNING!" & vbCr & "BW-ERROR Number 0x0001/001" & vbCr & "READ ERROR", MsgBoxStyle.Information, Datei_Verzeichniss.SoftwareBezeichnung)
                    Schreiber.Close()
                    Exit Sub
            End Select
            Schreiber.Close()

        End Sub
    End Class

End Module
