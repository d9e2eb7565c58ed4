Imports System.Data.SqlClient
Imports System.Math
Imports System.IO
Imports System.Text
Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The constructor only builds the designer controls. The connection settings and path stay
    ''' unset until a start click copies them from the text boxes, and CallFunction relies on that
    ''' having happened.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' CallFunction checks this flag first and returns at once while it is False. Only
    ''' btnStart_Click sets it, so no import runs before the first start click.
    ''' </summary>
    Dim bOn As Boolean = False
    Dim strPath As String
    Dim strIP As String
    Dim strUser As String
    Dim strPassword As String
    ''' <summary>
    ''' Each database method rebuilds this shared string before it opens a connection, so the value
    ''' left here belongs to whichever method ran last.
    ''' </summary>
    Dim connectionString As String
    Dim strQuery As String
    Dim objConn As Object
    Dim objReader As Object
    Dim objCommand As Object
    Dim objConn2 As Object
    Dim objReader2 As Object
    Dim objCommand2 As Object
    Dim objConn3 As Object
    Dim objReader3 As Object
    Dim objCommand3 As Object
    Dim objConn4 As Object
    Dim objReader4 As Object
    Dim objCommand4 As Object
    Dim bUPDATE As Boolean = False
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        ' The settings file is read only when bUPDATE is True; otherwise CIDX keeps whatever value
        ' it already had.
        If bUPDATE Then
            ' Attain the CIDX (current char index)
            strSettingsPath = AppPath() & "\BlessCastle.dat"
            strSettingsData = LoadData(strSettingsPath)
            If strSettingsData <> "" Then
                ' Extended settings
                CIDX = Asc(Mid(strSettingsData, 5, 1))
                lblCIDX.Text = CStr(CIDX)
            Else
                ' Defaults
                CIDX = 0
            End If
        End If
        ' The text box values are copied once per click, and the whole import then runs
        ' synchronously with those values.
        bOn = True
        strPath = Me.txtPath.Text
        strIP = Me.txtIP.Text
        strUser = Me.txtUser.Text
        strPassword = Me.txtPassword.Text
        CallFunction()
    End Sub

    ''' <summary>
    ''' Opens one SodDb connection and empties LevelList. It then reads every file in each immediate
    ''' subfolder of strPath, taking the name, level and class from fixed offsets. For each file it
    ''' updates the matching UL row in ClanDB and inserts a LevelList row.
    ''' </summary>
    Private Sub CallFunction()
        If Not bOn Then Exit Sub

        Dim i As Integer
        Dim iClassBegin As Integer
        Dim iClassLength As Integer
        Dim iNameBegin As Integer
        Dim iNameLength As Integer
        Dim iLevelBegin As Integer
        Dim iLevelLength As Integer

        Dim strTemp As String
        Dim strData As String
        Dim strLevel As String
        Dim strType As String
        Dim strDirectories() As String
        Dim strFileName As String
        Dim e As System.Collections.IEnumerator
        Dim Direc As String
        Dim strFiles() As String
        Dim f As System.Collections.IEnumerator
        Dim strTempName As String
        Dim strTemp2 As String

        ' defaults
        iClassBegin = 197 : iClassLength = 4
        ' The offsets are 1-based, as Mid expects: the name is characters 17 to 48, the class 197
        ' to 200 and the level 201 to 204.
        iNameBegin = 17 : iNameLength = 32
        iLevelBegin = 201 : iLevelLength = 4

        ' variables
        Direc = Nothing
        strFileName = Nothing
        strData = Nothing

        ' init
        connectionString = "Server=tcp:" & strIP & ",1433;Database=SodDb;UID=" & strUser & ";PWD=" & strPassword & ";"
        objConn = New SqlConnection(connectionString)
        objConn.Open()

        ' Blank
        If strPath <> "" Then

            ' Get all sub folders
            strDirectories = Directory.GetDirectories(strPath)

            ' Enumerate all found .char files
            e = strDirectories.GetEnumerator()
            e.Reset()

            ' LevelList is cleared before any file is read, so after a run it holds only the rows
            ' inserted during that run.
            strQuery = "DELETE FROM LevelList"  ' CLEAR
            objCommand = New SqlCommand(strQuery, objConn)
            ' This reader stays open until the first file iteration closes it. A SqlConnection
            ' allows one open reader at a time, so each reader is closed before the next command
            ' runs on objConn.
            objReader = objCommand.ExecuteReader

            ' Parse Directories
            While e.MoveNext()
                strFileName = e.Current
                ' A trailing separator is added before listing. Directory.GetFiles returns only
                ' the files directly in that folder, not files in nested folders.
                strFileName = strFileName & "\"
                ' Enumerate all .char files in particular dir
                strFiles = Directory.GetFiles(strFileName)

                ' Enumerate
                f = strFiles.GetEnumerator()
                f.Reset()

                ' Parse Files
                While f.MoveNext()
                    objReader.Close()
                    strFileName = f.Current ' Get full filename

                    ' Name
                    strData = LoadData(strFileName)
                    strTemp2 = Mid(strData, iNameBegin, iNameLength)
                    strTempName = FixStr(strTemp2)

                    ' Level
                    strTemp2 = Mid(strData, iLevelBegin, iLevelLength)
                    ' The raw level characters pass through ToHex and then HexToDec, and the
                    ' result is kept as decimal text for both database writes.
                    strTemp = ToHex(strTemp2)
                    strLevel = CStr(HexToDec(strTemp))

                    ' Class
                    strTemp = Mid(strData, iClassBegin, iClassLength)
                    strTemp2 = ToHex(strTemp)
                    strType = CStr(HexToDec(strTemp2))

                    ' NextFile sits at the end of the file loop, so this skips the current file and
                    ' moves on to the next one.
                    If strTempName = "" Or strLevel = "" Or strType = "" Then GoTo NextFile
                    ' Showing the current file name and calling Refresh repaints the form, so
                    ' progress stays visible while this loop blocks the UI thread.
                    lblCIDX.Text = GetFileName(f.Current)
                    Refresh()

                    ' UpdateUserLevel receives the numeric class before ClassName replaces
                    ' strType. As a result, UL stores the number while LevelList stores the class
                    ' name.
                    Call UpdateUserLevel(strTempName, strLevel, strType)

                    ' get class
                    i = CInt(strType)
                    strType = ClassName(i)

                    ' The values are positional, so their order must match the LevelList columns;
                    ' the fourth column is always '1'.
                    strQuery = "INSERT INTO LevelList Values(@Name,@Level,@Type,'1')"  ' INSERT
                    objCommand = New SqlCommand(strQuery, objConn)
                    objCommand.Parameters.Add("@Name", strTempName)
                    objCommand.Parameters.Add("@Level", strLevel)
                    objCommand.Parameters.Add("@Type", strType)
                    objReader = objCommand.ExecuteReader

                    ' for errors

NextFile:
                End While
            End While
        End If
        '***********************************************

        If Not objReader Is Nothing Then objReader.Close()
        objConn.Close()

    End Sub

    ''' <summary>
    ''' Opens its own ClanDB connection on each call and sets Cpoint on every CL row with that clan
    ''' name. If no row matches, nothing changes. Appending "" turns a Nothing name into an empty
    ''' string.
    ''' </summary>
    Private Sub ClanInsertClanScore(ByRef strClanName As String, ByRef iTotalPoint As Integer)
        connectionString = "server='" & strIP & "'; user id='" & strUser & "'; password='" & strPassword & "'; database='ClanDB'"
        objConn2 = New SqlConnection(connectionString)
        objConn2.Open()

        strQuery = "UPDATE CL SET Cpoint=@Cpoint WHERE ClanName=@ClanName"
        objCommand2 = New SqlCommand(strQuery, objConn2)
        objCommand2.Parameters.Add("@Cpoint", CStr(iTotalPoint))
        objCommand2.Parameters.Add("@ClanName", strClanName & "")
        objReader2 = objCommand2.ExecuteReader

        objReader2.Close()
        objConn2.Close()
    End Sub

    ''' <summary>
    ''' Works like ClanInsertClanScore, but matches the CL row by IDX and writes SiegeMoney, passing
    ''' both values as text.
    ''' </summary>
    Private Sub ClanInsertSiegeMoney(ByRef iCIDX As Integer, ByRef lTotalMoney As Long)
        connectionString = "server='" & strIP & "'; user id='" & strUser & "'; password='" & strPassword & "'; database='ClanDB'"
        objConn2 = New SqlConnection(connectionString)
        objConn2.Open()

        strQuery = "UPDATE CL SET SiegeMoney=@SiegeMoney WHERE IDX=@IDX"
        objCommand2 = New SqlCommand(strQuery, objConn2)
        objCommand2.Parameters.Add("@SiegeMoney", CStr(lTotalMoney))
        objCommand2.Parameters.Add("@IDX", CStr(iCIDX))
        objReader2 = objCommand2.ExecuteReader

        objReader2.Close()
        objConn2.Close()
    End Sub

    ''' <summary>
    ''' Any failure is caught and only closes the connection. For example, a level that CInt cannot
    ''' convert throws here, yet CallFunction continues with its LevelList insert. CInt also turns a
    ''' decimal string such as "0012" into "12" before it is sent.
    ''' </summary>
    Private Sub UpdateUserLevel(ByRef strCharName As String, ByRef strLevel As String, ByRef strType As String)
        Try
            connectionString = "server='" & strIP & "'; user id='" & strUser & "'; password='" & strPassword & "'; database='ClanDB'"
            objConn2 = New SqlConnection(connectionString)
            objConn2.Open()

            strQuery = "UPDATE UL SET ChLv=@ChLv,ChType=@ChType WHERE ChName=@ChName"
            objCommand2 = New SqlCommand(strQuery, objConn2)
            objCommand2.Parameters.Add("@ChLv", CStr(CInt(strLevel)))
            objCommand2.Parameters.Add("@ChType", CStr(CInt(strType)))
            objCommand2.Parameters.Add("@ChName", strCharName)
            objReader2 = objCommand2.ExecuteReader

            objReader2.Close()
            objConn2.Close()
        Catch ex As Exception
            If Not objConn2 Is Nothing Then objConn2.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns ClanName from the first UL row for the character, or an empty string when no row
    ''' matches.
    ''' </summary>
    Private Function GetClan(ByRef strCharName As String) As String
        connectionString = "server='" & strIP & "'; user id='" & strUser & "'; password='" & strPassword & "'; database='ClanDB'"
        objConn2 = New SqlConnection(connectionString)
        objConn2.Open()

        strQuery = "SELECT ClanName FROM UL WHERE ChName=@ChName"
        objCommand2 = New SqlCommand(strQuery, objConn2)
        objCommand2.Parameters.Add("@ChName", strCharName & "")
        objReader2 = objCommand2.ExecuteReader

        If objReader2.Read Then
            GetClan = objReader2.GetString(0)
        Else
            GetClan = ""
        End If

        objReader2.Close()
        objConn2.Close()
    End Function

    ''' <summary>
    ''' Returns Cpoint from the first matching CL row as an Integer. GetInt32 reads the column as a
    ''' 32-bit integer.
    ''' </summary>
    Private Function GetClanPoint(ByRef strClanName As String) As Integer
        connectionString = "server='" & strIP & "'; user id='" & strUser & "'; password='" & strPassword & "'; database='ClanDB'"
        objConn2 = New SqlConnection(connectionString)
        objConn2.Open()

        strQuery = "SELECT Cpoint FROM CL WHERE ClanName=@ClanName"
        objCommand2 = New SqlCommand(strQuery, objConn2)
        objCommand2.Parameters.Add("@ClanName", strClanName & "")
        objReader2 = objCommand2.ExecuteReader

        If objReader2.Read Then
            GetClanPoint = objReader2.GetInt32(0)
        Else
            ' A clan with no CL row has no points.
            GetClanPoint = 0
        End If

        objReader2.Close()
        objConn2.Close()
    End Function

End Class
