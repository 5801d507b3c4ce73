' Saves a ConnectionManager's lists and selections to its XmlPath and loads them back. The file
' has a LOGIN root holding DATASOURCES, USERS and DATABASES. Each of these carries the current
' choice in a Selected attribute and one child element per list entry. Reading walks every node
' and attribute in document order, remembering the last element name so text and attributes land
' in the right list. Entries collect in the temporary arrays, selections go straight to the
' manager, and the arrays replace the manager's lists only after the whole file has been read.
Imports System.Xml
Namespace ConnectionManager
Friend Class LoginXML
    '' () Declarations
    Private m_oManager As ConnectionManager
    ''' <summary>
    ''' Name of the most recently opened element; end tags do not reset it, so it names the element
    ''' whose text or attributes are handled next.
    ''' </summary>
    Private m_sCurrentElementName As String = ""
    ''' <summary>
    ''' These stay Nothing until the first entry of their kind, so a section with no entries ends up
    ''' as Nothing on the manager.
    ''' </summary>
    Private m_sTempDatasources() As String
    Private m_sTempDatabases() As String
    Private m_sTempUsers() As String
    '' () Methods
    Private Sub ExtractXMLNode(ByVal oXmlReader As XmlReader)
        ' () Adatok bálogyüjtése az osztályszintű változókba

        If oXmlReader.NodeType = XmlNodeType.Element Then
            ' Attributes are visited after their element, so this name tells which container a
            ' Selected attribute belongs to.
            m_sCurrentElementName = oXmlReader.Name
            Exit Sub
        End If

        If oXmlReader.NodeType = XmlNodeType.Text Then
            Select Case m_sCurrentElementName
                Case "DATASOURCE"
                    If m_sTempDatasources Is Nothing Then
                        ReDim m_sTempDatasources(0)
                    Else
                        ' Grows the array by one and keeps existing entries: at length 2, ReDim
                        ' Preserve (2) gives length 3 and the value lands at index 2.
                        ReDim Preserve m_sTempDatasources(m_sTempDatasources.Length)
                    End If
                    m_sTempDatasources(m_sTempDatasources.Length - 1) = oXmlReader.Value

                Case "USER"
                    If m_sTempUsers Is Nothing Then
                        ReDim m_sTempUsers(0)
                    Else
                        ReDim Preserve m_sTempUsers(m_sTempUsers.Length)
                    End If
                    m_sTempUsers(m_sTempUsers.Length - 1) = oXmlReader.Value

                Case "DATABASE"
                    If m_sTempDatabases Is Nothing Then
                        ReDim m_sTempDatabases(0)
                    Else
                        ReDim Preserve m_sTempDatabases(m_sTempDatabases.Length)
                    End If
                    m_sTempDatabases(m_sTempDatabases.Length - 1) = oXmlReader.Value

            End Select
        ElseIf oXmlReader.NodeType = XmlNodeType.Attribute Then
            ' Only the Selected attribute on the three container elements is used; other
            ' attributes, and Selected on other elements, are ignored.
            If oXmlReader.Name = "Selected" Then
                Select Case m_sCurrentElementName
                    Case "DATASOURCES"
                        m_oManager.SelectedDatasource = oXmlReader.Value
                    Case "USERS"
                        m_oManager.SelectedUser = oXmlReader.Value
                    Case "DATABASES"
                        m_oManager.SelectedDatabase = oXmlReader.Value
                End Select
            End If
        End If
    End Sub

    Friend Sub New(ByVal Manager As ConnectionManager)
        MyBase.New() '' () Az alaposztály konstruktorának hívása, '' () És egyéb inicializációs lépések
        m_oManager = Manager
    End Sub
    Friend Property ConnectionManager() As ConnectionManager
        Get
            Return Me.m_oManager
        End Get
        Set(ByVal Value As ConnectionManager)
            Me.m_oManager = Value
        End Set
    End Property

    '' () Methods
    Friend Function WriteXML() As Boolean
        Dim mXmlTextWriter As XmlTextWriter = Nothing
        ' Created before the Try, so a path that cannot be opened throws without reaching Finally.
        ' The file is written in ISO-8859-2 and replaces any existing file.
        mXmlTextWriter = New XmlTextWriter(m_oManager.XmlPath, System.Text.Encoding.GetEncoding("ISO-8859-2"))
        'XmlTextWriter objektum inicializálása
        Try
            With mXmlTextWriter
                ' Writes each element on its own line, indented four spaces per level.
                .Formatting = Formatting.Indented
                .Indentation = 4
                .IndentChar = Chr(32)
                ' False writes standalone="no" in the XML declaration.
                .WriteStartDocument(False)             '' () XML Header
                .WriteComment("  Login nevek és elérhető adatbázisok  ") '' () Megjegyzés
                .WriteStartElement("LOGIN")            '' () XML Gyökércsomópont _
                '' () nyirása
                .WriteStartElement("DATASOURCES")
                .WriteAttributeString("Selected", m_oManager.SelectedDatasource)

                ' A Nothing list raises an exception here; the Finally still closes the writer and
                ' the exception reaches the caller.
                For mintCounter As Integer = 0 To m_oManager.AvailableDatasources.Length - 1
                    .WriteElementString("DATASOURCE", m_oManager.AvailableDatasources(mintCounter))
                Next
                .WriteEndElement()

                .WriteStartElement("USERS")
                .WriteAttributeString("Selected", m_oManager.SelectedUser)
                ' At most MaxUsers entries, the first ones of the list.
                For mintCounter As Integer = 0 To Math.Min(m_oManager.AvailableUsers.Length, m_oManager.ConnectionData.MaxUsers) - 1
                    .WriteElementString("USER", m_oManager.AvailableUsers(mintCounter))
                Next
                .WriteEndElement()

                .WriteStartElement("DATABASES")
                .WriteAttributeString("Selected", m_oManager.SelectedDatabase)
                For mintCounter As Integer = 0 To m_oManager.AvailableDatabases.Length - 1
                    .WriteElementString("DATABASE", m_oManager.AvailableDatabases(mintCounter))
                Next
                .WriteEndElement()
                ' The second call closes the LOGIN root.
                .WriteEndElement()
            End With
        Finally
            mXmlTextWriter.Close()
        End Try
        ' Returns True whenever writing finishes; failures surface as exceptions rather than as
        ' False.
        Return True
    End Function
    Friend Function ReadXML() As Boolean
        Dim mXmlTextReader As XmlTextReader
        Dim mstrPath As String = m_oManager.XmlPath

        ' A second read on the same instance starts from empty lists.
        m_sTempDatasources = Nothing
        m_sTempDatabases = Nothing
        m_sTempUsers = Nothing
        mXmlTextReader = New XmlTextReader(mstrPath)
        ' With no resolver, the reader does not fetch external DTDs or entities the file might
        ' reference.
        mXmlTextReader.XmlResolver = Nothing
        Try
            With mXmlTextReader
                Do While .Read
                    ' The node itself is handled first, so an element sets the current name before
                    ' its attributes are seen. MoveToNextAttribute then steps through each
                    ' attribute, and the next Read moves on from there.
                    ExtractXMLNode(mXmlTextReader)
                    Do While .MoveToNextAttribute
                        ExtractXMLNode(mXmlTextReader)
                    Loop
                Loop
            End With
        Finally
            mXmlTextReader.Close()
        End Try

        ' The lists are replaced only after a complete read. A malformed file throws out of the
        ' loop and leaves the lists as they were, though any selections already read stay set.
        m_oManager.AvailableDatabases = m_sTempDatabases
        m_oManager.AvailableDatasources = m_sTempDatasources
        m_oManager.AvailableUsers = m_sTempUsers
        Return True
    End Function
End Class
End Namespace
