Imports CM = ConnectionManager

''' <summary>
''' Each test gets a fresh instance, so every test has its own temporary folder with its own empty
''' db.mdb. The stub OleDbConnection's Jet check only needs that file to exist.
''' </summary>
Public Class ConnectionManagerTests

    ''' <summary>
    ''' VB runs field initializers in declaration order. m_sFolder must stay above the two paths
    ''' built from it; otherwise Path.Combine would receive Nothing.
    ''' </summary>
    Private ReadOnly m_sFolder As String = NewFolder()
    Private ReadOnly m_sAccessFile As String = Path.Combine(m_sFolder, "db.mdb")
    Private ReadOnly m_sXmlPath As String = Path.Combine(m_sFolder, "Login.XML")

    ''' <summary>
    ''' Users(0) becomes the selected user, so at least one name must be passed. XmlPath points into
    ''' the test folder, so any XML the manager writes stays there.
    ''' </summary>
    Private Function NewManager(ByVal ParamArray Users() As String) As CM.ConnectionManager
        Dim oManager As New CM.ConnectionManager(New String() {m_sAccessFile, "ORCL"}, Users, New String() {"Access", "Oracle", "MS SQL"}, "ORCL", Users(0), "Oracle")
        oManager.XmlPath = m_sXmlPath
        Return oManager
    End Function

    ''' <summary>
    ''' Login() fills the dialog from the file first; the dialog closes after one attempt, and an
    ''' empty data source gives False.
    ''' </summary>
    <Fact>
    Public Sub LoginReadsTheFileFirstAndClosesAfterOneAttempt()
        ' The file written here shows two users, the data source ORCL and the database Oracle. The
        ' next check expects the dialog to open with exactly these values.
        Assert.True(NewManager("u1", "u2").WriteXml())
        Dim oManager As New CM.ConnectionManager(m_sXmlPath)
        Dim sShown As String = Nothing

        ' The step records the dialog before typing anything. It then tries an empty data source,
        ' which the stub Open rejects. The False result shows that one failed attempt is enough to
        ' end Login.
        Assert.False(Drive(Function() oManager.Login(),
                           Sub(oForm)
                               sShown = Find(Of ComboBox)(oForm, "xcboUser").Items.Count & " " & Find(Of Control)(oForm, "xcboUser").Text & " " &
                                        Find(Of Control)(oForm, "xcboDatasource").Text & " " & Find(Of Control)(oForm, "xcboDatabase").Text
                               Connect("", "u1", "", "Access")(oForm)
                           End Sub))
        Assert.Equal("2 u1 ORCL Oracle", sShown)
        ' A failed login leaves no Connection behind.
        Assert.Null(oManager.Connection)

        ' A database name outside the four known ones fails the attempt instead of throwing.
        Dim oResult As DialogResult
        ' oResult is read inside the same step, right after the click. At that point the dialog
        ' has already set its result to No.
        Assert.False(Drive(Function() oManager.Login(),
                           Sub(oForm)
                               Connect(m_sAccessFile, "u1", "", "Sybase")(oForm)
                               oResult = oForm.DialogResult
                           End Sub))
        Assert.Equal(DialogResult.No, oResult)

        ' An empty password is enough for Access, because the stub's Jet check only looks for the
        ' file.
        Assert.True(Drive(Function() oManager.Login(), Connect(m_sAccessFile, "u1", "", "Access")))
        Assert.Contains(m_sAccessFile, oManager.Connection.ConnectionString)
    End Sub

    <Fact>
    Public Sub LoginTrueWritesTheFileAfterASuccessfulLoginOnly()
        Dim oManager As CM.ConnectionManager = NewManager("u1")
        Assert.True(Drive(Function() oManager.Login(False), Connect("ORCL", "u1", "pw", "Oracle")))
        Assert.False(Drive(Function() oManager.Login(True), Connect("ORCL", "", "pw", "Oracle")))
        Assert.False(File.Exists(m_sXmlPath))

        Assert.True(Drive(Function() oManager.Login(True), Connect("ORCL", "u1", "pw", "Oracle")))
        Assert.True(File.Exists(m_sXmlPath))
        ' The file is deleted first, so the read at 158 can only see what the Access login writes.
        File.Delete(m_sXmlPath)
        Assert.True(Drive(Function() oManager.Login(True, 3), Connect(m_sAccessFile, "u1", "", "Access")))

        Dim oRead As New CM.ConnectionManager(m_sXmlPath)
        Assert.True(oRead.ReadXml())
        Assert.Equal(m_sAccessFile, oRead.SelectedDatasource)
        Assert.Equal("Access", oRead.SelectedDatabase)
        ' m_sAccessFile is already in the list, so the login leaves the data source list
        ' unchanged.
        Assert.Equal(New String() {m_sAccessFile, "ORCL"}, oRead.AvailableDatasources)
    End Sub

    <Fact>
    Public Sub EachDatabaseKindGivesItsConnectionString()
        Dim oManager As CM.ConnectionManager = NewManager("u1")
        Assert.True(Drive(Function() oManager.Login(1), Connect(m_sAccessFile, "u1", "pw", "Access")))
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_sAccessFile & ";Persist Security Info=False;Jet OLEDB:Database Password=pw", oManager.Connection.ConnectionString)
        Assert.True(Drive(Function() oManager.Login(1), Connect("ORCL", "scott", "tiger", "Oracle")))
        Assert.Equal("Provider=MSDAORA.1;Data Source=ORCL;User ID=scott;Password=tiger;Persist Security Info=False", oManager.Connection.ConnectionString)
        ' "SQL Server" and "MS SQL" both produce the SQLOLEDB.1 string. SelectedDatabase keeps the
        ' name as it was typed.
        Assert.True(Drive(Function() oManager.Login(1), Connect("SRV", "sa", "pw", "SQL Server")))
        Assert.Equal("Provider=SQLOLEDB.1;Data Source=SRV;User ID=sa;Password=pw;Persist Security Info=False", oManager.Connection.ConnectionString)
        Assert.True(Drive(Function() oManager.Login(1), Connect("SRV", "sa", "pw", "MS SQL")))
        Assert.Equal("MS SQL", oManager.SelectedDatabase)
    End Sub

    ''' <summary>An unknown name drops the first entry and goes at the end; a known one changes nothing.</summary>
    <Fact>
    Public Sub ALoginRotatesUnknownNamesIntoTheLists()
        ' There are three users. The unknown user d drops a and is appended, giving b, c, d. The
        ' unknown source SRV drops the access file and is appended, giving ORCL, SRV.
        Dim oManager As CM.ConnectionManager = NewManager("a", "b", "c")
        Assert.True(Drive(Function() oManager.Login(1), Connect("SRV", "d", "", "MS SQL")))
        Assert.Equal(New String() {"b", "c", "d"}, oManager.AvailableUsers)
        Assert.Equal(New String() {"ORCL", "SRV"}, oManager.AvailableDatasources)

        ' Both names are already known, so neither list changes, not even in order.
        Assert.True(Drive(Function() oManager.Login(1), Connect("ORCL", "c", "", "MS SQL")))
        Assert.Equal(New String() {"b", "c", "d"}, oManager.AvailableUsers)
        Assert.Equal(New String() {"ORCL", "SRV"}, oManager.AvailableDatasources)
    End Sub

    <Fact>
    Public Sub TheXmlFileKeepsListsAndSelectionsAndWritesAtMostMaxUsers()
        Assert.True(NewManager("u1", "u2", "u3").WriteXml())
        Dim oRead As New CM.ConnectionManager(m_sXmlPath)
        Assert.True(oRead.ReadXml())
        Assert.Equal(New String() {"u1", "u2", "u3"}, oRead.AvailableUsers)
        Assert.Equal(New String() {m_sAccessFile, "ORCL"}, oRead.AvailableDatasources)
        Assert.Equal(New String() {"Access", "Oracle", "MS SQL"}, oRead.AvailableDatabases)
        Assert.Equal("ORCL", oRead.SelectedDatasource)
        Assert.Equal("u1", oRead.SelectedUser)
        Assert.Equal("Oracle", oRead.SelectedDatabase)

        ' WriteXml(2) writes only the first two users.
        Assert.True(NewManager("u1", "u2", "u3").WriteXml(2))
        oRead.ReadXml()
        Assert.Equal(New String() {"u1", "u2"}, oRead.AvailableUsers)

        ' When an empty user array is written, it reads back as Nothing rather than as an empty
        ' array.
        Dim oWriter As CM.ConnectionManager = NewManager("u1")
        oWriter.AvailableUsers = New String() {}
        oWriter.WriteXml()
        oRead.ReadXml()
        Assert.Null(oRead.AvailableUsers)
    End Sub

    <Fact>
    Public Sub TheBrowseButtonShowsForAccessOnlyAndItsFileBecomesTheDataSource()
        Dim oManager As CM.ConnectionManager = NewManager("u1")
        Dim oVisible As New List(Of Boolean)

        ' Drive always hands a step the last open form. The second step therefore gets the file
        ' dialog that Browse opened, and the third step gets the login dialog again.
        Assert.True(Drive(Function() oManager.Login(1),
                          Browse(oVisible), ChooseFile(m_sAccessFile),
                          Sub(oForm) Find(Of Button)(oForm, "xbtnConnect").PerformClick()))

        ' The Browse button shows for Access only, after Oracle and MS SQL.
        Assert.Equal(New Boolean() {False, False, True}, oVisible)
        Assert.Equal(m_sAccessFile, oManager.SelectedDatasource)
    End Sub

End Class
