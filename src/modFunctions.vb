Option Explicit On
Imports System.IO
Imports VB = Microsoft.VisualBasic
Module modFunctions
    Public strSettingsPath As String, strSettingsData As String 'Current Application Settings data
    Public CIDX As Integer 'Current selected person index
    Public Function AppPath() As String
        AppPath = Application.StartupPath 'Return application directory path
    End Function
    Public Function FileExists(ByRef strFilePath As String) As Boolean
        FileExists = File.Exists(strFilePath) 'Return if file exists or not
    End Function
    Public Function RemoveFile(ByRef strFilePath As String)
        If FileExists(strFilePath) Then File.Delete(strFilePath) 'Delete file if it exists
    End Function
    Public Function SaveData(ByRef pFileName As String, ByRef pData As String) As Boolean
        Dim hFile As Integer
        hFile = FreeFile() 'Reserve a free file pointer for our current file
        Try
            ' Binary mode writes the string's characters only, with no length prefix.
            RemoveFile(pFileName) 'Delete the old file first, binary mode does not cut it to the new length
            FileOpen(hFile, pFileName, OpenMode.Binary) 'Open or create file in binary mode (so characters does not need to be sequential)
            FilePut(hFile, pData) 'Put our data into the file
            FileClose(hFile) 'Close the file
            SaveData = True 'Saved
        Catch ex As Exception 'An error has occured, its likely the file cant be created or written, close the file and return False so the caller can tell
            FileClose(hFile)
            Return False
        End Try
    End Function
    Public Function LoadData(ByRef pFileName As String) As String
        Dim hFile As Integer, strData As String, iLen As Integer
        hFile = FreeFile() 'Reserve a free file pointer for our current file
        Try
            iLen = FileLen(pFileName) 'Get the length of the file
            ' FileGet reads as many characters as the string holds, so pre-sizing it to the file
            ' length reads the whole file.
            strData = Space(iLen) 'Init it with spaces so the whole file is read into it
            FileOpen(hFile, pFileName, OpenMode.Binary) 'Open or create file in binary mode (so characters does not need to be sequential)
            FileGet(hFile, strData) 'Get the data into the variable
            FileClose(hFile) 'Close the file
            LoadData = strData 'Return the data
        Catch ex As Exception 'An error has occured, its likely the file has gone missing or cant be created, close the file and return nothing so it wont interfere anything else
            FileClose(hFile)
            ' Callers must handle Nothing when the file could not be read.
            Return Nothing
        End Try
    End Function
    Public Function GetFileName(ByVal flname As String) As String
        'Strips off all path info of a filename and Returns just the first part of it (before period)
        Dim f As String, pointer As Integer, i As Integer
        pointer = 0 'Initialize variable
        ' Uses the last backslash and then the first period, so "C:\a\b.c.txt" returns "b".
        For i = 1 To Len(flname) 'Search whole length starting from character 1
            If Mid(flname, i, 1) = "\" Then pointer = i 'Found a backslash, save the position on pointer
        Next i 'Loop back for our search for backslash
        f = Right(flname, Len(flname) - pointer) 'Strip the path and store the filename
        pointer = InStr(f, ".", CompareMethod.Binary) 'Search for the first period for extension
        If pointer Then 'A period was found, lets remove the extension
            f = Left(f, pointer - 1) 'Strip the extension
        End If
        GetFileName = f 'Return the filename
    End Function
    Public Function DecToHex(ByRef strInput As String) As String
        Dim strTemp As String, i As Integer, iLen As Integer, bIsNeg As Boolean
        Dim iCount As Integer, strByte As String
        Dim a As String, b As String, c As String, d As String, strPad As String, strRet As String
        strTemp = VB.Hex(strInput) 'Convert to hex
        If Mid(strInput, 1, 1) = "-" Then bIsNeg = True Else bIsNeg = False 'Is the input a negative number?
        iLen = Len(strTemp) 'Get length
        ' Odd lengths get a leading zero so each pair of characters is exactly one byte.
        If iLen = 1 Or iLen = 3 Or iLen = 5 Or iLen = 7 Then 'Only the length of 1, 3, 5 and 7 require to be padded, the others are fine
            strTemp = "0" & strTemp 'A 0 is appended to the beginning of the string
            iLen = iLen + 1 'String length has been increased by 1 as a result of the previous line
        End If
        ' Only the first four byte pairs are kept; any further pairs are ignored.
        For i = 1 To iLen Step 2
            iCount = iCount + 1 'Counter
            strByte = Mid(strTemp, i, 2)
            Select Case iCount
                Case 1
                    a = strByte
                Case 2
                    b = strByte
                Case 3
                    c = strByte
                Case 4
                    d = strByte
            End Select
        Next i
        strPad = "00" 'Pad our missing bytes (there are 4 bytes required so this is used for missing bytes)
        strRet = ""
        ' Output is little-endian, space-separated and padded to four bytes. For example "300"
        ' gives hex "12C", padded to "012C", and returns "2C 01 00 00".
        If bIsNeg = False Then 'For positive numbers we have to pay attention to the number of padding, while for negative numbers only the first byte have padding
            If d = "" And Not c = "" Then 'We have to pad the 2 chrs and it needs to be on Sigfiginicant Bits
                strRet = c & " " & b & " " & a & " " & strPad
            ElseIf c = "" And Not b = "" Then 'We have to pad the 4 chrs and it needs to be on Sigfiginicant Bits
                strRet = b & " " & a & " " & strPad & " " & strPad
            ElseIf Not d = "" Then 'The right amount of 4 bytes
                strRet = d & " " & c & " " & b & " " & a
            Else 'less than 4 chrs
                strRet = a & " " & strPad & " " & strPad & " " & strPad
            End If
        Else
            ' Hex of a negative number already spans at least four bytes, so this branch adds no
            ' padding.
            strRet = d & " " & c & " " & b & " " & a
        End If
        DecToHex = strRet
    End Function
    Public Function HexToDec(ByRef strInput As String) As Long
        Dim a As Integer, b As Integer, c As Integer, d As Integer
        a = "&H" & Mid(strInput, 1, 2) 'Least significant byte
        b = "&H" & Mid(strInput, 4, 2) 'Second byte
        c = "&H" & Mid(strInput, 7, 2) 'Third byte
        ' Input is four byte pairs as ToHex gives them, least significant first. The arithmetic is
        ' Integer, so a top byte of 128 or more overflows and the Catch path runs instead.
        d = "&H" & Mid(strInput, 10, 2) 'Most significant byte
        Try
            HexToDec = a + (b * 256) + (c * 256 * 256) + (d * 256 * 256 * 256)
        Catch ex As Exception 'Start converting to neg hex value
            ' Overflow means a negative value: invert each byte and subtract one. For example "FF
            ' FF FF FF" becomes 0, 0, 0, 0, giving -1.
            a = 255 - a
            b = 255 - b
            c = 255 - c
            d = 255 - d
            HexToDec = -a - (b * 256) - (c * 256 * 256) - (d * 256 * 256 * 256) - 1
        End Try
    End Function
    Public Function ToHex(ByRef strInput As String) As String
        'Convert a text string to its Hex value
        Dim strTemp As String, strChr As String, strTemp2 As String, i As Long, iLen As Long
        strTemp = ""
        i = 0
        iLen = Len(strInput)
        For i = 1 To iLen
            strChr = Mid(strInput, i, 1)
            strTemp2 = VB.Hex(Asc(strChr))
            If Len(strTemp2) = 1 Then strTemp2 = "0" & strTemp2
            ' Every character gets a trailing comma, including the last, so "AB" returns "41,42,".
            strTemp = strTemp & strTemp2 & ","
        Next i
        ToHex = strTemp
    End Function
    Public Function FixStr(ByRef pString As String) As String
        'Strip off terminate characters
        Dim iEnd As Integer
        iEnd = InStr(pString, vbNullChar) 'Locate position of terminating character
        If iEnd > 0 Then 'Found one, strip everything after terminator off by returning everthing before it
            FixStr = Mid(pString, 1, iEnd - 1) 'Return everthing before terminator
        Else
            FixStr = pString 'Just return back the string, no terminator found
        End If
    End Function
    Public Function ClassName(ByRef iNum As Integer) As String
        Dim strClass As String
        ' Valid class ids are 1 to 8; any other value still returns text, never an empty string.
        Select Case iNum
            Case 1
                strClass = "Fighter"
            Case 2
                strClass = "Mechanician"
            Case 3
                strClass = "Archer"
            Case 4
                strClass = "Pikeman"
            Case 5
                strClass = "Atalanta"
            Case 6
                strClass = "Knight"
            Case 7
                strClass = "Magician"
            Case 8
                strClass = "Priestess"
            Case Else
                strClass = "Unknown ID: " & CStr(iNum)
        End Select
        ClassName = strClass
    End Function
End Module
