' Runs a login dialog that opens an OLE DB connection from a user-chosen database type,
' datasource, user and password. Before the form loads, the caller must set Manager, because the
' load handler reads its lists and earlier selections straight away, and ConnectionID, which is
' the key the opened connection is stored under. Each Connect click fills the manager's
' connection-string template and tries to open it. On success it records the selections and moves
' the entries to the front of the manager's recent-user and recent-datasource lists. The dialog
' closes with Yes on success, or with No once the manager's Retry count of attempts is used up.
Option Strict On
Option Explicit On

Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb

Friend Class LoginForm
    Inherits System.Windows.Forms.Form

#Region "Privát Metódusok"
    ''' <summary>
    ''' Refills the combo boxes from the manager, skipping any list that is Nothing, and restores
    ''' the last selections as text. Then it places the first empty field at the start of the tab
    ''' order.
    ''' </summary>
    Private Sub PrepareLogon()
        xcboDatabase.Items.Clear()
        xcboUser.Items.Clear()
        xcboDatasource.Items.Clear()
        If Manager.AvailableDatabases IsNot Nothing Then
            xcboDatabase.Items.AddRange(Manager.AvailableDatabases)
            xcboDatabase.Text = m_oLoginManager.SelectedDatabase
        End If
        If Manager.AvailableUsers IsNot Nothing Then
            xcboUser.Items.AddRange(Manager.AvailableUsers)
            xcboUser.Text = m_oLoginManager.SelectedUser
        End If
        If Manager.AvailableDatasources IsNot Nothing Then
            xcboDatasource.Items.AddRange(Manager.AvailableDatasources)
            xcboDatasource.Text = m_oLoginManager.SelectedDatasource
        End If

        SetAccessButtonVisibility()
        SetFocus(True)
    End Sub

    ''' <summary>
    ''' Keeps the recent-user list in most-recent-first order without duplicates, capped at
    ''' MaxUsers. For example, with [a,b,c] and "b" typed, the list grows to [a,b,c,_], shifts to
    ''' [a,a,b,c], becomes [b,a,b,c], and closing the gap at the old "b" gives [b,a,c,c], which is
    ''' trimmed to [b,a,c].
    ''' </summary>
    Private Sub SetUsers()
        Dim ArrayLengthInt, ArrayIndexInt As Integer
        Dim aTempArray() As String
        If Not m_oLoginManager.ReadonlyUsers Then
            If m_oLoginManager.AvailableUsers Is Nothing Then
                ReDim Preserve aTempArray(0)
                aTempArray(0) = xcboUser.Text
            Else
                aTempArray = m_oLoginManager.AvailableUsers
                ArrayIndexInt = Array.IndexOf(aTempArray, xcboUser.Text)
                If ArrayIndexInt <> -1 Then
                    ArrayLengthInt = aTempArray.Length + 1
                    ReDim Preserve aTempArray(ArrayLengthInt - 1)
                    ' Array.Copy handles overlapping source and destination within one array, so
                    ' shifting every entry right by one slot is correct here.
                    Array.Copy(aTempArray, 0, aTempArray, 1, ArrayLengthInt - 1)
                    aTempArray(0) = xcboUser.Text
                    ' The old copy of the typed text now sits at ArrayIndexInt + 1, so the entries
                    ' after it are moved down one slot to overwrite it.
                    Array.Copy(aTempArray, ArrayIndexInt + 2, aTempArray, ArrayIndexInt + 1, ArrayLengthInt - ArrayIndexInt - 2)
                    ArrayLengthInt = CInt(IIf(ArrayLengthInt - 1 > m_oLoginManager.MaxUsers, m_oLoginManager.MaxUsers, ArrayLengthInt - 1))
                    ReDim Preserve aTempArray(ArrayLengthInt - 1)
                Else
                    ' For a new entry, the list grows only while it is under the cap. Otherwise
                    ' the right shift pushes the oldest entry off the end.
                    If m_oLoginManager.MaxUsers > aTempArray.Length Then
                        ArrayLengthInt = aTempArray.Length + 1
                        ReDim Preserve aTempArray(ArrayLengthInt - 1)
                    Else
                        ArrayLengthInt = aTempArray.Length
                    End If
                    Array.Copy(aTempArray, 0, aTempArray, 1, ArrayLengthInt - 1)
                    aTempArray(0) = xcboUser.Text
                    ArrayLengthInt = CInt(IIf(ArrayLengthInt > m_oLoginManager.MaxUsers, m_oLoginManager.MaxUsers, ArrayLengthInt))
                    ReDim Preserve aTempArray(ArrayLengthInt - 1)
                End If
            End If
            m_oLoginManager.AvailableUsers = aTempArray
        End If
    End Sub

    ''' <summary>
    ''' Uses the same most-recent-first, de-duplicated and capped update as SetUsers, applied to
    ''' datasources and MaxDatasources.
    ''' </summary>
    Private Sub SetDatasources()
        Dim ArrayLengthInt, ArrayIndexInt As Integer
        Dim aTempArray() As String
        If Not m_oLoginManager.ReadonlyDatasources Then
            If m_oLoginManager.AvailableDatasources Is Nothing Then
                ReDim Preserve aTempArray(0)
                aTempArray(0) = xcboDatasource.Text
            Else
                aTempArray = m_oLoginManager.AvailableDatasources
                ArrayIndexInt = Array.IndexOf(aTempArray, xcboDatasource.Text)
                If ArrayIndexInt <> -1 Then
                    ArrayLengthInt = aTempArray.Length + 1
                    ReDim Preserve aTempArray(ArrayLengthInt - 1)
                    Array.Copy(aTempArray, 0, aTempArray, 1, ArrayLengthInt - 1)
                    aTempArray(0) = xcboDatasource.Text
                    Array.Copy(aTempArray, ArrayIndexInt + 2, aTempArray, ArrayIndexInt + 1, ArrayLengthInt - ArrayIndexInt - 2)
                    ArrayLengthInt = CInt(IIf(ArrayLengthInt - 1 > m_oLoginManager.MaxDatasources, m_oLoginManager.MaxDatasources, ArrayLengthInt - 1))
                    ReDim Preserve aTempArray(ArrayLengthInt - 1)
                Else
                    If m_oLoginManager.MaxDatasources > aTempArray.Length Then
                        ArrayLengthInt = aTempArray.Length + 1
                        ReDim Preserve aTempArray(ArrayLengthInt - 1)
                    Else
                        ArrayLengthInt = aTempArray.Length
                    End If
                    Array.Copy(aTempArray, 0, aTempArray, 1, ArrayLengthInt - 1)
                    aTempArray(0) = xcboDatasource.Text
                    ArrayLengthInt = CInt(IIf(ArrayLengthInt > m_oLoginManager.MaxDatasources, m_oLoginManager.MaxDatasources, ArrayLengthInt))
                    ReDim Preserve aTempArray(ArrayLengthInt - 1)
                End If
            End If
            m_oLoginManager.AvailableDatasources = aTempArray
        End If
    End Sub

    Private Sub SetAccessButtonVisibility()
        ' Only the exact text "Access" shows the file-browse button, because only that choice
        ' takes a file path as its datasource.
        xbtnAccess.Visible = xcboDatabase.Text = "Access"
    End Sub

    ''' <summary>
    ''' Fills the manager's template for the chosen database with the typed values and opens it. On
    ''' success the connection is stored under ConnectionID and the selections and recent lists are
    ''' updated; any failure returns False and leaves the manager as it was.
    ''' </summary>
    Private Function ConnectToDatabase() As Boolean
        Dim oConnection As New OleDbConnection()
        Dim sConnectionString As String = Nothing
        ' Any other database name leaves sConnectionString as Nothing, so the first Replace call
        ' throws and the Catch returns False.
        Select Case xcboDatabase.Text
            Case "Access"
                sConnectionString = LoginManager.cst_ACCESS_CONNECTION_STRING
            Case "Oracle"
                sConnectionString = LoginManager.cst_ORACLE_CONNECTION_STRING
            Case "SQL Server", "MS SQL"
                sConnectionString = LoginManager.cst_SQLSERVER_CONNECTION_STRING
        End Select
        Try
            sConnectionString = sConnectionString.Replace("<DATASOURCE>", xcboDatasource.Text)
            sConnectionString = sConnectionString.Replace("<USER>", xcboUser.Text)
            sConnectionString = sConnectionString.Replace("<PASSWORD>", xtxtPassword.Text)
            oConnection.ConnectionString = sConnectionString
            oConnection.Open()

            ' The manager gets the connection only after Open succeeds, so a failed attempt never
            ' replaces a connection already stored under this ID.
            m_oLoginManager.Connection(m_sConnectionID) = oConnection
            m_oLoginManager.SelectedDatasource = xcboDatasource.Text
            m_oLoginManager.SelectedUser = xcboUser.Text
            m_oLoginManager.SelectedDatabase = xcboDatabase.Text
            SetUsers()
            SetDatasources()
            Return True
        Catch
            ' The Catch also covers failures in SetUsers or SetDatasources after the connection
            ' has been stored.
            oConnection.Dispose()
            Return False
        End Try
    End Function

#End Region

#Region "Privát Változók"
    ''' <summary>
    ''' Supplies the connection templates, the recent lists with their caps, the read-only flags and
    ''' the retry limit.
    ''' </summary>
    Private m_oLoginManager As LoginManager
    ''' <summary>
    ''' Key under which a successful connection is stored in the manager.
    ''' </summary>
    Private m_sConnectionID As String
#End Region

#Region "Eseménykezelők"

    Private Sub xbtnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xbtnConnect.Click
        ' The Static counter lives as long as the form instance, so it counts attempts across
        ' clicks. For example, with a manager Retry of 3, the third failed click closes the dialog
        ' with No.
        Static Retry As Integer
        Retry += 1
        Dim bIsConnected As Boolean = ConnectToDatabase()
        If bIsConnected Then
            ' Setting DialogResult closes a modally shown form and gives this value back to the
            ' caller of ShowDialog.
            DialogResult = Windows.Forms.DialogResult.Yes
        ElseIf Not bIsConnected And Retry >= m_oLoginManager.Retry Then
            DialogResult = Windows.Forms.DialogResult.No
        Else
            SetFocus(False)
        End If
    End Sub

    Private Sub xcboDatabase_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles xcboDatabase.SelectedIndexChanged
        SetAccessButtonVisibility()
    End Sub

    Private Sub xbtnAccess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xbtnAccess.Click
        With New OpenFileDialog
            ' The selected file's full path becomes the datasource text, which is substituted for
            ' the datasource placeholder in the connection string.
            .Filter = "Acces Fájlok (*.mdb)|*.mdb|All Files (*.*)|*.*"
            .InitialDirectory = Application.StartupPath
            .FilterIndex = 0
            If .ShowDialog = Windows.Forms.DialogResult.OK Then xcboDatasource.Text = .FileName
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' During load, only the tab order is rotated so that the first empty field takes index 0 and
    ''' receives initial focus. After a failed attempt, TAB keystrokes move focus into that field,
    ''' and then the normal order is restored.
    ''' </summary>
    Private Sub SetFocus(ByVal Formload As Boolean)
        If xcboDatasource.Text = "" Then
            If Not Formload Then
                While Not xcboDatasource.Focused
                    SendKeys.SendWait("{TAB}")
                End While
            Else
                SetTabIndex(0)
            End If
        ElseIf xcboUser.Text = "" Then
            If Not Formload Then
                While Not xcboUser.Focused
                    SendKeys.SendWait("{TAB}")
                End While
            Else
                SetTabIndex(5)
            End If
        ElseIf xtxtPassword.Text = "" Then
            If Not Formload Then
                ' Order 5 puts the user box first and the password box right after it. Tabbing to
                ' the user box and pressing TAB once more therefore lands on the password box.
                SetTabIndex(5)
                While Not xcboUser.Focused
                    SendKeys.SendWait("{TAB}")
                End While
                SendKeys.SendWait("{TAB}")
            Else
                SetTabIndex(4)
            End If
        End If
        If Not Formload Then SetTabIndex(0)
    End Sub

    ''' <summary>
    ''' Rotates a fixed cycle of seven controls. StartIndex 5 gives user 0, password 1, database 2,
    ''' connect 3, cancel 4, datasource 5 and access 6. StartIndex 4 puts the password box first.
    ''' </summary>
    Private Sub SetTabIndex(ByVal StartIndex As Integer)
        Me.xcboDatasource.TabIndex = StartIndex
        Me.xbtnAccess.TabIndex = (StartIndex + 1) Mod 7
        Me.xcboUser.TabIndex = (StartIndex + 2) Mod 7
        Me.xtxtPassword.TabIndex = (StartIndex + 3) Mod 7
        Me.xcboDatabase.TabIndex = (StartIndex + 4) Mod 7
        Me.xbtnConnect.TabIndex = (StartIndex + 5) Mod 7
        Me.xbtnCancel.TabIndex = (StartIndex + 6) Mod 7
    End Sub

    Private Sub LoginForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PrepareLogon()
    End Sub

#End Region

#Region "Függvények"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Has to be set before the form loads. PrepareLogon and the Connect handler both read it
    ''' without a null check.
    ''' </summary>
    Public Property Manager() As LoginManager
        Get
            Return m_oLoginManager
        End Get
        Set(ByVal Value As LoginManager)
            m_oLoginManager = Value
        End Set
    End Property

    ''' <summary>
    ''' Has to be set before Connect is clicked, because a successful login stores the connection
    ''' under this key.
    ''' </summary>
    Public Property ConnectionID() As String
        Get
            Return m_sConnectionID
        End Get
        Set(ByVal Value As String)
            m_sConnectionID = Value
        End Set
    End Property
#End Region

End Class
