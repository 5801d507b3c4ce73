Namespace ConnectionManager
Partial Class LoginForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents xlblUser As System.Windows.Forms.Label
    Friend WithEvents xlblProvider As System.Windows.Forms.Label
    Friend WithEvents xbtnCancel As System.Windows.Forms.Button
    Friend WithEvents xbtnConnect As System.Windows.Forms.Button
    Public WithEvents xcboUser As System.Windows.Forms.ComboBox
    Friend WithEvents xlblPassword As System.Windows.Forms.Label
    Public WithEvents xbtnAccess As System.Windows.Forms.Button
    Public WithEvents xtxtPassword As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Public WithEvents xcboDatabase As System.Windows.Forms.ComboBox
    Public WithEvents xcboDatasource As System.Windows.Forms.ComboBox
    Friend WithEvents xlblDatasource As System.Windows.Forms.Label

End Class
End Namespace
