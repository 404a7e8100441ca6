''' <summary>
''' Filters a decimal key code given as text for hex entry: digits, A–F and codes 8, 27, 127 pass,
''' a–f become upper case ("97" gives "A"), anything else yields Chr(0).
''' </summary>
Module AsciiFilterConverter

    Public Function ASCII_FILTER_HEX_EINGABE(ByVal Entry As String) As String
        Dim ResultStrg As String

        Select Case Val(Entry)        'Umwandlung von Kleinbuchstaben in ASCII-Grossbuchstaben
            Case 8, 48 To 57, 65 To 70, 27, 127
                ResultStrg = Entry
            Case 97 To 102    '= Kleinbuchstaben
                ResultStrg = CStr(Val(Entry) - &H20)
            Case Else
                ResultStrg = ""
        End Select

        ASCII_FILTER_HEX_EINGABE = Chr(CInt(Val(ResultStrg)))
    End Function

End Module
