' Holds the login settings (lists of data sources, users and databases, the current selections,
' list limits, a retry count and flags) together with a table of OleDb connections keyed by an ID
' string. The constructors set an absolute XML path and can load the settings through LoginXML.
' Every Login overload ends in pLogin, which shows a LoginForm tied to this manager and to one
' connection ID. On a Yes result it can write the settings back to the file. Stored connections
' are disposed by DeleteConnection and by Dispose, so their lifetime ends with this manager.
Imports System.Data.OleDb
Imports System.IO

Public Class LoginManager
    Implements IDisposable

#Region "  Member(s)...  "
#Region "  Constant(s)...  "

    ''' <summary>
    ''' The angle-bracket tokens are placeholders.
    ''' </summary>
    Friend Const cst_ACCESS_CONNECTION_STRING As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=<DATASOURCE>;Persist Security Info=False;" & _
                                                          "Jet OLEDB:Database Password=<PASSWORD>"

    Friend Const cst_ORACLE_CONNECTION_STRING As String = "Provider=MSDAORA.1;Data Source=<DATASOURCE>;User ID=<USER>;Password=<PASSWORD>;Persist Security Info=False"

    Friend Const cst_SQLSERVER_CONNECTION_STRING As String = "Provider=SQLOLEDB.1;Data Source=<DATASOURCE>;User ID=<USER>;Password=<PASSWORD>;Persist Security Info=False"

#End Region
#Region "  Variable(s)...  "

    ''' <summary>
    ''' Friend so that LoginXML.ReadXML can assign the loaded list directly, which gets past the
    ''' ReadonlyUsers check in the AvailableUsers setter.
    ''' </summary>
    Friend m_ssAvailableUsers() As String
    Friend m_ssAvailableDatasources() As String
    Private m_sSelectedDatasource As String = ""
    Private m_sSelectedUser As String = ""
    ''' <summary>
    ''' The default matches the first entry of m_ssAvailableDatabases, so a manager built without a
    ''' file still has a valid selection.
    ''' </summary>
    Private m_sSelectedDatabase As String = "Access"
    Private m_sXmlPath As String
    Private m_ssAvailableDatabases() As String = {"Access", "Oracle", "MS SQL"}
    ''' <summary>
    ''' Applied only when MaxUsers or MaxDatasources is set: those setters cut the current list down
    ''' to this size.
    ''' </summary>
    Private m_nMaxUsers As Integer = 5
    Private m_nMaxDatasources As Integer = 3
    Private m_nRetry As Integer = 3
    Private m_bWriteXmlAfterLogin As Boolean = True
    Private m_bReadonlyDatasources As Boolean = False
    Private m_bReadonlyUsers As Boolean = False
    ''' <summary>
    ''' Keys are connection IDs; the Login overloads that take no ID use "DEFAULT".
    ''' </summary>
    Private mhtConnections As New Hashtable

#End Region

#End Region

#Region "  Constructor(s)...  "

    ''' <summary>
    ''' Resolves "Login.xml" against the process's current directory and loads it at once; a missing
    ''' file leaves the defaults in place.
    ''' </summary>
    Sub New()
        MyBase.New()
        m_sXmlPath = XmlFullPath("Login.xml")
        ReadXml()
    End Sub

    ''' <summary>
    ''' The parameter shadows the ReadXml method, so the call must be qualified with Me to reach the
    ''' method instead of the Boolean.
    ''' </summary>
    Sub New(ByVal ReadXml As Boolean)
        MyBase.New()
        m_sXmlPath = XmlFullPath("Login.xml")
        If ReadXml Then Call Me.ReadXml()
    End Sub

    ''' <summary>
    ''' Going through the XmlPath property turns a relative path into an absolute one before the
    ''' file is read.
    ''' </summary>
    Sub New(ByVal XmlPath As String)
        MyBase.New()
        Me.XmlPath = XmlPath
        ReadXml()
    End Sub

    ''' <summary>
    ''' The Readonly flags still hold their False defaults here, so both list assignments always
    ''' take effect. XmlPath is left unset, so set it before calling ReadXml or WriteXml.
    ''' </summary>
    Sub New(ByVal AvailableDatasources() As String, ByVal AvailableUsers() As String, ByVal AvailableDatabases() As String, ByVal SelectedDatasource As String, _
            ByVal SelectedUser As String, ByVal SelectedDatabase As String, ByVal Retry As Integer)
        MyBase.New()
        Me.AvailableDatasources = AvailableDatasources
        Me.AvailableUsers = AvailableUsers
        Me.AvailableDatabases = AvailableDatabases
        Me.SelectedDatasource = SelectedDatasource
        Me.SelectedUser = SelectedUser
        Me.SelectedDatabase = SelectedDatabase
        Me.Retry = Retry
    End Sub

#End Region

#Region "  Shared Function(s)...  "

    ''' <summary>
    ''' FileInfo.FullName anchors a relative path to the current directory at the moment of the
    ''' call, which fixes the file location even if the directory changes later.
    ''' </summary>
    Friend Shared Function XmlFullPath(ByVal Path As String) As String

        Dim oFileInfo As New FileInfo(Path)
        Return oFileInfo.FullName

    End Function

#End Region

#Region "  Private Function(s)...  "

    ''' <summary>
    ''' Shows the form modally and treats only DialogResult.Yes as success. Cancel, No or closing
    ''' the window return False and write nothing.
    ''' </summary>
    Private Function pLogin(ByVal ConnectionID As String) As Boolean
        Dim oLoginForm As LoginForm = New LoginForm
        Dim oResult As DialogResult

        oLoginForm.Manager = Me
        oLoginForm.ConnectionID = ConnectionID

        oResult = oLoginForm.ShowDialog()
        oLoginForm.Dispose()
        ' The settings file is written only after a successful login, and only when
        ' WriteXmlAfterLogin is True.
        If oResult = DialogResult.Yes And Me.WriteXmlAfterLogin Then Me.WriteXml()
        Return (oResult = DialogResult.Yes)

    End Function

#End Region

#Region "  Properties...  "

    ''' <summary>
    ''' Returns whichever entry the Hashtable enumerates first, which is not necessarily the first
    ''' one added. With exactly one stored connection, that one is returned.
    ''' </summary>
    Public Overloads ReadOnly Property Connection() As OleDb.OleDbConnection
        Get
            If mhtConnections.Count > 0 Then
                Dim dictEnumerator As IDictionaryEnumerator = mhtConnections.GetEnumerator
                dictEnumerator.MoveNext()
                Return CType(dictEnumerator.Value, OleDbConnection)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for an unknown ID rather than throwing.
    ''' </summary>
    Public Overloads Property Connection(ByVal ConnectionID As String) As OleDb.OleDbConnection
        Get
            If mhtConnections.ContainsKey(ConnectionID) Then
                Return CType(mhtConnections.Item(ConnectionID), OleDbConnection)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As OleDb.OleDbConnection)
            ' Replacing an ID drops the old connection from the table without disposing it, so the
            ' caller keeps ownership of the replaced object.
            If mhtConnections.ContainsKey(ConnectionID) Then
                mhtConnections.Remove(ConnectionID)
            End If
            mhtConnections.Add(ConnectionID, Value)
        End Set
    End Property

    ''' <summary>
    ''' Exposes the live table itself, so changes made by callers also change what DeleteConnection
    ''' and Dispose act on.
    ''' </summary>
    Public ReadOnly Property Connections() As Hashtable
        Get
            Return mhtConnections
        End Get
    End Property

    Public Property XmlPath() As String
        Get
            Return m_sXmlPath
        End Get
        Set(ByVal Value As String)
            m_sXmlPath = XmlFullPath(Value)
        End Set
    End Property

    Public Property AvailableDatasources() As String()
        Get
            Return m_ssAvailableDatasources
        End Get
        Set(ByVal Value() As String)
            ' While ReadonlyDatasources is True the assignment is silently ignored; LoginXML
            ' avoids this by writing the field directly.
            If Not Me.ReadonlyDatasources Then m_ssAvailableDatasources = Value
        End Set
    End Property

    Public Property AvailableUsers() As String()
        Get
            Return m_ssAvailableUsers
        End Get
        Set(ByVal Value() As String)
            If Not Me.ReadonlyUsers Then m_ssAvailableUsers = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no read-only guard, unlike the data source and user lists.
    ''' </summary>
    Public Property AvailableDatabases() As String()
        Get
            Return m_ssAvailableDatabases
        End Get
        Set(ByVal Value() As String)
            m_ssAvailableDatabases = Value
        End Set
    End Property

    Public Property SelectedDatabase() As String
        Get
            Return m_sSelectedDatabase
        End Get
        Set(ByVal Value As String)
            m_sSelectedDatabase = Value
        End Set
    End Property

    Public Property SelectedUser() As String
        Get
            Return m_sSelectedUser
        End Get
        Set(ByVal Value As String)
            m_sSelectedUser = Value
        End Set
    End Property

    Public Property SelectedDatasource() As String
        Get
            Return m_sSelectedDatasource
        End Get
        Set(ByVal Value As String)
            m_sSelectedDatasource = Value
        End Set
    End Property

    ''' <summary>
    ''' Lowering the limit truncates the current list in place. For example, 7 users with MaxUsers =
    ''' 5 keep indices 0 to 4 and lose the last two, and 0 leaves an empty array. This applies
    ''' whatever ReadonlyUsers says.
    ''' </summary>
    Public Property MaxUsers() As Integer
        Get
            Return m_nMaxUsers
        End Get
        Set(ByVal Value As Integer)
            m_nMaxUsers = Value
            If m_ssAvailableUsers IsNot Nothing Then
                If m_ssAvailableUsers.Length > m_nMaxUsers Then
                    ReDim Preserve m_ssAvailableUsers(m_nMaxUsers - 1)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Truncates the data source list the same way MaxUsers does, keeping the first MaxDatasources
    ''' entries.
    ''' </summary>
    Public Property MaxDatasources() As Integer
        Get
            Return m_nMaxDatasources
        End Get
        Set(ByVal Value As Integer)
            m_nMaxDatasources = Value
            If Not m_ssAvailableDatasources Is Nothing Then
                If m_ssAvailableDatasources.Length > m_nMaxDatasources Then
                    ReDim Preserve m_ssAvailableDatasources(m_nMaxDatasources - 1)
                End If
            End If
        End Set
    End Property

    Public Property Retry() As Integer
        Get
            Return m_nRetry
        End Get
        Set(ByVal Value As Integer)
            m_nRetry = Value
        End Set
    End Property

    Public Property WriteXmlAfterLogin() As Boolean
        Get
            Return m_bWriteXmlAfterLogin
        End Get
        Set(ByVal Value As Boolean)
            m_bWriteXmlAfterLogin = Value
        End Set
    End Property

    Public Property ReadonlyDatasources() As Boolean
        Get
            Return m_bReadonlyDatasources
        End Get
        Set(ByVal Value As Boolean)
            m_bReadonlyDatasources = Value
        End Set
    End Property

    Public Property ReadonlyUsers() As Boolean
        Get
            Return m_bReadonlyUsers
        End Get
        Set(ByVal Value As Boolean)
            m_bReadonlyUsers = Value
        End Set
    End Property

#End Region
#Region "  Function(s)...  "

    Public Overloads Function Login() As Boolean

        Return pLogin("DEFAULT")


    End Function

    Public Overloads Function Login(ByVal ConnectionID As String) As Boolean

        Return pLogin(ConnectionID)

    End Function

    ''' <summary>
    ''' The new retry count stays on the manager after this call, and a successful login can also
    ''' write it to the file.
    ''' </summary>
    Public Overloads Function Login(ByVal Retry As Integer) As Boolean

        Me.Retry = Retry
        Return pLogin("DEFAULT")

    End Function

    ''' <summary>
    ''' Both values persist on the manager. Passing False skips writing the file even after a
    ''' successful login.
    ''' </summary>
    Public Overloads Function Login(ByVal WriteXmlAfterLogin As Boolean, ByVal Retry As Integer, ByVal ConnectionID As String) As Boolean

        Me.Retry = Retry
        Me.WriteXmlAfterLogin = WriteXmlAfterLogin
        Return pLogin(ConnectionID)

    End Function

    ''' <summary>
    ''' Returns False when the file does not exist. Parse errors in the attribute values come out as
    ''' exceptions.
    ''' </summary>
    Public Function ReadXml() As Boolean

        Dim oLoginXML As New LoginXML(Me)
        Return oLoginXML.ReadXML()

    End Function

    ''' <summary>
    ''' Overwrites the file at XmlPath with the current settings.
    ''' </summary>
    Public Function WriteXml() As Boolean

        Dim oLoginXML As New LoginXML(Me)
        Return oLoginXML.WriteXML()

    End Function

    ''' <summary>
    ''' Removes and disposes the entry that the parameterless Connection property would return. An
    ''' empty table is a no-op.
    ''' </summary>
    Public Overloads Sub DeleteConnection()

        Dim oConn As OleDbConnection
        Dim dictEnumerator As IDictionaryEnumerator = mhtConnections.GetEnumerator

        If mhtConnections.Count > 0 Then
            dictEnumerator.MoveNext()
            oConn = dictEnumerator.Value
            ' Key and Value are read before Remove, and the enumerator is not advanced afterwards,
            ' so changing the table here does not disturb it.
            mhtConnections.Remove(dictEnumerator.Key)
            oConn.Dispose()
            oConn = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Going through the Connection getter makes an unknown ID, or an ID stored with Nothing, exit
    ''' without changing the table.
    ''' </summary>
    Public Overloads Sub DeleteConnection(ByVal ConnectionID As String)

        Dim oConn As OleDbConnection


        oConn = Me.Connection(ConnectionID)
        If oConn Is Nothing Then Exit Sub

        mhtConnections.Remove(ConnectionID)
        oConn.Dispose()
        oConn = Nothing

    End Sub

#End Region
#Region "  Dispose...  "

    ''' <summary>
    ''' Set on the first Dispose so that later calls return at once instead of disposing the
    ''' connections again.
    ''' </summary>
    Private mDisposed As Boolean

    Overloads Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)

        ' Take yourself off the Finalization queue 
        ' to prevent finalization code for this object
        ' from executing a second time.
        System.GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Each stored connection is disposed but left in the table, so Connection still hands back the
    ''' disposed objects afterwards.
    ''' </summary>
    Overloads Protected Sub Dispose(ByVal Disposing As Boolean)

        ' Exit immediately if the object is already been disposed.
        If Me.mDisposed Then Return
        ' Clean up any managed resources.
        If Disposing Then
            Dim oConn As OleDbConnection
            Dim dictEnumerator As IDictionaryEnumerator

            dictEnumerator = mhtConnections.GetEnumerator
            ' Dispose managed resources.
            While dictEnumerator.MoveNext()
                oConn = dictEnumerator.Value
                oConn.Dispose()
            End While
        End If

        Me.mDisposed = True

    End Sub

#End Region
End Class
