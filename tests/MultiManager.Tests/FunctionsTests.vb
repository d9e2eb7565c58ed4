''' <summary>
''' xUnit facts that pin down what the shared helpers must do. Four chars passed through ToHex and
''' then HexToDec read as a signed little-endian 32-bit value, so 2C 01 00 00 gives 300 and FE FF FF
''' FF gives -2. FixStr cuts at the first null char, and GetFileName drops the folder and everything
''' from the first dot. ClassName reports ids outside one to eight as unknown, SaveData fully
''' replaces a longer file, and LoadData of a missing file is Nothing.
''' </summary>
Public Class FunctionsTests
    ' A 4-byte little-endian field, read as the scan reads it.
    <Fact>
    Public Sub ReadsLittleEndianFieldsIncludingNegatives()
        Assert.Equal(300L, HexToDec(ToHex(Chr(&H2C) & Chr(1) & Chr(0) & Chr(0))))
        Assert.Equal(-2L, HexToDec(ToHex(Chr(&HFE) & Chr(&HFF) & Chr(&HFF) & Chr(&HFF))))
    End Sub

    <Fact>
    Public Sub FixStrStripsFromTheTerminator()
        Assert.Equal("Abc", FixStr("Abc" & vbNullChar & "x" & vbNullChar))
        Assert.Equal("", FixStr(vbNullChar & vbNullChar & "x"))
        Assert.Equal("Abc", FixStr("Abc"))
    End Sub

    <Fact>
    Public Sub GetFileNameDropsPathAndExtension()
        Assert.Equal("b", GetFileName("C:\a\b.c.txt"))
    End Sub

    <Fact>
    Public Sub ClassNameOutsideOneToEight()
        Assert.Equal("Unknown ID: 9", ClassName(9))
    End Sub

    <Fact>
    Public Sub SaveDataReplacesTheFileAndLoadDataOfMissingFileIsNothing()
        Dim fileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Assert.Null(LoadData(fileName))
        SaveData(fileName, "abcdef")
        SaveData(fileName, "ab")
        Assert.Equal("ab", LoadData(fileName))
    End Sub
End Class
