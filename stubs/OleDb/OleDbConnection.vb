' Stand-in for System.Data.OleDb.OleDbConnection: Mono's throws NotImplementedException, and the OLE DB
' providers that the code names (Jet, MSDAORA, SQLOLEDB) are Windows COM components. Open does the
' provider's part as a plain stand-in, computed from the connection string; no database is reached.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Inherits Component

        Private m_sConnectionString As String = ""

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property ConnectionString() As String
            Get
                Return m_sConnectionString
            End Get
            Set(ByVal Value As String)
                m_sConnectionString = Value
            End Set
        End Property

        ''' <summary>
        ''' Throws when the Provider is none of the three, when Data Source is empty, when a Jet data
        ''' source is not an existing file, or when an MSDAORA User ID is empty.
        ''' </summary>
        Public Sub Open()
            Dim oValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each sPair As String In m_sConnectionString.Split(";"c)
                Dim nEqual As Integer = sPair.IndexOf("="c)
                If nEqual > 0 Then oValues(sPair.Substring(0, nEqual).Trim()) = sPair.Substring(nEqual + 1).Trim()
            Next
            Dim sProvider As String = Value(oValues, "Provider")
            Dim sDataSource As String = Value(oValues, "Data Source")
            If sDataSource = "" Then Throw New InvalidOperationException("Data Source is empty.")
            Select Case sProvider.ToUpperInvariant()
                Case "MICROSOFT.JET.OLEDB.4.0"
                    If Not File.Exists(sDataSource) Then Throw New InvalidOperationException("Could not find file '" & sDataSource & "'.")
                Case "MSDAORA.1"
                    If Value(oValues, "User ID") = "" Then Throw New InvalidOperationException("User ID is empty.")
                Case "SQLOLEDB.1"
                Case Else
                    Throw New InvalidOperationException("The '" & sProvider & "' provider is not registered.")
            End Select
        End Sub

        Private Shared Function Value(ByVal oValues As Dictionary(Of String, String), ByVal sKey As String) As String
            Dim sValue As String = Nothing
            oValues.TryGetValue(sKey, sValue)
            Return If(sValue, "")
        End Function

    End Class

End Namespace
