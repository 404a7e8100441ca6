''' <summary>
''' Shared globals: a port name array and table sizes of 300 rows and 6 columns.
''' </summary>
Module Start
    Public USB_Prt(100) As String
    Public AnzB As Integer = 300
    Public AnzRows As Integer = AnzB
    Public AnzCols As Integer = 6

End Module
