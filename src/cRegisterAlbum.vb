' Keeps per-user registry records of the album data files this program has open, and a
' running-instance counter, through ANSI advapi32 calls declared here. RegAlbumDataName scans the
' AlbumDataName values and returns early if the path is already listed. Otherwise it writes the
' path under the next free numeric name and remembers that name in m_strRegAlbumDataNameEntryNum,
' so DeleteRegAlbumDataName can later remove exactly that entry; DeleteAllRegAlbumDataName clears
' them all. ReturnInstanceNo, SubInstanceNo and ResetInstanceNo read and rewrite one DWORD value
' named InstanceNo. IsAlbumDataAlreadyShown checks a second AlbumDataName key only while one of
' two named processes is running, and ShowAlertMessage reports such conflicts to the user.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices

Module cRegisterAlbum

    ''' <summary>
    ''' Passed ByRef to RegCreateKeyEx with every field left at its zero default.
    ''' </summary>
    Private Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Integer
    End Structure

    ''' <summary>
    ''' Every pointer parameter is declared as a plain Integer passed by value. Callers pass 0 for
    ''' fields they do not want and an address for those they do.
    ''' </summary>
    Private Declare Function RegQueryInfoKeyV3 _
        Lib "advapi32.dll" Alias "RegQueryInfoKeyA" _
             (ByVal hKey As Integer, _
              <MarshalAs(UnmanagedType.LPStr)> ByVal lpClass As String, _
              ByVal lpcbClass As Integer, _
              ByVal lpReserved As Integer, _
              ByVal lpcSubKeys As Integer, _
              ByVal lpcbMaxSubKeyLen As Integer, _
              ByVal lpcbMaxClassLen As Integer, _
              ByVal lpcValues As Integer, _
              ByVal lpcbMaxValueNameLen As Integer, _
              ByVal lpcbMaxValueLen As Integer, _
              ByVal lpcbSecurityDescriptor As Integer, _
              ByVal lpftLastWriteTime As Integer) As Integer

    Private Declare Function RegCloseKey Lib "ADVAPI32" (ByVal hKey As Integer) As Integer
    ''' <summary>
    ''' lpcbValueName and lpcbData are in/out: the caller passes buffer sizes and the API overwrites
    ''' them with the lengths it copied. lpData is ByRef Byte, so passing the first array element
    ''' hands the API the array's storage.
    ''' </summary>
    Private Declare Function RegEnumValue _
    Lib "ADVAPI32" Alias "RegEnumValueA" _
   (ByVal hKey As Integer, _
    ByVal dwIndex As Integer, _
    ByVal lpValueName As String, _
    ByRef lpcbValueName As Integer, _
    ByVal lpReserved As Integer, _
    ByRef lpType As Integer, _
    ByRef lpData As Byte, _
    ByRef lpcbData As Integer) As Integer


    Private Declare Function RegOpenKeyEx Lib "ADVAPI32" Alias "RegOpenKeyExA" (ByVal hKey As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    ''' <summary>
    ''' Two aliases of RegSetValueExA are declared: this one marshals the data as an ANSI string,
    ''' while RegSetValueExLong passes an address as an Integer for DWORD data.
    ''' </summary>
    Private Declare Function RegSetValueExStr Lib "ADVAPI32" Alias "RegSetValueExA" (ByVal hKey As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpData As String, ByVal cbData As Integer) As Integer
    Private Declare Function RegCreateKeyEx Lib "ADVAPI32" Alias "RegCreateKeyExA" _
        (ByVal hKey As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpSubKey As String, ByVal Reserved As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByRef phkResult As Integer, ByRef lpdwDisposition As Integer) As Integer

    Private Declare Function RegDeleteValue Lib "ADVAPI32" _
            Alias "RegDeleteValueA" (ByVal hKey As Integer, _
                                     <MarshalAs(UnmanagedType.LPStr)> ByVal lpValueName As String) As Integer

    Private Declare Function RegSetValueExLong Lib "ADVAPI32" Alias "RegSetValueExA" _
          (ByVal hKey As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpValueName As String, _
           ByVal Reserved As Integer, _
           ByVal dwType As Integer, _
           ByVal lpData As Integer, ByVal cbData As Integer) As Integer

    Private Const REG_OPTION_NON_VOLATILE As Short = 0

    Private Const KEY_CREATE_SUB_KEY As Short = 4
    Private Const REG_OPENED_EXISTING_KEY As Short = 2
    Private Const REG_CREATED_NEW_KEY As Short = 1

    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002

    Private Const HKEY_CURRENT_USER As Integer = &H80000001
    Private Const HKEY_CLASSES_ROOT As Integer = &H80000000

    Private Const KEY_QUERY_VALUE As Integer = 1
    Private Const KEY_SET_VALUE As Integer = 2

    Private Const KEY_ENUMERATE_SUB_KEYS As Short = 8

    Private Const ERROR_SUCCESS As Short = 0

    Private Const REG_SZ As Short = 1
    Private Const REG_BINARY As Short = 3
    Private Const REG_DWORD As Short = 4

    Public FlagAlbumDataAlreadyShown As Boolean
    ''' <summary>
    ''' Set by ReturnInstanceNo to the value it wrote; no other method here assigns it.
    ''' </summary>
    Public RegInstanceNo As Integer

    ''' <summary>
    ''' Holds the name of the value RegAlbumDataName last wrote. It is Nothing until the first
    ''' write, which VB's string = treats as equal to String.Empty.
    ''' </summary>
    Public m_strRegAlbumDataNameEntryNum As String
    ''' <summary>
    ''' Records AlbumDataPath in the AlbumDataName key unless a REG_SZ value there already holds
    ''' exactly that path.
    ''' </summary>
    Public Sub RegAlbumDataName(ByVal AlbumDataPath As String)
        Dim lngDataLen As Integer
        Dim lngCreateReturnCode As Integer, lngSetReturnCode As Integer
        Dim FlagDataPathAlreadyRegisted As Boolean
        Dim i As Integer, iii As Integer, ret As Integer, iDataIndex As Integer, j As Integer
        Dim intuData() As Byte
        Dim lngOpenReturnCode As Integer
        Dim strName2 As String
        Dim strData As String
        Dim lngRegKeyHandle As Integer, lngRegSubKeyHandle As Integer
        Dim lpdwDisposition As Integer
        Dim lpSecurityAttributes As SECURITY_ATTRIBUTES
        Dim lngInfoReturnCode As Integer
        Dim lngNumOfAllSubKeys As Integer
        Dim intMaxKeyLen As Integer
        Dim intValueSize As Integer
        Dim lngType As Integer
        Dim lngData As Integer

        Dim lngNumberOfValueNames As Integer

        Dim strOpenedEntryNum As String

        Dim strDataBuf As String

        Dim flagKeyExist As Boolean

        Dim strArrayOfPathName() As String = Nothing

        Dim iIndex As Integer

        Const SUBKEY As String = "Software\VB and VBA Program Settings\Civil_Works_IxvoRia\AlbumDataName"
        ' The key is opened read-only first. If opening fails, for example because the key does
        ' not exist yet, the scan is skipped and the new entry is named "1".
        lngOpenReturnCode = RegOpenKeyEx(HKEY_CURRENT_USER, SUBKEY, 0, KEY_QUERY_VALUE, lngRegSubKeyHandle)
        lngData = 0
        iDataIndex = 0
        lngType = 0
        iIndex = -1
        FlagDataPathAlreadyRegisted = False

        If (lngOpenReturnCode = ERROR_SUCCESS) Then

            ' Only the number of values and the longest data size are requested. The zero
            ' arguments tell the API that the other fields are not wanted.
            lngInfoReturnCode = RegQueryInfoKeyV3(lngRegSubKeyHandle, vbNullString, 0, 0, 0, 0, 0, cDrawPicture.PointerOfInteger(lngNumberOfValueNames), 0, cDrawPicture.PointerOfInteger(intValueSize), 0, 0)

            ' The buffer holds the longest value in the key, and at least 256 bytes.
            intValueSize = Math.Max(intValueSize, 256)
            ReDim intuData(intValueSize - 1)

            ' iDataIndex advances on every pass whether or not the call succeeded, so a value that
            ' fails to enumerate is skipped rather than retried.
            For j = 0 To lngNumberOfValueNames - 1

                ' Both size arguments were shrunk by the previous RegEnumValue call, so they are
                ' reset to the full buffer sizes before each call.
                intMaxKeyLen = 256
                strName2 = New String(Chr(0), intMaxKeyLen)
                intValueSize = intuData.Length
                lngInfoReturnCode = RegEnumValue(lngRegSubKeyHandle, iDataIndex, strName2, intMaxKeyLen, lngData, lngType, intuData(0), intValueSize)

                If (lngInfoReturnCode = ERROR_SUCCESS) Then
                    Select Case lngType

                        ' Only REG_SZ values count: their names feed the next-name calculation and
                        ' their data is compared with the path. Values of other types are ignored
                        ' for both.
                        Case REG_SZ
                            strOpenedEntryNum = gGetStrFromBuffer(strName2)

                            iIndex = iIndex + 1
                            ReDim Preserve strArrayOfPathName(iIndex)
                            strArrayOfPathName(iIndex) = strOpenedEntryNum
                            ' The whole buffer is decoded as Shift_JIS, matching the ANSI
                            ' A-functions, before gGetStrFromBuffer is applied. The comparison
                            ' with AlbumDataPath is exact under the default binary Option Compare.
                            strDataBuf = System.Text.Encoding.GetEncoding("Shift_JIS").GetString(intuData)
                            strData = gGetStrFromBuffer(strDataBuf)
                            If strData = AlbumDataPath Then
                                FlagDataPathAlreadyRegisted = True
                            End If
                    End Select
                End If
                iDataIndex = iDataIndex + 1
            Next

            RegCloseKey(lngRegSubKeyHandle)
            ' The next name is computed from all REG_SZ names found, even when a match was found;
            ' in that case it goes unused because the Sub exits.
            strName2 = GetEntryString(strArrayOfPathName, iIndex)
        Else
            strName2 = "1"
        End If

        If FlagDataPathAlreadyRegisted = True Then
            Exit Sub
        Else
            ' RegCreateKeyEx opens the key if it exists and creates it otherwise, returning a
            ' handle with set-value rights.
            lngCreateReturnCode = RegCreateKeyEx(HKEY_CURRENT_USER, SUBKEY, 0, vbNullString, REG_OPTION_NON_VOLATILE, KEY_SET_VALUE Or KEY_CREATE_SUB_KEY, lpSecurityAttributes, lngRegKeyHandle, lpdwDisposition)

            If lngCreateReturnCode <> ERROR_SUCCESS Then
                Exit Sub
            End If
            lngData = 0

            ' RegSetValueExA takes the byte size including the terminating null, hence the + 1. A
            ' 10-character ASCII path gives 11, and each double-byte Japanese character adds 2.
            lngDataLen = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(AlbumDataPath) + 1

            lngSetReturnCode = RegSetValueExStr(lngRegKeyHandle, strName2, lngData, REG_SZ, AlbumDataPath, lngDataLen)
            RegCloseKey(lngRegKeyHandle)

            ' Stored so that DeleteRegAlbumDataName removes exactly this entry and no other.
            m_strRegAlbumDataNameEntryNum = strName2
        End If
    End Sub

    ''' <summary>
    ''' Returns one more than the largest numeric name among lpData(0) to lpData(UB), or "1" when UB
    ''' is -1 and there are no names.
    ''' </summary>
    Private Function GetEntryString(ByVal lpData() As String, ByVal UB As Integer) As String
        Dim h As Integer, i As Integer, j As Integer

        If UB = -1 Then
            Return "1"
        End If

        ' Only the first UB + 1 entries are copied into a local array, so the caller's array stays
        ' unsorted.
        Dim N As Integer = UB + 1
        Dim strArrayAlbumDataName(N - 1) As String

        For i = 0 To N - 1
            strArrayAlbumDataName(i) = lpData(i)
        Next
        ' シェルソートによるデータ昇順ソート
        Dim tmp As String

        ' Uses the gap sequence 1, 4, 13, 40 and so on, growing while the gap is below N / 3. For
        ' N = 5 it stops at 4, the passes use gaps 4 and 1, and Int(1 / 3) = 0 ends the outer
        ' loop.
        h = 1
        Do While h < N / 3.0#
            h = 3 * h + 1
        Loop

        Do While h > 0
            For i = h To N - 1
                For j = i - h To 0 Step -h
                    ' Names compare by Val, not as strings, so "9" sorts before "10". Each inner
                    ' pass stops at the first pair that is already in order.
                    If Val(strArrayAlbumDataName(j)) <= Val(strArrayAlbumDataName(j + h)) Then
                        Exit For
                    End If
                    tmp = strArrayAlbumDataName(j)
                    strArrayAlbumDataName(j) = strArrayAlbumDataName(j + h)
                    strArrayAlbumDataName(j + h) = tmp
                Next j
            Next i
            h = CInt(Int(h / 3))
        Loop

        ' After sorting, the last element holds the largest number. Example: names "1", "3" and
        ' "10" sort to 1, 3, 10 and give "11", whereas a plain string sort would have put "3"
        ' last.
        Return CStr(CInt(strArrayAlbumDataName(N - 1)) + 1)
    End Function

    ''' <summary>
    ''' Returns True when at least one process has either of the two names; any exception from the
    ''' process query yields False.
    ''' </summary>
    Private Function IsZalrazoRunning() As Boolean
        Try
            Dim processes As Process()
            processes = System.Diagnostics.Process.GetProcessesByName("ZalraZoPro")
            If processes.Length > 0 Then
                Return True
            End If

            processes = System.Diagnostics.Process.GetProcessesByName("FreePhotoPro")
            If processes.Length > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False without reading the registry unless one of the two named processes is running,
    ''' and also when the key cannot be opened. With CP True a stored path must equal AlbumDataPath
    ''' exactly. With CP False it only has to start with it, so "C:\A" matches a stored
    ''' "C:\A\x.dat".
    ''' </summary>
    Public Function IsAlbumDataAlreadyShown(ByVal AlbumDataPath As String, Optional ByVal CP As Boolean = True) As Boolean
        Dim flagChangeRecord As Boolean = False
        If IsZalrazoRunning() = False Then
            Return False
        End If
        Dim lngOpenReturnCode As Integer
        Dim lngRegSubKeyHandle2 As Integer
        Dim lngData2 As Integer
        Dim lngNumberOfValueNames2 As Integer
        Dim lngInfoReturnCode2 As Integer
        Dim strName3 As String
        Dim intValueSize2 As Integer
        Dim lngType2 As Integer
        Dim lngData3 As Integer

        Dim strDataBoonSho2 As String

        ' This is a different AlbumDataName key from the one RegAlbumDataName writes.
        Const SUBKEY2 As String = "Software\VB and VBA Program Settings\Civil_Works_ZalraZo\AlbumDataName"
        lngOpenReturnCode = RegOpenKeyEx(HKEY_CURRENT_USER, SUBKEY2, 0, KEY_QUERY_VALUE, lngRegSubKeyHandle2)

        If (lngOpenReturnCode = ERROR_SUCCESS) Then

            lngInfoReturnCode2 = RegQueryInfoKeyV3(lngRegSubKeyHandle2, vbNullString, 0, 0, 0, 0, 0, cDrawPicture.PointerOfInteger(lngNumberOfValueNames2), 0, cDrawPicture.PointerOfInteger(intValueSize2), 0, 0)
            Dim iDataIndex2 As Integer = 0
            Dim lngType3 As Integer = 0
            Dim lngData4 As Integer = 0

            ' The buffer holds the longest value in the key, and at least 256 bytes.
            Dim intDataSize As Integer = Math.Max(intValueSize2, 256)
            Dim intuData2(intDataSize - 1) As Byte
            ' The whole key is scanned even after a match; the flag alone records that a match was
            ' seen.
            For j2 As Integer = 0 To lngNumberOfValueNames2 - 1

                Dim intstrName2Size As Integer = 256

                strName3 = New String(Chr(0), intstrName2Size)
                intDataSize = intuData2.Length
                lngInfoReturnCode2 = RegEnumValue(lngRegSubKeyHandle2, iDataIndex2, strName3, intstrName2Size, lngData4, lngType3, intuData2(0), intDataSize)
                If (lngInfoReturnCode2 = ERROR_SUCCESS) Then
                    Select Case lngType3
                        Case REG_SZ

                            ' Encoding names are case-insensitive, so "shift_jis" selects the same
                            ' encoding used elsewhere in this module.
                            strDataBoonSho2 = System.Text.Encoding.GetEncoding("shift_jis").GetString(intuData2)
                            strDataBoonSho2 = gGetStrFromBuffer(strDataBoonSho2)
                            If (CP = True) Then
                                If strDataBoonSho2 = AlbumDataPath Then
                                    flagChangeRecord = True
                                End If
                            Else
                                Dim iPos As Integer = strDataBoonSho2.IndexOf(AlbumDataPath)
                                If iPos = 0 Then
                                    flagChangeRecord = True
                                End If
                            End If
                    End Select
                End If

                iDataIndex2 = iDataIndex2 + 1
            Next
            RegCloseKey(lngRegSubKeyHandle2)

            If flagChangeRecord = True Then
                Return True
            End If
        Else
            Return False
        End If

        Return False
    End Function

    ''' <summary>
    ''' Chooses one message by CP and shows it with the path on the next line. Only MM_NotFileDelete
    ''' looks at state: it compares AlbumDataPath with m_AlbumPath to choose between two wordings.
    ''' </summary>
    Public Sub ShowAlertMessage(ByVal AlbumDataPath As String, Optional ByVal CP As AlertMessageType = AlertMessageType.MM_NotOpen)

        Dim strMsg As String = Nothing
        Dim strCurrentAlbumPath As String = m_AlbumPath

        Select Case CP
            Case AlertMessageType.MM_NotOpen
                strMsg = "下記のアルバムデータファイルは既に他の「フォトマスターII Pro」で開かれていますので開くことができません。"
            Case AlertMessageType.MM_NotFileDelete
                If AlbumDataPath = strCurrentAlbumPath Then
                    strMsg = "下記のアルバムデータファイルは現在開かれていますので削除できません。"
                Else
                    strMsg = "下記のアルバムデータファイルは既に他の「フォトマスターII Pro」で開かれていますので削除できません。"
                End If
            Case AlertMessageType.MM_NotFolderDelete
                strMsg = "下記のフォルダは現在開かれているアルバムデータファイルの親フォルダですので削除できません。"
            Case AlertMessageType.MM_NotFileNameChange
                strMsg = "下記のアルバムデータファイルは現在開かれていますので名前の変更はできません。"
            Case AlertMessageType.MM_NotFolderNameChange
                strMsg = "下記のフォルダは現在開かれているアルバムデータファイルの親フォルダですので名前の変更はできません。"
        End Select

        MessageBox.Show(strMsg + vbCrLf + AlbumDataPath, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Writes InstanceNo = 0 as a 4-byte REG_DWORD, creating the key if needed; the old value is
    ''' never read.
    ''' </summary>
    Public Sub ResetInstanceNo()

        Dim lngData As Integer
        Dim lngCreateReturnCode As Integer, lngSetReturnCode As Integer
        Dim lngDataLen As Integer

        Dim intInstanceNo As Integer
        Dim lngRegKeyHandle As Integer
        Dim lpdwDisposition As Integer
        Dim lpSecurityAttributes As SECURITY_ATTRIBUTES
        Const SUBKEY As String = "Software\VB and VBA Program Settings\Civil_Works_IxvoRia\InstanceNo"

        lngCreateReturnCode = RegCreateKeyEx(HKEY_CURRENT_USER, SUBKEY, 0, vbNullString, REG_OPTION_NON_VOLATILE, KEY_SET_VALUE Or KEY_CREATE_SUB_KEY, lpSecurityAttributes, lngRegKeyHandle, lpdwDisposition)

        If lngCreateReturnCode <> ERROR_SUCCESS Then
            Exit Sub
        End If
        lngDataLen = 4

        lngData = 0
        intInstanceNo = 0
        lngSetReturnCode = RegSetValueExLong(lngRegKeyHandle, "InstanceNo", lngData, REG_DWORD, PointerOfInteger(intInstanceNo), lngDataLen)
        RegCloseKey(lngRegKeyHandle)
    End Sub

    ''' <summary>
    ''' Reads InstanceNo, subtracts 1 with a floor of 0, and writes the result back. If the key or
    ''' the value is missing, the starting value 1 is written unchanged. On Error Resume Next makes
    ''' any runtime error continue at the next statement instead of propagating.
    ''' </summary>
    Public Sub SubInstanceNo()
        On Error Resume Next
        Dim lngData As Integer
        Dim lngCreateReturnCode As Integer, lngSetReturnCode As Integer
        Dim lngDataLen As Integer
        Dim j As Integer
        Dim lngOpenReturnCode As Integer
        Dim ret As Integer
        Dim lngData2 As Integer

        Dim lngNumberOfValueNames As Integer
        Dim lngInfoReturnCode As Integer
        Dim intstrNameSize As Integer
        Dim strName As String
        Dim lngType As Integer
        Dim iDataIndex2 As Integer = 0

        Dim intDataSize As Integer = 4

        Dim intuData(intDataSize - 1) As Byte


        Dim intInstanceNo As Integer
        Dim lngRegKeyHandle As Integer, lngRegSubKeyHandle As Integer
        Dim lpdwDisposition As Integer
        Dim lpSecurityAttributes As SECURITY_ATTRIBUTES
        Dim intMaxKeyLen As Integer = -1
        Dim strStoredName As String
        Const SUBKEY As String = "Software\VB and VBA Program Settings\Civil_Works_IxvoRia\InstanceNo"
        intInstanceNo = 1
        lngOpenReturnCode = RegOpenKeyEx(HKEY_CURRENT_USER, SUBKEY, 0, KEY_QUERY_VALUE, lngRegSubKeyHandle)
        If (lngOpenReturnCode = ERROR_SUCCESS) Then

            lngInfoReturnCode = RegQueryInfoKeyV3(lngRegSubKeyHandle, vbNullString, 0, 0, 0, 0, 0, cDrawPicture.PointerOfInteger(lngNumberOfValueNames), 0, 0, 0, 0)

            lngData2 = 0
            ReDim intuData(intDataSize - 1)

            For j = 0 To lngNumberOfValueNames - 1

                intstrNameSize = 256
                strName = New String(Chr(0), intstrNameSize)
                ' Reset to 4 on each pass because the previous call overwrote it; a value whose
                ' data is longer than 4 bytes fails to enumerate and is skipped.
                intDataSize = 4
                lngInfoReturnCode = RegEnumValue(lngRegSubKeyHandle, iDataIndex2, strName, intstrNameSize, lngData2, lngType, intuData(0), intDataSize)

                If (lngInfoReturnCode = ERROR_SUCCESS) Then
                    Select Case lngType

                        Case REG_DWORD
                            strStoredName = gGetStrFromBuffer(strName)
                            If strStoredName = "InstanceNo" Then
                                ' Rebuilds the little-endian DWORD from its four bytes: bytes {2,
                                ' 1, 0, 0} give 2 + 1 * 256 = 258.
                                intInstanceNo = CInt(CLng(intuData(3) * 16777216.0#) Or CLng(intuData(2) * 65536.0#) Or CLng(intuData(1) * 256.0#) Or intuData(0))
                                intInstanceNo = intInstanceNo - 1

                                ' The floor keeps a counter that is already 0 from being written
                                ' as -1.
                                If intInstanceNo < 0 Then
                                    intInstanceNo = 0
                                End If
                            End If
                    End Select
                End If
                iDataIndex2 = iDataIndex2 + 1
            Next
            RegCloseKey(lngRegSubKeyHandle)

        End If
        lngCreateReturnCode = RegCreateKeyEx(HKEY_CURRENT_USER, SUBKEY, 0, vbNullString, REG_OPTION_NON_VOLATILE, KEY_SET_VALUE Or KEY_CREATE_SUB_KEY, lpSecurityAttributes, lngRegKeyHandle, lpdwDisposition)

        If lngCreateReturnCode <> ERROR_SUCCESS Then
            Exit Sub
        End If
        lngDataLen = 4

        lngSetReturnCode = RegSetValueExLong(lngRegKeyHandle, "InstanceNo", lngData, REG_DWORD, PointerOfInteger(intInstanceNo), lngDataLen)
        RegCloseKey(lngRegKeyHandle)


    End Sub

    ''' <summary>
    ''' Reads InstanceNo, adds 1, writes it back, stores it in RegInstanceNo and returns it. With no
    ''' key or no value the starting value 1 is written, so the first call returns 1 and the next
    ''' returns 2.
    ''' </summary>
    Public Function ReturnInstanceNo() As Integer
        Dim lngData As Integer
        Dim lngCreateReturnCode As Integer, lngSetReturnCode As Integer
        Dim lngDataLen As Integer
        Dim j As Integer
        Dim lngOpenReturnCode As Integer
        Dim ret As Integer

        Dim lngNumberOfValueNames As Integer
        Dim lngInfoReturnCode As Integer
        Dim intstrNameSize As Integer
        Dim strName As String
        Dim lngType As Integer
        Dim lngData2 As Integer
        Dim iDataIndex2 As Integer = 0

        Dim intDataSize As Integer = 4

        Dim intuData() As Byte

        Dim intInstanceNo As Integer
        Dim lngRegKeyHandle As Integer, lngRegSubKeyHandle As Integer
        Dim lpdwDisposition As Integer
        Dim lpSecurityAttributes As SECURITY_ATTRIBUTES

        Dim intMaxKeyLen As Integer = -1
        Dim strStoredName As String
        Const SUBKEY As String = "Software\VB and VBA Program Settings\Civil_Works_IxvoRia\InstanceNo"

        intInstanceNo = 1
        lngOpenReturnCode = RegOpenKeyEx(HKEY_CURRENT_USER, SUBKEY, 0, KEY_QUERY_VALUE, lngRegSubKeyHandle)

        If (lngOpenReturnCode = ERROR_SUCCESS) Then

            lngInfoReturnCode = RegQueryInfoKeyV3(lngRegSubKeyHandle, vbNullString, 0, 0, 0, 0, 0, cDrawPicture.PointerOfInteger(lngNumberOfValueNames), 0, 0, 0, 0)

            lngData2 = 0
            ReDim intuData(intDataSize - 1)

            For j = 0 To lngNumberOfValueNames - 1

                intstrNameSize = 256
                strName = New String(Chr(0), intstrNameSize)
                intDataSize = 4
                lngInfoReturnCode = RegEnumValue(lngRegSubKeyHandle, iDataIndex2, strName, intstrNameSize, lngData2, lngType, intuData(0), intDataSize)

                If (lngInfoReturnCode = ERROR_SUCCESS) Then
                    Select Case lngType

                        Case REG_DWORD
                            strStoredName = gGetStrFromBuffer(strName)
                            If strStoredName = "InstanceNo" Then
                                intInstanceNo = CInt(CLng(intuData(3) * 16777216.0#) Or CLng(intuData(2) * 65536.0#) Or CLng(intuData(1) * 256.0#) Or intuData(0))
                                intInstanceNo = intInstanceNo + 1
                            End If
                    End Select
                End If
                iDataIndex2 = iDataIndex2 + 1
            Next
            RegCloseKey(lngRegSubKeyHandle)

        End If

        lngCreateReturnCode = RegCreateKeyEx(HKEY_CURRENT_USER, SUBKEY, 0, vbNullString, REG_OPTION_NON_VOLATILE, KEY_SET_VALUE Or KEY_CREATE_SUB_KEY, lpSecurityAttributes, lngRegKeyHandle, lpdwDisposition)
        ' If the key cannot be created or opened for writing, the Function ends without a Return,
        ' so it yields 0 and RegInstanceNo keeps its old value.
        If lngCreateReturnCode = ERROR_SUCCESS Then
            lngDataLen = 4
            lngSetReturnCode = RegSetValueExLong(lngRegKeyHandle, "InstanceNo", lngData, REG_DWORD, PointerOfInteger(intInstanceNo), lngDataLen)
            RegCloseKey(lngRegKeyHandle)
            RegInstanceNo = intInstanceNo
            Return intInstanceNo
        End If
    End Function

    ''' <summary>
    ''' First collects every value name in the key, of any type, during a read-only pass, then
    ''' reopens the key with set-value rights and deletes each name. Gathering the names first keeps
    ''' the deletions from shifting the indexes RegEnumValue walks.
    ''' </summary>
    Public Sub DeleteAllRegAlbumDataName()
        Dim j As Integer, lngOpenReturnCode As Integer, i As Integer
        Dim iDataIndex As Integer, lngType As Integer, lngData As Integer
        Dim ret As Integer
        Dim lngNumberOfValueNames As Integer, intValueSize As Integer, lngRegSubKeyHandle As Integer
        Dim lngInfoReturnCode As Integer, strOpenedEntryNum As String, intMaxKeyLen As Integer
        Dim strName2 As String, iIndex As Integer
        Dim strOpenedAlbumDataName() As String = Nothing
        Const SUBKEY As String = "Software\VB and VBA Program Settings\Civil_Works_IxvoRia\AlbumDataName"
        Dim intuData() As Byte

        lngOpenReturnCode = RegOpenKeyEx(HKEY_CURRENT_USER, SUBKEY, 0, KEY_QUERY_VALUE, lngRegSubKeyHandle)
        lngData = 0
        iDataIndex = 0
        lngType = 0
        iIndex = -1
        If (lngOpenReturnCode = ERROR_SUCCESS) Then
            lngInfoReturnCode = RegQueryInfoKeyV3(lngRegSubKeyHandle, vbNullString, 0, 0, 0, 0, 0, cDrawPicture.PointerOfInteger(lngNumberOfValueNames), 0, cDrawPicture.PointerOfInteger(intValueSize), 0, 0)
            intValueSize = Math.Max(intValueSize, 256)
            ReDim intuData(intValueSize - 1)

            For j = 0 To lngNumberOfValueNames - 1
                intMaxKeyLen = 256
                strName2 = New String(Chr(0), intMaxKeyLen)
                intValueSize = intuData.Length
                lngInfoReturnCode = RegEnumValue(lngRegSubKeyHandle, iDataIndex, strName2, intMaxKeyLen, lngData, lngType, intuData(0), intValueSize)
                If (lngInfoReturnCode = ERROR_SUCCESS) Then
                    strOpenedEntryNum = gGetStrFromBuffer(strName2)
                    iIndex = iIndex + 1
                    ReDim Preserve strOpenedAlbumDataName(iIndex)
                    strOpenedAlbumDataName(iIndex) = strOpenedEntryNum
                End If
                iDataIndex = iDataIndex + 1
            Next
            RegCloseKey(lngRegSubKeyHandle)
        End If
        ' Returns without reopening the key when no names were found or the key could not be
        ' opened.
        If (iIndex = -1) Then
            Exit Sub
        End If

        lngOpenReturnCode = RegOpenKeyEx(HKEY_CURRENT_USER, SUBKEY, 0, KEY_SET_VALUE Or KEY_ENUMERATE_SUB_KEYS, lngRegSubKeyHandle)

        If lngOpenReturnCode = ERROR_SUCCESS Then
            For j = 0 To iIndex
                ret = RegDeleteValue(lngRegSubKeyHandle, strOpenedAlbumDataName(j))
            Next
        Else
            Exit Sub
        End If
        RegCloseKey(lngRegSubKeyHandle)

    End Sub

    ''' <summary>
    ''' Removes only the value this process registered, then clears the stored name so a second call
    ''' does nothing. It returns early when nothing was registered, or when the key cannot be
    ''' opened, in which case the name is kept.
    ''' </summary>
    Public Sub DeleteRegAlbumDataName()
        Dim lngOpenReturnCode As Integer
        Dim lngRegSubKeyHandle As Integer
        Dim ret As Integer

        If m_strRegAlbumDataNameEntryNum = String.Empty Then
            Exit Sub
        End If
        Const SUBKEY As String = "Software\VB and VBA Program Settings\Civil_Works_IxvoRia\AlbumDataName"

        lngOpenReturnCode = RegOpenKeyEx(HKEY_CURRENT_USER, SUBKEY, 0, KEY_SET_VALUE Or KEY_ENUMERATE_SUB_KEYS, lngRegSubKeyHandle)
        If lngOpenReturnCode <> ERROR_SUCCESS Then
            Exit Sub
        End If
        ret = RegDeleteValue(lngRegSubKeyHandle, m_strRegAlbumDataNameEntryNum)
        RegCloseKey(lngRegSubKeyHandle)
        m_strRegAlbumDataNameEntryNum = String.Empty
    End Sub


    ''' <summary>
    ''' Looks under HKEY_LOCAL_MACHINE at SUBKEY for a REG_SZ value named InstalledPath and joins it
    ''' with FileName. It returns that path only if the file exists, and an empty string otherwise.
    ''' </summary>
    Public Function GetOtherApplicationInstalledPath(ByVal SUBKEY As String, ByVal FileName As String) As String

        Dim strPath As String = ""

        Dim lngOpenReturnCode As Integer
        Dim lngRegSubKeyHandle2 As Integer
        Dim lngData2 As Integer
        Dim lngNumberOfValueNames2 As Integer
        Dim lngInfoReturnCode2 As Integer
        Dim strName3 As String
        Dim intValueSize2 As Integer
        Dim lngType2 As Integer
        Dim lngData3 As Integer
        Dim iDataIndex2 As Integer
        Dim strDataBuf As String
        Dim strDataBoonSho2 As String

        lngOpenReturnCode = RegOpenKeyEx(HKEY_LOCAL_MACHINE, SUBKEY, 0, KEY_QUERY_VALUE, lngRegSubKeyHandle2)

        iDataIndex2 = 0
        lngType2 = 0
        lngData3 = 0

        If (lngOpenReturnCode = ERROR_SUCCESS) Then

            lngInfoReturnCode2 = RegQueryInfoKeyV3(lngRegSubKeyHandle2, vbNullString, 0, 0, 0, 0, 0, cDrawPicture.PointerOfInteger(lngNumberOfValueNames2), 0, 0, 0, 0)
            ' The data buffer is fixed at 256 bytes, so a value with longer data fails to
            ' enumerate and is skipped.
            Dim intDataSize As Integer = 256
            Dim intuData2(intDataSize - 1) As Byte
            For j2 As Integer = 0 To lngNumberOfValueNames2 - 1
                Dim intstrName2Size As Integer = 256
                strName3 = New String(Chr(0), intstrName2Size)
                intDataSize = 256
                lngInfoReturnCode2 = RegEnumValue(lngRegSubKeyHandle2, iDataIndex2, strName3, intstrName2Size, lngData3, lngType2, intuData2(0), intDataSize)
                If (lngInfoReturnCode2 = ERROR_SUCCESS) Then
                    Select Case lngType2
                        Case REG_SZ
                            strDataBuf = gGetStrFromBuffer(strName3)
                            strDataBoonSho2 = System.Text.Encoding.GetEncoding("Shift_JIS").GetString(intuData2)
                            strDataBoonSho2 = gGetStrFromBuffer(strDataBoonSho2)
                            If strDataBuf = "InstalledPath" Then
                                ' A separator is appended only when the stored folder does not
                                ' already end in m_strPathSeparatorChar, so a folder stored with
                                ' or without a trailing separator yields exactly one separator
                                ' before FileName.
                                If strDataBoonSho2.Substring(strDataBoonSho2.Length - 1, 1) <> m_strPathSeparatorChar Then
                                    strDataBoonSho2 = strDataBoonSho2 + m_strPathSeparatorChar
                                End If
                                strDataBoonSho2 = strDataBoonSho2 + FileName
                                If System.IO.File.Exists(strDataBoonSho2) Then
                                    strPath = strDataBoonSho2
                                    ' Exit For stops at the first existing file, and the handle is
                                    ' still closed after the loop.
                                    Exit For
                                End If
                            End If
                    End Select
                End If
                iDataIndex2 += 1
            Next
            RegCloseKey(lngRegSubKeyHandle2)
        End If

        Return strPath
    End Function

End Module
