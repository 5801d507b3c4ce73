Imports Login

Public Class LoginManagerTests

    Private ReadOnly m_sFolder As String = NewFolder()
    Private ReadOnly m_sAccessFile As String = Path.Combine(m_sFolder, "db.mdb")

    Private Function NewManager() As LoginManager
        Return New LoginManager(Path.Combine(m_sFolder, "Login.xml"))
    End Function

    <Fact>
    Public Sub LoginWithAnAccessFileStoresTheConnectionUnderItsID()
        Dim oManager As LoginManager = NewManager()
        Assert.True(Drive(Function() oManager.Login("CON1"), Connect(m_sAccessFile, "", "secret", "Access")))
        Assert.Contains("Data Source=" & m_sAccessFile & ";", oManager.Connection("CON1").ConnectionString)
        Assert.Contains("Database Password=secret", oManager.Connection("CON1").ConnectionString)
    End Sub

End Class
