''' <summary>
''' Loads the program's user-interface texts and its settings from text files into memory and serves
''' them by line number. One shared TexteLaden instance is created with the module; its constructor
''' only records a language name, so callers must run TxtLaden before reading anything. TxtLaden
''' takes the folder from OBJ_ProjVerz and the language from OBJ_Init, reads one language file line
''' by line into a fixed array, then does the same for SETTING.DAT into a second array. The default
''' indexer TexteOut and SettingOut then return single lines from those arrays by 0-based index.
''' </summary>
Module SpracheLaden
    ''' <summary>
    ''' Created with German. TxtLaden chooses its file from OBJ_Init.InitSprache, not from
    ''' SprAuswahl.
    ''' </summary>
    Public OBJ_TxT As TexteLaden = New TexteLaden("DEUTSCH")

    ''' <summary>
    ''' Both arrays are filled only by TxtLaden and read only through TexteOut and SettingOut, so
    ''' the line number in a file is the index callers pass.
    ''' </summary>
    Public Class TexteLaden

        ''' <summary>
        ''' New String(120) gives 121 slots, indices 0 to 120. A language file with more lines
        ''' throws IndexOutOfRangeException in TxtLaden.
        ''' </summary>
        Private str_texte() As String = New String(120) {}
        ''' <summary>
        ''' 11 slots, indices 0 to 10, for the lines of SETTING.DAT.
        ''' </summary>
        Private str_Settings() As String = New String(10) {}
        ''' <summary>
        ''' Backing field for SprAuswahl; nothing in this class reads it apart from the property
        ''' getter.
        ''' </summary>
        Private Sprache As String

        ''' <summary>
        ''' Stores the language name only; no file is opened here, so every text and setting slot is
        ''' Nothing until TxtLaden runs.
        ''' </summary>
        Public Sub New(Optional ByVal SprAusw As String = "DEUTSCH")
            Me.SprAuswahl = SprAusw
        End Sub


        '--------------------------------------------
        ' Sprache 
        '--------------------------------------------
        Public Property SprAuswahl() As String
            Get
                Return Sprache
            End Get
            Set(ByVal Value As String)
                Sprache = Value
            End Set
        End Property


        '--------------------------------------------
        ' Sprach_Texte
        '--------------------------------------------
        Default Public ReadOnly Property TexteOut(ByVal Zeile As Integer) As String
            Get
                ' Zeile is the 0-based line number in the language file. Slots past the file's
                ' last line return Nothing.
                Return str_texte(Zeile)
            End Get
        End Property

        ''' <summary>
        ''' Needs Verzeichniss_ermitteln for the path and InitLaden for InitSprache. An empty or
        ''' unrecognised language falls to Case Else and loads German.
        ''' </summary>
        Public Sub TxtLaden()
            Dim str_Dir As String
            Dim readString As String
            Dim srFm As IO.StreamReader
            Dim i As Integer

            ' The folder is checked before any file is opened; when the check fails, the message
            ' is shown and both arrays keep whatever they held before.
            If OBJ_ProjVerz.Verzeichniss <> Nothing Then
                str_Dir = OBJ_ProjVerz.Verzeichniss
                ' srFm is replaced only when the chosen language file exists. Otherwise the texts
                ' come from this German reader.
                srFm = New IO.StreamReader(str_Dir & "\TSE_SYSTEM_Deutsch.DAT", System.Text.Encoding.Default, False)
            Else
                MsgBox("Project-Path Error! ERROR NR.: 000001")
                Exit Sub
            End If
            ' Each branch follows one pattern: build the path, test that it exists, and only then
            ' close the German reader and open the chosen file, so the read loop below uses either
            ' the chosen file or the German one.
            Select Case OBJ_Init.InitSprache
                Case "DEUTSCH"
                    Dim USER_FILE As System.IO.FileInfo
                    USER_FILE = New System.IO.FileInfo(str_Dir & "\TSE_SYSTEM_Deutsch.DAT")
                    Try
                        If USER_FILE.Exists Then
                            srFm.Close()
                            srFm = New IO.StreamReader(str_Dir & "\TSE_SYSTEM_Deutsch.DAT", System.Text.Encoding.Default, False)
                        Else
                            MsgBox("File:TSE_SYSTEM_Deutsch.DAT" & vbCr & "NOT FOUND ERROR Nr.: 000002", MsgBoxStyle.Information)
                        End If
                    Catch e As Exception
                        MessageBox.Show("ERROR : " & e.Message)
                    End Try

                Case "ENGLISH"
                    Dim USER_FILE As System.IO.FileInfo
                    USER_FILE = New System.IO.FileInfo(str_Dir & "\TSE_SYSTEM_English.DAT")
                    Try
                        If USER_FILE.Exists Then
                            srFm.Close()
                            srFm = New IO.StreamReader(str_Dir & "\TSE_SYSTEM_English.DAT", System.Text.Encoding.Default, False)
                        Else
                            MsgBox("File:TSE_SYSTEM_English.DAT" & vbCr & "NOT FOUND ERROR Nr.: 000002", MsgBoxStyle.Information)
                        End If
                    Catch e As Exception
                        MessageBox.Show("ERROR : " & e.Message)
                    End Try

                Case "FRANCAIS"
                    Dim USER_FILE As System.IO.FileInfo
                    USER_FILE = New System.IO.FileInfo(str_Dir & "\TSE_SYSTEM_Francais.DAT")
                    Try
                        If USER_FILE.Exists Then
                            srFm.Close()
                            srFm = New IO.StreamReader(str_Dir & "\TSE_SYSTEM_Francais.DAT", System.Text.Encoding.Default, False)
                        Else
                            MsgBox("File:TSE_SYSTEM_Francais.DAT" & vbCr & "NOT FOUND ERROR Nr.: 000002", MsgBoxStyle.Information)
                        End If

                    Catch e As Exception
                        MessageBox.Show("ERROR : " & e.Message)
                    End Try

                Case "NEDERLANDS"
                    Dim USER_FILE As System.IO.FileInfo
                    USER_FILE = New System.IO.FileInfo(str_Dir & "\TSE_SYSTEM_Nederlands.DAT")
                    Try
                        If USER_FILE.Exists Then
                            srFm.Close()
                            srFm = New IO.StreamReader(str_Dir & "\TSE_SYSTEM_Nederlands.DAT", System.Text.Encoding.Default, False)
                        Else
                            MsgBox("File:TSE_SYSTEM_Nederlands.DAT" & vbCr & "NOT FOUND ERROR Nr.: 000002", MsgBoxStyle.Information)
                        End If
                    Catch e As Exception
                        MessageBox.Show("ERROR : " & e.Message)
                    End Try

                ' An unrecognised value re-opens the same German file as the initial reader, so
                ' the result matches the DEUTSCH branch.
                Case Else
                    Dim USER_FILE As System.IO.FileInfo
                    USER_FILE = New System.IO.FileInfo(str_Dir & "\TSE_SYSTEM_Deutsch.DAT")
                    Try
                        If USER_FILE.Exists Then
                            srFm.Close()
                            srFm = New IO.StreamReader(str_Dir & "\TSE_SYSTEM_Deutsch.DAT", System.Text.Encoding.Default, False)
                        Else
                            MsgBox("File:TSE_SYSTEM_Deutsch.DAT" & vbCr & "NOT FOUND ERROR Nr.: 000002", MsgBoxStyle.Information)
                        End If

                    Catch e As Exception
                        MessageBox.Show("ERROR : " & e.Message)
                    End Try

            End Select

            ' Line n of the file lands in str_texte(n). Reading ends when ReadLine returns
            ' Nothing.
            i = 0
            ' For a file of 3 lines, slots 0, 1 and 2 are set and i ends at 3; slots from 3 up are
            ' not cleared, so after a second call they keep text from any longer file loaded
            ' earlier.
            Do
                readString = srFm.ReadLine()
                If IsNothing(readString) Then
                    Exit Do
                Else
                    str_texte(i) = readString
                End If
                i = i + 1
            Loop
            ' Closed before srFm is reassigned so the language file's handle is released ahead of
            ' opening SETTING.DAT.
            srFm.Close()

            ' The folder is read a second time here; if it is Nothing by now, the texts are
            ' already loaded but the settings keep their earlier values.
            If OBJ_ProjVerz.Verzeichniss <> Nothing Then
                str_Dir = OBJ_ProjVerz.Verzeichniss
                ' SETTING.DAT is the same file for every language.
                srFm = New IO.StreamReader(str_Dir & "\SETTING.DAT", System.Text.Encoding.Default, False)
            Else
                MsgBox("Project-Path Error! ERROR NR.: 000001")
                Exit Sub
            End If

            ' Same loop as above; a twelfth line in SETTING.DAT throws IndexOutOfRangeException,
            ' since str_Settings has slots 0 to 10 only.
            i = 0
            Do
                readString = srFm.ReadLine()
                If IsNothing(readString) Then
                    Exit Do
                Else
                    str_Settings(i) = readString
                End If
                i = i + 1
            Loop
            srFm.Close()
        End Sub

        ''' <summary>
        ''' Zeile is the 0-based line of SETTING.DAT, valid from 0 to 10.
        ''' </summary>
        Public ReadOnly Property SettingOut(ByVal Zeile As Integer) As String
            Get
                ' An index outside 0 to 10 throws IndexOutOfRangeException, and a slot past the
                ' file's last line returns Nothing.
                Return str_Settings(Zeile)
            End Get
        End Property

    End Class
End Module
