''' <summary>
''' Seeds a temporary folder of fixed-layout character files and the SodDb and ClanDB tables with
''' prior rows, then sets the form's path and login fields and clicks its start button. Afterwards
''' it reads both tables back with the same query helper and compares whole result sets.
''' </summary>
Public Class StartTests
    ' Runs a statement on the SQL Server at 127.0.0.1 with its values as @p0, @p1, ...; returns each
    ' row's values joined by commas.
    Private Shared Function Query(database As String, sql As String, ParamArray values() As String) As List(Of String)
        Using connection As New SqlConnection("Server=tcp:127.0.0.1,1433;UID=sa;PWD=x;Database=" & database)
            connection.Open()
            Dim command As New SqlCommand(sql, connection)
            ' Each value binds to @p plus its index, so values(0) fills @p0.
            For i = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim rows As New List(Of String)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim row(reader.FieldCount - 1) As Object
                    reader.GetValues(row)
                    ' String.Join on an Object array prints each value's ToString, so an integer
                    ' column 42 appears as "42".
                    rows.Add(String.Join(",", row))
                End While
            End Using
            Return rows
        End Using
    End Function

    Private Shared Sub WriteCharacter(fileName As String, name As String, level As Integer, classId As Integer)
        ' The record is 256 zero bytes, so an empty name leaves the whole record zero.
        Dim data(255) As Byte
        ' Bytes 16 to 195 hold the name before the class id at 196; a longer name would overwrite
        ' it.
        Encoding.ASCII.GetBytes(name).CopyTo(data, 16)
        BitConverter.GetBytes(classId).CopyTo(data, 196)
        BitConverter.GetBytes(level).CopyTo(data, 200)
        File.WriteAllBytes(fileName, data)
    End Sub

    <Fact>
    Public Sub StartRebuildsLevelListAndUpdatesUL()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(Path.Combine(folder, "a"))
        Directory.CreateDirectory(Path.Combine(folder, "b"))
        WriteCharacter(Path.Combine(folder, "a", "Alice.dat"), "Alice", 42, 3)
        WriteCharacter(Path.Combine(folder, "a", "Bob.dat"), "Bob", 7, 8)
        WriteCharacter(Path.Combine(folder, "b", "Carol.dat"), "Carol", 100, 1)
        WriteCharacter(Path.Combine(folder, "b", "Empty.dat"), "", 0, 0)
        ' This stale row is absent from the expected LevelList.
        Query("SodDb", "INSERT INTO LevelList VALUES (@p0, @p1, @p2, '1')", "Stale", "1", "Fighter")
        ' Emptying UL first makes the later comparison exact.
        Query("ClanDB", "DELETE FROM UL")
        Query("ClanDB", "INSERT INTO UL VALUES (@p0, @p1, @p2, @p3)", "Alice", "1", "1", "Clan")
        ' Dave has no file, and his row is expected unchanged.
        Query("ClanDB", "INSERT INTO UL VALUES (@p0, @p1, @p2, @p3)", "Dave", "9", "2", "Clan")

        Using form As New frmMain()
            form.Show()
            form.txtPath.Text = folder
            form.txtIP.Text = "127.0.0.1"
            form.txtUser.Text = "sa"
            form.txtPassword.Text = "x"
            form.btnStart.PerformClick()
        End Using

        ' Each class id appears as a name (3 Archer, 8 Priestess, 1 Fighter), and the empty-named
        ' file adds no row.
        Assert.Equal({"Alice,42,Archer,1", "Bob,7,Priestess,1", "Carol,100,Fighter,1"}, Query("SodDb", "SELECT * FROM LevelList ORDER BY Name"))
        ' Alice's row takes her file's level and class, and Bob and Carol are not added.
        Assert.Equal({"Alice,42,3,Clan", "Dave,9,2,Clan"}, Query("ClanDB", "SELECT * FROM UL ORDER BY ChName"))
    End Sub
End Class
