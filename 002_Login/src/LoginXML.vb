' Saves a LoginManager's settings to an XML file and loads them back. WriteXML writes a LOGIN root
' that carries the retry and writexmlafterlogin attributes. Inside it come DATASOURCES, USERS and
' DATABASES, each with its own attributes and one child element per list entry. ReadXML streams
' the file and passes every node, and then each of its attributes, to ExtractXMLNode.
' ExtractXMLNode remembers the last element name so that text lands in the right temporary list
' and attributes reach the right manager setting. The finished lists are copied to the manager
' only after the whole file has been read.
Imports System.Xml
Imports System.IO

Friend Class LoginXML
    Private m_oLoginManager As LoginManager
    ''' <summary>
    ''' Shared across calls: attributes and text nodes use it to find out which element they belong
    ''' to.
    ''' </summary>
    Private m_sCurrentElementName As String = ""
    Private m_sTempDatasources() As String
    Private m_sTempDatabases() As String
    Private m_sTempUsers() As String


    ''' <summary>
    ''' Attribute nodes reach this method right after their element's Element node, so
    ''' m_sCurrentElementName already names the owning element. Names of elements and attributes not
    ''' handled here are ignored.
    ''' </summary>
    Private Sub ExtractXMLNode(ByVal oXmlReader As XmlReader)
        Select Case oXmlReader.NodeType

            Case XmlNodeType.Element
                m_sCurrentElementName = oXmlReader.Name

            ' Indentation comes in as whitespace nodes rather than Text, so it never adds list
            ' entries.
            Case XmlNodeType.Text
                Select Case m_sCurrentElementName
                    Case "DATASOURCE"
                        If m_sTempDatasources Is Nothing Then
                            ' Each value grows the array by one slot. The first value makes a
                            ' length-1 array (UBound 0), and the next raises UBound to 1, so
                            ' values keep their file order.
                            ReDim Preserve m_sTempDatasources(0)
                        Else
                            ReDim Preserve m_sTempDatasources(UBound(m_sTempDatasources) + 1)
                        End If
                        m_sTempDatasources(UBound(m_sTempDatasources)) = oXmlReader.Value

                    Case "USER"
                        If m_sTempUsers Is Nothing Then
                            ReDim Preserve m_sTempUsers(0)
                        Else
                            ReDim Preserve m_sTempUsers(UBound(m_sTempUsers) + 1)
                        End If
                        m_sTempUsers(UBound(m_sTempUsers)) = oXmlReader.Value

                    Case "DATABASE"
                        If m_sTempDatabases Is Nothing Then
                            ReDim Preserve m_sTempDatabases(0)
                        Else
                            ReDim Preserve m_sTempDatabases(UBound(m_sTempDatabases) + 1)
                        End If
                        m_sTempDatabases(UBound(m_sTempDatabases)) = oXmlReader.Value

                End Select

            Case XmlNodeType.Attribute
                Select Case m_sCurrentElementName
                    Case "DATASOURCES"
                        Select Case oXmlReader.Name
                            Case "selected"
                                m_oLoginManager.SelectedDatasource = oXmlReader.Value
                            Case "readonly"
                                ' Boolean.Parse accepts the "True" and "False" that WriteXML
                                ' produces, in any letter case. Other text throws and ends the
                                ' read.
                                m_oLoginManager.ReadonlyDatasources = Boolean.Parse(oXmlReader.Value)
                            Case "maxdata"
                                ' Setting the limit here trims only the manager's current list.
                                ' The list loaded from the file replaces it at the end of ReadXML
                                ' whatever its length, so maxdata does not cut the entries read.
                                m_oLoginManager.MaxDatasources = Integer.Parse(oXmlReader.Value)
                        End Select

                    Case "USERS"
                        Select Case oXmlReader.Name
                            Case "selected"
                                m_oLoginManager.SelectedUser = oXmlReader.Value
                            Case "readonly"
                                m_oLoginManager.ReadonlyUsers = Boolean.Parse(oXmlReader.Value)
                            Case "maxdata"
                                m_oLoginManager.MaxUsers = Integer.Parse(oXmlReader.Value)
                        End Select

                    Case "DATABASES"
                        Select Case oXmlReader.Name
                            Case "selected"
                                m_oLoginManager.SelectedDatabase = oXmlReader.Value
                        End Select

                    Case "LOGIN"
                        Select Case oXmlReader.Name
                            Case "retry"
                                m_oLoginManager.Retry = Integer.Parse(oXmlReader.Value)
                            Case "writexmlafterlogin"
                                m_oLoginManager.WriteXmlAfterLogin = Boolean.Parse(oXmlReader.Value)
                        End Select
                End Select
        End Select
    End Sub

#Region "  Constructor(s)...  "

    ''' <summary>
    ''' Keeps a reference to the manager; the read and write methods both work directly on its
    ''' properties.
    ''' </summary>
    Friend Sub New(ByVal Manager As LoginManager)
        MyBase.New()
        m_oLoginManager = Manager
    End Sub

#End Region
#Region "  Property(ies)...  "

    Friend Property LoginManager() As LoginManager
        Get
            Return m_oLoginManager
        End Get
        Set(ByVal Value As LoginManager)
            m_oLoginManager = Value
        End Set
    End Property

#End Region
#Region "  Function(s)...  "

    Friend Function WriteXML() As Boolean
        Dim oXmlWriter As XmlTextWriter = Nothing

        ' Creating the writer truncates any existing file at XmlPath. The encoding name is also
        ' recorded in the XML declaration, which is how the reader later picks it up.
        oXmlWriter = New XmlTextWriter(m_oLoginManager.XmlPath, System.Text.Encoding.GetEncoding("ISO-8859-2"))
        Try
            With oXmlWriter
                .Formatting = Formatting.Indented
                .Indentation = 4
                .IndentChar = " "c
                .WriteStartDocument(False)
                .WriteComment("   Store login data  ")
                .WriteStartElement("LOGIN")
                ' Integer and Boolean values are turned into text through VB's implicit
                ' conversion, giving forms such as "3" and "True" that ReadXML can parse back.
                .WriteAttributeString("retry", m_oLoginManager.Retry)
                .WriteAttributeString("writexmlafterlogin", m_oLoginManager.WriteXmlAfterLogin)
                .WriteStartElement("DATASOURCES")
                .WriteAttributeString("selected", m_oLoginManager.SelectedDatasource)
                .WriteAttributeString("readonly", m_oLoginManager.ReadonlyDatasources)
                .WriteAttributeString("maxdata", m_oLoginManager.MaxDatasources)
                ' Reading Length assumes all three lists are set; a Nothing list throws, and the
                ' Finally block still closes the file.
                For i As Integer = 0 To m_oLoginManager.AvailableDatasources.Length - 1
                    .WriteElementString("DATASOURCE", m_oLoginManager.AvailableDatasources(i))
                Next
                .WriteEndElement()
                .WriteStartElement("USERS")
                .WriteAttributeString("selected", m_oLoginManager.SelectedUser)
                .WriteAttributeString("readonly", m_oLoginManager.ReadonlyUsers)
                .WriteAttributeString("maxdata", m_oLoginManager.MaxUsers)
                For i As Integer = 0 To m_oLoginManager.AvailableUsers.Length - 1
                    .WriteElementString("USER", m_oLoginManager.AvailableUsers(i))
                Next
                .WriteEndElement()
                .WriteStartElement("DATABASES")
                .WriteAttributeString("selected", m_oLoginManager.SelectedDatabase)
                For i As Integer = 0 To m_oLoginManager.AvailableDatabases.Length - 1
                    .WriteElementString("DATABASE", m_oLoginManager.AvailableDatabases(i))
                Next
                .WriteEndElement()
                .WriteEndElement()
            End With
        Finally
            oXmlWriter.Close()
        End Try
        ' Any failure comes out as an exception, so True is the only value this returns.
        Return True
    End Function

    Friend Function ReadXML() As Boolean
        Dim oXmlReader As XmlTextReader
        Dim oFileInfo As FileInfo
        Dim sPath As String = m_oLoginManager.XmlPath
        oFileInfo = New FileInfo(sPath)
        ' A missing file leaves the manager unchanged and reports False.
        If Not oFileInfo.Exists Then Return False

        ' A second read on the same instance starts from empty lists.
        m_sTempDatasources = Nothing
        m_sTempDatabases = Nothing
        m_sTempUsers = Nothing
        oXmlReader = New XmlTextReader(sPath)
        Try
            With oXmlReader
                ' With no resolver, external DTDs and entities referenced by the file are not
                ' fetched.
                .XmlResolver = Nothing
                While .Read
                    ExtractXMLNode(oXmlReader)
                    ' Moving through the attributes after each Read makes every attribute a
                    ' separate node for ExtractXMLNode.
                    While .MoveToNextAttribute
                        ExtractXMLNode(oXmlReader)
                    End While
                End While
            End With
        Finally
            oXmlReader.Close()
        End Try

        ' AvailableDatabases goes through its property, which has no guard. The other two lists
        ' are written to the fields directly, so the Readonly flags cannot block them. A section
        ' with no entries leaves that list as Nothing.
        m_oLoginManager.AvailableDatabases = m_sTempDatabases
        m_oLoginManager.m_ssAvailableDatasources = m_sTempDatasources
        m_oLoginManager.m_ssAvailableUsers = m_sTempUsers
        Return True
    End Function

#End Region

End Class
