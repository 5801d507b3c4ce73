Imports Login

Module mApplication

    Dim mLoginManager As LoginManager   'Login interface, can be instantiatet at any form

    'The main method, the application starts here
    Public Sub Main()

        'Initalization of this application, done before the Login Manager take the initalization routine
        If Not (AppInit()) Then AppTermin()

        '***************************************************************************************************
        '*  TEST THE LOGIN MODULE
        '***************************************************************************************************

        'Make an example try to use a Connection Object with the created Login Manager

        Dim con1 As OleDb.OleDbConnection = mLoginManager.Connection("CON1")
        Dim con2 As OleDb.OleDbConnection = mLoginManager.Connection("CON2")

        ' Connection may return Nothing, so ConnectionString is only read after this check.
        If Not con1 Is Nothing Then
            MsgBox("CON1:" & vbNewLine & con1.ConnectionString)
        Else
            MsgBox("CON1:" & vbNewLine & "Connection does not exists")
        End If

        If Not con2 Is Nothing Then
            MsgBox("CON2:" & vbNewLine & con2.ConnectionString)
        Else
            MsgBox("CON2:" & vbNewLine & "Connection does not exists")
        End If

        'Delete a stored connection
        mLoginManager.DeleteConnection("CON2")

        'Read again to refresh
        con1 = mLoginManager.Connection("CON1")
        ' Both names are read again so the second reports show the manager's state after
        ' DeleteConnection, not the objects fetched before it.
        con2 = mLoginManager.Connection("CON2")

        If Not con1 Is Nothing Then
            MsgBox("CON1:" & vbNewLine & con1.ConnectionString)
        Else
            MsgBox("CON1:" & vbNewLine & "Connection does not exists")
        End If

        If Not con2 Is Nothing Then
            MsgBox("CON2:" & vbNewLine & con2.ConnectionString)
        Else
            MsgBox("CON2:" & vbNewLine & "Connection does not exists")
        End If

        'Termination of this application
        AppTermin()

    End Sub

    Private Function AppInit(Optional ByVal ExtraData As String = "NORMAL") As Boolean

        'Instantiating a login manager object
        mLoginManager = New LoginManager

        'Login with both connections, already used with login properties
        If mLoginManager.Login("CON1") Then
            MsgBox("Success", MsgBoxStyle.Exclamation)
        Else
            MsgBox("Unsuccess", MsgBoxStyle.Critical)
        End If

        If mLoginManager.Login("CON2") Then
            MsgBox("Success", MsgBoxStyle.Exclamation)
        Else
            MsgBox("Unsuccess", MsgBoxStyle.Critical)
        End If

        ' Every path returns True, so a failed login is only reported by the message box and the
        ' test still goes on to read the connections.
        Return True

    End Function

    Public Sub AppTermin()
        ' Needs AppInit to have run first, because mLoginManager stays Nothing until then.
        mLoginManager.Dispose()
        Application.Exit()
    End Sub

End Module
