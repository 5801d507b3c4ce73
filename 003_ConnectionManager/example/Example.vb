' Logs in with ConnectionManager, writes Login.XML after a successful login, and shows the
' opened connection's ConnectionString.
Module Example

    Sub Main()
        Using oManager As New ConnectionManager.ConnectionManager(New String() {"Northwind.mdb", "ORCL"}, New String() {"Admin", "scott"},
                                                                  New String() {"Access", "Oracle", "MS SQL"}, "Northwind.mdb", "Admin", "Access")
            If oManager.Login(True) Then
                MsgBox(oManager.Connection.ConnectionString)
            Else
                MsgBox("The login failed.")
            End If
        End Using
    End Sub

End Module
