''' <summary>
''' Reads the Windows registry through the ANSI advapi32 functions to find the COM ports registered
''' under one USB device path. TEST_USB_PORT drives the search: GetAllKeys fills the shared strNames
''' array with the device's instance subkeys. The numbered values under the serenum enumeration key
''' are then read with GetSettingString and matched against those names. Each match adds the
''' device's PortName to Prolific_USB, and USB_Number receives the count. Results pass only through
''' module-level fields, so a new scan overwrites the previous one.
''' </summary>
Module Registry

    Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Public Const HKEY_USERS As Integer = &H80000003
    Public Const HKEY_PERFORMANCE_DATA As Integer = &H80000004
    Public Const HKEY_CURRENT_CONFIG As Integer = &H80000005
    Public Const HKEY_DYN_DATA As Integer = &H80000006
    Public Const REG_SZ As Short = 1                         ' Unicode null terminated string
    Public Const REG_BINARY As Short = 3                         ' Free form binary
    Public Const REG_DWORD As Short = 4                         ' 32-bit number
    Public Const ERROR_SUCCESS As Short = 0
    Public Const READ_CONTROL As Integer = &H20000
    Public Const KEY_QUERY_VALUE As Short = &H1
    Public Const KEY_SET_VALUE As Short = &H2
    Public Const KEY_CREATE_SUB_KEY As Short = &H4
    Public Const KEY_ENUMERATE_SUB_KEYS As Short = &H8
    Public Const KEY_NOTIFY As Short = &H10
    Public Const KEY_CREATE_LINK As Short = &H20
    Public Const KEY_READ As Integer = (READ_CONTROL Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY)
    Public Const KEY_EXECUTE As Integer = (READ_CONTROL Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY)
    Public Const KEY_WRITE As Integer = (READ_CONTROL Or KEY_SET_VALUE Or KEY_CREATE_SUB_KEY)
    Public Const KEY_ALL_ACCESS As Short = 63 'The read/write flag is a combination of various read/write flags.'

    Public Declare Function RegOpenKey Lib "advapi32.dll" Alias "RegOpenKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByRef phkResult As Integer) As Integer
    Public Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    Public Declare Function RegCreateKey Lib "advapi32.dll" Alias "RegCreateKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByRef phkResult As Integer) As Integer
    Public Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String) As Integer
    Public Declare Function RegDeleteValue Lib "advapi32.dll" Alias "RegDeleteValueA" (ByVal hKey As Integer, ByVal lpValueName As String) As Integer
    Public Declare Function RegEnumKey Lib "advapi32.dll" Alias "RegEnumKeyA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpName As String, ByVal cbName As Integer) As Integer
    Public Declare Function RegEnumValue Lib "advapi32.dll" Alias "RegEnumValueA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpValueName As String, ByRef lpcbValueName As Integer, ByRef lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Byte, ByRef lpcbData As Integer) As Integer
    Public Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
    Public Declare Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByVal lpData As String, ByVal cbData As Integer) As Integer

    ''' <summary>
    ''' TEST_USB_PORT fills this from index 0. Entries at or beyond USB_Number keep whatever earlier
    ''' scans left there.
    ''' </summary>
    Public Prolific_USB(200) As String
    Public USB_PORT, USB_PORT_Nr As String
    ''' <summary>
    ''' GetAllKeys fills this with subkey names. TEST_USB_PORT sets it to Nothing first, so a key
    ''' with no subkeys is seen as Nothing.
    ''' </summary>
    Public strNames() As String
    Public USB_Number As Integer

    ''' <summary>
    ''' Returns strDefault unless the value exists and is REG_SZ. Any other value type also
    ''' yields the default.
    ''' </summary>
    Public Function GetSettingString(ByRef hKey As Integer, ByRef strPath As String, ByRef strValue As String, Optional ByRef strDefault As String = "") As String
        Dim sBuffer As String
        Dim lDataBufferSize As Integer
        Dim intZeroPos As Short
        Dim lValueType As Integer
        Dim hTempKey As Integer
        Dim Ret_val As Integer

        ' The default becomes the result up front, so every path that does not read a string value
        ' returns it.
        If Not IsNothing(strDefault) Then
            GetSettingString = strDefault
        Else
            GetSettingString = ""
        End If

        Ret_val = RegOpenKey(hKey, strPath, hTempKey)
        ' The first query passes a size of 0, which obtains only the value's type and its required
        ' byte count in lDataBufferSize. That count then sizes the real read.
        Ret_val = RegQueryValueEx(hTempKey, strValue, 0, lValueType, CStr(0), lDataBufferSize)

        If Ret_val = ERROR_SUCCESS Or Ret_val = 234 Then
            If lValueType = REG_SZ Then
                ' The buffer receives the data plus its terminating null, and cutting at the first
                ' Chr(0) removes it. For example, the value COM3 reports 5 bytes and yields COM3.
                sBuffer = New String(" ", lDataBufferSize)
                Ret_val = RegQueryValueEx(hTempKey, strValue, 0, 0, sBuffer, lDataBufferSize)
                intZeroPos = InStr(sBuffer, Chr(0))
                If intZeroPos > 0 Then
                    GetSettingString = Left(sBuffer, intZeroPos - 1)
                Else
                    GetSettingString = sBuffer
                End If
            End If
        End If
        Ret_val = RegCloseKey(hTempKey)
    End Function


    Public Sub GetAllKeys(ByRef hKey As Integer, ByRef strPath As String)
        'Returns each key value under the strPath key
        Dim lRetChk As Integer
        Dim lCtr As Integer
        Dim hTempKey As Integer

        lCtr = 0
        lRetChk = RegOpenKey(hKey, strPath, hTempKey)

        Do
            Dim sName As String
            Dim intLen As Integer

            ' The buffer and its length are reset on each pass because RegEnumKey writes into the
            ' string. 255 characters bound the returned name.
            intLen = 255
            sName = New String(" ", intLen)
            lRetChk = RegEnumKey(hTempKey, lCtr, sName, intLen)
            If lRetChk = 0 Then
                ' ReDim Preserve to lCtr keeps the earlier names and makes lCtr the last index, so
                ' n subkeys give indices 0 to n-1. With no subkeys the array is not touched.
                ReDim Preserve strNames(lCtr)
                Dim intZeroPos As Short = InStr(sName, Chr(0))
                If intZeroPos > 0 Then
                    strNames(UBound(strNames)) = Left(sName, intZeroPos - 1)
                Else
                    strNames(UBound(strNames)) = sName
                End If
                lCtr = lCtr + 1
            Else
                ' Any nonzero code, including the end-of-list code, ends the enumeration.
                Exit Do
            End If
        Loop
        lRetChk = RegCloseKey(hTempKey)


    End Sub

    Public Sub TEST_USB_PORT()
        Dim i As Integer
        Dim k As Long
        Dim PortGefunden As Boolean
        Dim USB_Serial As String

        USB_PORT = ""
        ' USB_Number is set again only when a port matches, so it stays 0 when nothing is found.
        USB_Number = 0

        DongleScann.USB_IDreset()

        strNames = Nothing

        GetAllKeys(HKEY_LOCAL_MACHINE, "SYSTEM\CurrentControlSet\Enum\USB\Vid_067b&Pid_2303")

        k = 0
        PortGefunden = False
        Do
            ' The values are named 0, 1, 2 and so on. Str puts a leading space before non-negative
            ' numbers, which Trim removes, and i starts at the Integer default of 0.
            USB_Serial = GetSettingString(HKEY_LOCAL_MACHINE, "SYSTEM\CurrentControlSet\Services\serenum\Enum", Trim(Str(i)), "FEHLER")

            ' The sentinel default marks the first missing number, which ends the scan. This is
            ' the loop's only exit, so USB_PORT is empty afterwards and the found ports remain in
            ' Prolific_USB and USB_PORT_Nr.
            If USB_Serial = "FEHLER" Then
                USB_PORT = ""
                Exit Do
            End If

            If strNames IsNot Nothing Then
                For m As Integer = LBound(strNames) To UBound(strNames)
                    ' A subkey matches when the enumeration value ends with its name. For example,
                    ' a value X\ABC matches subkey ABC.
                    If strNames(m) = Right(USB_Serial, Len(strNames(m))) Then
                        USB_PORT = GetSettingString(HKEY_LOCAL_MACHINE, "SYSTEM\CurrentControlSet\Enum\USB\Vid_067b&Pid_2303\" & strNames(m) & "\Device Parameters", "PortName", "COM0")
                        ' This drops the first three characters, so COM12 gives 12 and the default
                        ' COM0 gives 0.
                        USB_PORT_Nr = Right(USB_PORT, Len(USB_PORT) - 3)
                        ' k counts every match across all values, so a subkey matched by several
                        ' values is added once per match.
                        Prolific_USB(k) = Trim(USB_PORT)
                        k = k + 1
                        PortGefunden = True
                    End If
                Next
            End If

            i = i + 1
        Loop
        If PortGefunden Then
            USB_Number = k
        End If
    End Sub
End Module
