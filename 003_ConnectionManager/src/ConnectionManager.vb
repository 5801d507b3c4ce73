' Holds one login session's connection settings and, through a modal login dialog, opens an OLE DB
' connection from them. ConnectionManager is a thin public front: every public property reads or
' writes the same field of one ConnectionData instance, which both the login form and LoginXML
' reach through the manager. A Login call shows the form, which fills its lists from the manager,
' opens the connection and writes the chosen values and the connection back. ReadXml and WriteXml
' load or save the lists and selections through LoginXML. Only the parameterless Login reads the
' XML file first, and only when the file exists.
Namespace ConnectionManager
Public Class ConnectionManager
    Implements IDisposable

    '' () Declarations
    Private m_oConnectionData As ConnectionData
    ''' <summary>
    ''' Set by the first Dispose call, so later calls return at once.
    ''' </summary>
    Private mDisposed As Boolean

    '' () Métódódk
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Passes True to mark an explicit call, then SuppressFinalize tells the garbage collector
        ' not to run a finalizer for this object.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Sub Dispose(ByVal Disposing As Boolean)
        If mDisposed Then Exit Sub
        If Disposing Then
        End If
        mDisposed = True
    End Sub
    Public Sub New()
        MyBase.New() '' () Az alaposztály konstruktorának hívása, '' () És egyéb inicializációs lépések
        ' Every constructor creates its own ConnectionData, so the defaults on its fields (Access
        ' as database, Login.XML as path, a ten-user cap) apply unless overwritten.
        m_oConnectionData = New ConnectionData
    End Sub
    Public Sub New(ByVal XmlPath As String)
        m_oConnectionData = New ConnectionData
        ' Only the file location changes; the lists and selections keep their defaults until
        ' ReadXml or the parameterless Login loads the file.
        m_oConnectionData.XmlPath = XmlPath
    End Sub
    Public Sub New(ByVal AvailableDatasources() As String, ByVal AvailableUsers() As String, ByVal AvailableDatabases() As String, ByVal SelectedDatasource As String, ByVal SelectedUser As String, ByVal SelectedDatabase As String)
        m_oConnectionData = New ConnectionData
        ' The arrays are stored by reference, as the setters only assign them, so the login form's
        ' in-place list rotation is visible through the arrays the caller passed in.
        m_oConnectionData.AvailableDatasources = AvailableDatasources
        m_oConnectionData.AvailableUsers = AvailableUsers
        m_oConnectionData.AvailableDatabases = AvailableDatabases
        m_oConnectionData.SelectedDatasource = SelectedDatasource
        m_oConnectionData.SelectedUser = SelectedUser
        m_oConnectionData.SelectedDatabase = SelectedDatabase
    End Sub
    ''' <summary>
    ''' Friend, so LoginXML can reach settings that have no public property, such as MaxUsers when
    ''' it caps the written user list.
    ''' </summary>
    Friend Property ConnectionData() As ConnectionData
        Get
            Return Me.m_oConnectionData
        End Get
        Set(ByVal Value As ConnectionData)
            Me.m_oConnectionData = Value
        End Set
    End Property
    Public Property Connection() As System.Data.OleDb.OleDbConnection
        Get
            ' Holds Nothing until a successful login, when the form stores the connection it
            ' opened here.
            Return Me.m_oConnectionData.Connection
        End Get
        Set(ByVal Value As System.Data.OleDb.OleDbConnection)
            Me.m_oConnectionData.Connection = Value
        End Set
    End Property
    ''' <summary>
    ''' A relative path such as the default Login.XML is resolved against the process's current
    ''' directory when the file is checked, read or written.
    ''' </summary>
    Public Property XmlPath() As String
        Get
            Return Me.m_oConnectionData.XmlPath
        End Get
        Set(ByVal Value As String)
            Me.m_oConnectionData.XmlPath = Value
        End Set
    End Property
    Public Property AvailableDatasources() As String()
        Get
            Return Me.m_oConnectionData.AvailableDatasources
        End Get
        Set(ByVal Value As String())
            Me.m_oConnectionData.AvailableDatasources = Value
        End Set
    End Property

    Public Property AvailableUsers() As String()
        Get
            Return Me.m_oConnectionData.AvailableUsers
        End Get
        Set(ByVal Value As String())
            Me.m_oConnectionData.AvailableUsers = Value
        End Set
    End Property

    Public Property AvailableDatabases() As String()
        Get
            Return Me.m_oConnectionData.AvailableDatabases
        End Get
        Set(ByVal Value As String())
            Me.m_oConnectionData.AvailableDatabases = Value
        End Set
    End Property

    Public Property SelectedUser() As String
        Get
            Return Me.m_oConnectionData.SelectedUser
        End Get
        Set(ByVal Value As String)
            Me.m_oConnectionData.SelectedUser = Value
        End Set
    End Property

    Public Property SelectedDatabase() As String
        Get
            Return Me.m_oConnectionData.SelectedDatabase
        End Get
        Set(ByVal Value As String)
            Me.m_oConnectionData.SelectedDatabase = Value
        End Set
    End Property

    Public Property SelectedDatasource() As String
        Get
            Return Me.m_oConnectionData.SelectedDatasource
        End Get
        Set(ByVal Value As String)
            Me.m_oConnectionData.SelectedDatasource = Value
        End Set
    End Property

    ''' <summary>
    ''' The file is read before the form is created, so PrepareLogon, run on the form's Load, fills
    ''' the combo boxes from the loaded lists. A missing file is skipped and the current values are
    ''' shown instead.
    ''' </summary>
    Public Function Login() As Boolean
        Dim ofiXml As System.IO.FileInfo
        Dim moLoginForm As LoginForm
        Dim mResult As DialogResult
        ofiXml = New System.IO.FileInfo(m_oConnectionData.XmlPath)
        If ofiXml.Exists Then
            ReadXml()
        End If
        moLoginForm = New LoginForm()
        ' The form reads and writes settings only through this reference, so it must be set before
        ' ShowDialog raises Load.
        moLoginForm.Manager = Me
        mResult = moLoginForm.ShowDialog()
        moLoginForm.Dispose()
        ' The connect button sets Yes on success and No on failure, and either one closes the
        ' dialog. Closing it any other way also gives something other than Yes, so one attempt
        ' decides the result.
        Return mResult = DialogResult.Yes
    End Function
    ''' <summary>
    ''' Shows the dialog without reading the XML file first, and saves the settings only when the
    ''' login succeeded and the caller asked for it.
    ''' </summary>
    Public Function Login(ByVal WriteXmlAfterLogin As Boolean) As Boolean
        Dim moLoginForm As New LoginForm()
        Dim mResult As DialogResult
        moLoginForm.Manager = Me
        mResult = moLoginForm.ShowDialog()
        moLoginForm.Dispose()
        ' Saving after success stores the new selections and any name the form rotated into the
        ' user and datasource lists.
        If mResult = DialogResult.Yes And WriteXmlAfterLogin Then
            WriteXml()
        End If
        Return mResult = DialogResult.Yes
    End Function
    ''' <summary>
    ''' Shows the dialog once, without reading or writing the XML file, and reports whether the
    ''' connection opened.
    ''' </summary>
    Public Function Login(ByVal Retry As Integer) As Boolean
        Dim moLoginForm As New LoginForm()
        Dim mResult As DialogResult
        moLoginForm.Manager = Me
        mResult = moLoginForm.ShowDialog()
        moLoginForm.Dispose()
        Return mResult = DialogResult.Yes
    End Function
    ''' <summary>
    ''' Same as the Boolean overload: one dialog, then a save only on success.
    ''' </summary>
    Public Function Login(ByVal WriteXmlAfterLogin As Boolean, ByVal Retry As Integer) As Boolean
        Dim moLoginForm As New LoginForm()
        Dim mResult As DialogResult
        moLoginForm.Manager = Me
        mResult = moLoginForm.ShowDialog()
        moLoginForm.Dispose()
        If mResult = DialogResult.Yes And WriteXmlAfterLogin Then
            WriteXml()
        End If
        Return mResult = DialogResult.Yes
    End Function
    Public Function ReadXml() As Boolean
        ' A fresh LoginXML per call replaces all three lists on this manager, so a section with no
        ' entries in the file leaves that list Nothing.
        Dim moLoginXML As New LoginXML(Me)
        Return moLoginXML.ReadXML()
    End Function
    Public Function WriteXml() As Boolean
        Dim moLoginXML As New LoginXML(Me)
        Return moLoginXML.WriteXML()
    End Function
    Public Function WriteXml(ByVal MaxUsers As Integer) As Boolean
        ' Stored before writing, so the cap also applies to later WriteXml calls on this manager.
        ' Example: with 15 users and MaxUsers 5, only the first five are written.
        m_oConnectionData.MaxUsers = MaxUsers
        Dim moLoginXML As New LoginXML(Me)
        Return moLoginXML.WriteXML()
    End Function
End Class
''' <summary>
''' Privát adatokat tartalmazó osztály
''' </summary>
Friend Class ConnectionData
    ''' <summary>
    ''' Empty selections and Nothing user and datasource lists mean the form starts with those boxes
    ''' empty until a constructor, a setter or ReadXml supplies them.
    ''' </summary>
    Private mstrSelectedDatasource As String = ""
    Private mstrSelectedUser As String = ""
    Private mstrSelectedDatabase As String = "Access"
    Private mstrXmlPath As String = "Login.XML"
    ''' <summary>
    ''' Default database choices; ConnectToDatabase in the form has a case for each of these names.
    ''' </summary>
    Private mstrsAvailableDatabases() As String = {"Access", "Oracle", "MS SQL"}
    Private mstrsAvailableUsers() As String
    Private mstrsAvailableDatasources() As String
    Private mconConnection As System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' Upper bound on the number of users WriteXML saves; reading imposes no cap.
    ''' </summary>
    Private mintMaxUsers As Integer = 10
    Friend Property Connection() As System.Data.OleDb.OleDbConnection
        Get
            Return Me.mconConnection
        End Get
        Set(ByVal Value As System.Data.OleDb.OleDbConnection)
            Me.mconConnection = Value
        End Set
    End Property

    Friend Property XmlPath() As String
        Get
            Return Me.mstrXmlPath
        End Get
        Set(ByVal Value As String)
            Me.mstrXmlPath = Value
        End Set
    End Property
    Friend Property AvailableDatasources() As String()
        Get
            Return Me.mstrsAvailableDatasources
        End Get
        Set(ByVal Value As String())
            Me.mstrsAvailableDatasources = Value
        End Set
    End Property

    Friend Property AvailableUsers() As String()
        Get
            Return Me.mstrsAvailableUsers
        End Get
        Set(ByVal Value As String())
            Me.mstrsAvailableUsers = Value
        End Set
    End Property

    Friend Property AvailableDatabases() As String()
        Get
            Return Me.mstrsAvailableDatabases
        End Get
        Set(ByVal Value As String())
            Me.mstrsAvailableDatabases = Value
        End Set
    End Property

    Friend Property SelectedDatabase() As String
        Get
            Return Me.mstrSelectedDatabase
        End Get
        Set(ByVal Value As String)
            Me.mstrSelectedDatabase = Value
        End Set
    End Property

    Friend Property SelectedUser() As String
        Get
            Return Me.mstrSelectedUser
        End Get
        Set(ByVal Value As String)
            Me.mstrSelectedUser = Value
        End Set
    End Property

    Friend Property SelectedDatasource() As String
        Get
            Return Me.mstrSelectedDatasource
        End Get
        Set(ByVal Value As String)
            Me.mstrSelectedDatasource = Value
        End Set
    End Property

    Friend Property MaxUsers() As Integer
        Get
            Return Me.mintMaxUsers
        End Get
        Set(ByVal Value As Integer)
            Me.mintMaxUsers = Value
        End Set
    End Property
End Class
End Namespace
