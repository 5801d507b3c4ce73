Imports Login

''' <summary>
''' The tests drive LoginManager's login dialog through Drive. They check the ID under which each
''' connection is stored, how failed attempts move the focus, how the recent user and data source
''' lists reorder and trim, the XML round trip, and how connections are deleted and disposed.
''' </summary>
Public Class LoginManagerTests

    Private ReadOnly m_sFolder As String = NewFolder()
    Private ReadOnly m_sAccessFile As String = Path.Combine(m_sFolder, "db.mdb")
    Private ReadOnly m_sXmlPath As String = Path.Combine(m_sFolder, "Login.xml")

    ''' <summary>
    ''' Returns the first of the three input boxes that has the focus, or Nothing if none does.
    ''' Record uses it to see where a failed attempt left the focus.
    ''' </summary>
    Private Shared Function FocusedBox(ByVal oForm As Form) As String
        For Each sName As String In New String() {"xcboDatasource", "xcboUser", "xtxtPassword"}
            If Find(Of Control)(oForm, sName).Focused Then Return sName
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub LoginWithAnAccessFileStoresTheConnectionUnderItsID()
        Dim oManager As New LoginManager(m_sXmlPath)
        ' The user is empty, but the stub's Jet check does not look at it. The password ends up as
        ' the Jet database password.
        Assert.True(Drive(Function() oManager.Login("CON1"), Connect(m_sAccessFile, "", "secret", "Access")))
        Assert.Contains("Data Source=" & m_sAccessFile & ";", oManager.Connection("CON1").ConnectionString)
        Assert.Contains("Database Password=secret", oManager.Connection("CON1").ConnectionString)
    End Sub

    ''' <summary>The steps of TestLogin's run.</summary>
    <Fact>
    Public Sub TwoLoginsThenTheDeletedOneNoLongerExists()
        Dim oManager As New LoginManager(m_sXmlPath)
        Assert.True(Drive(Function() oManager.Login("CON1"), Connect(m_sAccessFile, "", "", "Access")))
        Assert.True(Drive(Function() oManager.Login("CON2"), Connect("ORCL", "scott", "tiger", "Oracle")))
        Assert.Contains(m_sAccessFile, oManager.Connection("CON1").ConnectionString)
        Assert.Contains("ORCL", oManager.Connection("CON2").ConnectionString)

        ' Deleting CON2 must leave CON1 untouched, as the next two asserts check.
        oManager.DeleteConnection("CON2")

        Assert.Null(oManager.Connection("CON2"))
        Assert.Contains(m_sAccessFile, oManager.Connection("CON1").ConnectionString)
        oManager.Dispose()
    End Sub

    <Fact>
    Public Sub EachDatabaseKindGivesItsConnectionStringUnderTheIDGiven()
        Dim oManager As New LoginManager(m_sXmlPath)
        ' Without an ID, the connection is stored under "DEFAULT".
        Assert.True(Drive(Function() oManager.Login(), Connect("ORCL", "scott", "tiger", "Oracle")))
        Assert.Equal("Provider=MSDAORA.1;Data Source=ORCL;User ID=scott;Password=tiger;Persist Security Info=False", oManager.Connection("DEFAULT").ConnectionString)

        ' Login(2) also sets Retry to 2. It replaces the DEFAULT connection from the previous
        ' login.
        Assert.True(Drive(Function() oManager.Login(2), Connect("SRV", "sa", "pw", "SQL Server")))
        Assert.Equal("Provider=SQLOLEDB.1;Data Source=SRV;User ID=sa;Password=pw;Persist Security Info=False", oManager.Connection("DEFAULT").ConnectionString)
        Assert.Equal(2, oManager.Retry)

        ' The asserts show the three arguments' effects: WriteXmlAfterLogin is False, Retry is 1,
        ' and the connection is stored under "SQL".
        Assert.True(Drive(Function() oManager.Login(False, 1, "SQL"), Connect("SRV2", "sa", "pw", "MS SQL")))
        Assert.Equal("Provider=SQLOLEDB.1;Data Source=SRV2;User ID=sa;Password=pw;Persist Security Info=False", oManager.Connection("SQL").ConnectionString)
        Assert.Equal("MS SQL", oManager.SelectedDatabase)
        Assert.False(oManager.WriteXmlAfterLogin)
    End Sub

    ''' <summary>
    ''' Each failed attempt keeps the dialog open and moves the focus to the first empty field;
    ''' the Retry-th failure closes it and Login returns False.
    ''' </summary>
    <Fact>
    Public Sub FailedAttemptsFocusTheFirstEmptyFieldUntilRetryIsUsedUp()
        Dim oManager As New LoginManager(m_sXmlPath)
        Dim sMissing As String = Path.Combine(m_sFolder, "missing.mdb")
        Dim oFocused As New List(Of String)
        Dim Record As Action(Of Form) = Sub(oForm) oFocused.Add(FocusedBox(oForm))

        ' With Retry at 4, each Connect is followed by a Record, which runs one tick later with
        ' the dialog still open. Attempt 1 fills nothing, so the stub rejects the empty data
        ' source and focus goes to the data source box. Attempt 2 leaves the user empty, so focus
        ' goes to the user box. Attempt 3 leaves the password empty, so focus goes to the password
        ' box. Attempt 4 fills everything, but missing.mdb does not exist; that fourth failure
        ' closes the dialog.
        Assert.False(Drive(Function() oManager.Login(4),
                           Connect("", "", "", "Access"), Record,
                           Connect(sMissing, "", "", "Access"), Record,
                           Connect(sMissing, "user", "", "Access"), Record,
                           Connect(sMissing, "user", "password", "Access")))

        Assert.Equal(New String() {"xcboDatasource", "xcboUser", "xtxtPassword"}, oFocused)
        ' After only failed attempts, no connection is stored and no file is written.
        Assert.Empty(oManager.Connections)
        Assert.False(File.Exists(m_sXmlPath))
    End Sub

    <Fact>
    Public Sub ALoginMovesTheTypedNamesToTheFrontOfTheRecentLists()
        Dim oManager As New LoginManager(m_sXmlPath)
        oManager.AvailableUsers = New String() {"a", "b", "c"}
        oManager.AvailableDatasources = New String() {"d1", "d2"}
        oManager.MaxUsers = 3

        ' A known user moves to the front; a new data source is added while under MaxDatasources.
        Drive(Function() oManager.Login(), Connect("d3", "b", "", "MS SQL"))
        Assert.Equal(New String() {"b", "a", "c"}, oManager.AvailableUsers)
        Assert.Equal(New String() {"d3", "d1", "d2"}, oManager.AvailableDatasources)

        ' New names at the limit drop the oldest; a known data source moves to the front.
        Drive(Function() oManager.Login(), Connect("d2", "x", "", "MS SQL"))
        ' Both lists are at their limit. The new x drops c, giving x, b, a. The known d2 moves to
        ' the front, giving d2, d3, d1.
        Assert.Equal(New String() {"x", "b", "a"}, oManager.AvailableUsers)
        Assert.Equal(New String() {"d2", "d3", "d1"}, oManager.AvailableDatasources)

        oManager.ReadonlyUsers = True
        oManager.ReadonlyDatasources = True
        ' While readonly, neither the new user nor the new data source enters its list.
        Drive(Function() oManager.Login(), Connect("d9", "y", "", "MS SQL"))
        Assert.Equal(New String() {"x", "b", "a"}, oManager.AvailableUsers)
        Assert.Equal(New String() {"d2", "d3", "d1"}, oManager.AvailableDatasources)
    End Sub

    <Fact>
    Public Sub TheSettingsFileWrittenAfterALoginIsReadBack()
        Dim oManager As New LoginManager(m_sXmlPath)
        ' There is no file yet, so ReadXml returns False. The defaults show through: no user list,
        ' and Access as the selected database.
        Assert.False(oManager.ReadXml())
        Assert.Null(oManager.AvailableUsers)
        Assert.Equal("Access", oManager.SelectedDatabase)

        oManager.AvailableDatasources = New String() {"ds1"}
        oManager.ReadonlyDatasources = True
        oManager.MaxUsers = 4
        ' The data source list is readonly, so ds9 stays out of it but is still saved as the
        ' selection. The asserts below show that Retry 2, WriteXmlAfterLogin, both readonly flags
        ' and both limits all survive the round trip.
        Assert.True(Drive(Function() oManager.Login(True, 2, "X"), Connect("ds9", "u1", "", "MS SQL")))
        Assert.True(File.Exists(m_sXmlPath))

        Dim oRead As New LoginManager(m_sXmlPath)
        Assert.True(oRead.ReadXml())
        Assert.True(oRead.WriteXml())
        Assert.Equal(New String() {"ds1"}, oRead.AvailableDatasources)
        Assert.Equal(New String() {"u1"}, oRead.AvailableUsers)
        Assert.Equal(New String() {"Access", "Oracle", "MS SQL"}, oRead.AvailableDatabases)
        Assert.Equal("ds9", oRead.SelectedDatasource)
        Assert.Equal("u1", oRead.SelectedUser)
        Assert.Equal("MS SQL", oRead.SelectedDatabase)
        Assert.Equal(2, oRead.Retry)
        Assert.True(oRead.WriteXmlAfterLogin)
        Assert.True(oRead.ReadonlyDatasources)
        Assert.False(oRead.ReadonlyUsers)
        Assert.Equal(4, oRead.MaxUsers)
        Assert.Equal(3, oRead.MaxDatasources)
    End Sub

    <Fact>
    Public Sub TheBrowseButtonShowsForAccessOnlyAndItsFileBecomesTheDataSource()
        Dim oManager As New LoginManager(m_sXmlPath)
        Dim oVisible As New List(Of Boolean)
        Dim sDatasource As String = Nothing

        ' The third step reads the data source box before clicking Connect. This shows that the
        ' chosen file was already placed there.
        Assert.True(Drive(Function() oManager.Login(),
                          Browse(oVisible), ChooseFile(m_sAccessFile),
                          Sub(oForm)
                              sDatasource = Find(Of Control)(oForm, "xcboDatasource").Text
                              Find(Of Button)(oForm, "xbtnConnect").PerformClick()
                          End Sub))

        Assert.Equal(New Boolean() {False, False, True}, oVisible)
        Assert.Equal(m_sAccessFile, sDatasource)
        Assert.Contains("Data Source=" & m_sAccessFile & ";", oManager.Connection.ConnectionString)
    End Sub

    <Fact>
    Public Sub ConnectionsAreFoundDeletedAndDisposedByID()
        Dim oManager As New LoginManager(m_sXmlPath)
        Dim oDisposed As New List(Of String)
        For Each sID As String In New String() {"A", "B", "C"}
            Dim sName As String = sID
            ' sName gives each Disposed handler its own copy of the ID, so oDisposed records which
            ' connection was disposed.
            Dim oConnection As New System.Data.OleDb.OleDbConnection()
            AddHandler oConnection.Disposed, Sub() oDisposed.Add(sName)
            oManager.Connection(sID) = oConnection
        Next
        Assert.Equal(3, oManager.Connections.Count)
        Assert.Null(oManager.Connection("Z"))
        ' The no-argument Connection property returns one of the stored connections.
        Assert.True(oManager.Connections.ContainsValue(oManager.Connection))

        ' An unknown ID disposes nothing. "A" is both disposed and removed.
        oManager.DeleteConnection("Z")
        oManager.DeleteConnection("A")
        Assert.Equal(New String() {"A"}, oDisposed)
        Assert.Null(oManager.Connection("A"))

        ' The no-argument call removes and disposes a second connection, leaving one.
        oManager.DeleteConnection()
        Assert.Equal(1, oManager.Connections.Count)
        Assert.Equal(2, oDisposed.Count)

        ' Dispose disposes the remaining connection but leaves it in Connections, so the count
        ' stays 1.
        oManager.Dispose()
        Assert.Equal(3, oDisposed.Count)
        Assert.Equal(1, oManager.Connections.Count)
    End Sub

    ''' <summary>The Max setters trim the lists; the list setters are ignored while readonly.</summary>
    <Fact>
    Public Sub MaxSettersTrimAndReadonlySettersIgnore()
        Dim oManager As New LoginManager(m_sXmlPath)
        oManager.AvailableUsers = New String() {"1", "2", "3", "4", "5"}
        oManager.AvailableDatasources = New String() {"a", "b", "c", "d"}
        oManager.MaxUsers = 3
        oManager.MaxDatasources = 2
        Assert.Equal(New String() {"1", "2", "3"}, oManager.AvailableUsers)
        Assert.Equal(New String() {"a", "b"}, oManager.AvailableDatasources)
        ' MaxUsers 0 empties the user list.
        oManager.MaxUsers = 0
        Assert.Empty(oManager.AvailableUsers)

        oManager.ReadonlyUsers = True
        oManager.ReadonlyDatasources = True
        ' Both lists are readonly now, so these assignments change nothing.
        oManager.AvailableUsers = New String() {"z"}
        oManager.AvailableDatasources = New String() {"z"}
        Assert.Empty(oManager.AvailableUsers)
        Assert.Equal(New String() {"a", "b"}, oManager.AvailableDatasources)
    End Sub

End Class
