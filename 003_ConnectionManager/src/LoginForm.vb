' Modal login dialog that lets the user pick a database type, data source and user, type a
' password, and open an OLE DB connection for the ConnectionManager assigned to Manager. On Load
' it fills its combo boxes from the manager's lists and selections. The connect button builds a
' connection string from the template for the chosen database type and opens it. Only after Open
' succeeds does it write the connection and the chosen values back to the manager and rotate any
' new user or data source into its lists. The form's DialogResult, Yes or No, ends the dialog and
' tells the caller whether the login worked.
Imports System.Data.OleDb
Namespace ConnectionManager
Friend Class LoginForm
    Inherits System.Windows.Forms.Form
#Region " Declarations "
    ''' <summary>
    ''' Must be set before the form loads; every list and selection the form shows or changes goes
    ''' through it.
    ''' </summary>
    Private m_oManager As ConnectionManager

    '' () Constansok
    Private Const cst_ACCESS_CONNECTION_STRING As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=<DATASOURCE>;Persist Security Info=False;Jet OLEDB:Database Password=<PASSWORD>"
    Private Const cst_ORACLE_CONNECTION_STRING As String = "Provider=MSDAORA.1;Data Source=<DATASOURCE>;User ID=<USER>;Password=<PASSWORD>;Persist Security Info=False"
    Private Const cst_SQLSERVER_CONNECTION_STRING As String = "Provider=SQLOLEDB.1;Data Source=<DATASOURCE>;User ID=<USER>;Password=<PASSWORD>;Persist Security Info=False"
#End Region '' Delarations

#Region " Windows Form Designer generated code "
    '' () Methods
    Public Sub New()
        MyBase.New()

        'Required for Windows Form Designer support
        InitializeComponent()

    End Sub

#End Region


    '' () Properties
    Public Property Manager() As ConnectionManager
        Get
            Return Me.m_oManager
        End Get
        Set(ByVal Value As ConnectionManager)
            Me.m_oManager = Value
        End Set
    End Property

    '' () Event handlers
    Private Sub LoginForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PrepareLogon()
    End Sub

    Public Sub PrepareLogon()
        xcboDatabase.Items.Clear()
        xcboUser.Items.Clear()
        xcboDatasource.Items.Clear()
        ' A Nothing list leaves its box empty and its selection unset, so the user types the value
        ' instead.
        If Manager.AvailableDatabases Is Nothing Then

        Else
            xcboDatabase.Items.AddRange(Manager.AvailableDatabases)
            xcboDatabase.Text = Manager.SelectedDatabase
        End If

        ' Called explicitly so the browse button matches the database text just set, whether or
        ' not setting Text raised SelectedIndexChanged.
        SetAccessButtonVisibility()
        If Manager.AvailableUsers Is Nothing Then

        Else
            xcboUser.Items.AddRange(Manager.AvailableUsers)
            xcboUser.Text = Manager.SelectedUser
        End If

        If Manager.AvailableDatasources Is Nothing Then

        Else
            xcboDatasource.Items.AddRange(Manager.AvailableDatasources)
            xcboDatasource.Text = Manager.SelectedDatasource
        End If
    End Sub
#Region "Setter and getter"
    ''' <summary>
    ''' When the typed user is not in the list, drops the first entry and appends the new name,
    ''' keeping the length: {a, b, c} with d typed becomes {b, c, d}. It works on the manager's own
    ''' array, so the change shows through Manager and in any later WriteXml.
    ''' </summary>
    Private Sub SetUsers()
        Dim mstrsAvailableUsers As String()
        If Manager.AvailableUsers Is Nothing Then

        Else
            If Array.IndexOf(Manager.AvailableUsers, xcboUser.Text) = -1 Then

                mstrsAvailableUsers = Manager.AvailableUsers
                Array.Copy(mstrsAvailableUsers, 1, mstrsAvailableUsers, 0, mstrsAvailableUsers.Length - 1)
                mstrsAvailableUsers(mstrsAvailableUsers.Length - 1) = xcboUser.Text
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rotation for data sources, so a newly browsed Access file path replaces the oldest
    ''' entry.
    ''' </summary>
    Private Sub SetDatasources()
        Dim mstrsAvailableDatasources As String()
        If Manager.AvailableDatasources Is Nothing Then

        Else
            If Array.IndexOf(Manager.AvailableDatasources, xcboDatasource.Text) = -1 Then

                mstrsAvailableDatasources = Manager.AvailableDatasources
                Array.Copy(mstrsAvailableDatasources, 1, mstrsAvailableDatasources, 0, mstrsAvailableDatasources.Length - 1)
                mstrsAvailableDatasources(mstrsAvailableDatasources.Length - 1) = xcboDatasource.Text
            End If
        End If
    End Sub
#End Region '' Setter and getter

#Region "Database functions"
    ''' <summary>
    ''' The database text must be one of the four names below, each mapped to its OLE DB provider
    ''' string; any other name fails the attempt.
    ''' </summary>
    Private Function ConnectToDatabase() As Boolean
        Dim moOleCon As New OleDbConnection()
        Dim mstrConString As String = Nothing
        ' A name with no case leaves mstrConString Nothing, so the first Replace throws inside the
        ' Try and the attempt returns False.
        Select Case xcboDatabase.Text
            Case "Oracle"
                mstrConString = cst_ORACLE_CONNECTION_STRING
            Case "Access"
                mstrConString = cst_ACCESS_CONNECTION_STRING
            Case "SQL Server", "MS SQL"
                mstrConString = cst_SQLSERVER_CONNECTION_STRING
        End Select

        Try
            mstrConString = mstrConString.Replace("<DATASOURCE>", xcboDatasource.Text)
            mstrConString = mstrConString.Replace("<USER>", xcboUser.Text)
            mstrConString = mstrConString.Replace("<PASSWORD>", xtxtPassword.Text)

            moOleCon.ConnectionString = mstrConString
            ' The manager is updated only after Open succeeds, so a failed attempt leaves its
            ' connection and selections untouched.
            moOleCon.Open()

            Manager.Connection = moOleCon
            Manager.SelectedDatasource = xcboDatasource.Text
            Manager.SelectedUser = xcboUser.Text
            Manager.SelectedDatabase = xcboDatabase.Text
            ' Runs after the selections are stored; a new name goes to the end of its list.
            SetUsers()
            SetDatasources()
            Return True
        Catch
            ' The failed connection is released here; the manager never receives it.
            moOleCon.Dispose()
            Return False
        End Try
    End Function
#End Region '' Database functions

#Region "GUI functions"

    Private Sub SetAccessButtonVisibility()
        Me.xbtnAccess.Visible = (Me.xcboDatabase.Text = "Access")
    End Sub

#End Region '' GUI functions

#Region " User code "
    Private Sub xbtnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xbtnConnect.Click
        ' Assigning DialogResult on a modal form closes it, so each ShowDialog call allows one
        ' connect attempt.
        Me.DialogResult = IIf(ConnectToDatabase(), Windows.Forms.DialogResult.Yes, Windows.Forms.DialogResult.No)
    End Sub
    Private Sub xcboDatabase_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xcboDatabase.SelectedIndexChanged
        SetAccessButtonVisibility()
    End Sub

    Private Sub xbtnAccess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xbtnAccess.Click
        Dim moFileDialog As New OpenFileDialog()
        With moFileDialog
            .Filter = "Acces Fájlok (*.mdb)|*.mdb|All Files (*.*)|*.*"
            .InitialDirectory = System.Windows.Forms.Application.StartupPath
            .FilterIndex = 0
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The chosen file path becomes the Data Source substituted into the Access
                ' template.
                Me.xcboDatasource.Text = .FileName
            End If
            .Dispose()
        End With
    End Sub
#End Region '' User code

End Class
End Namespace
