' Stand-in for System.Windows.Forms.SendKeys, compiled into Login only where the build is not on
' Windows: under Mono SendWait("{TAB}") does not move the focus. Each {TAB} in the keys moves the
' focus to the next control in tab order of the open dialog, as the key does; other keys are not sent.
Friend NotInheritable Class SendKeys

    Private Sub New()
    End Sub

    Public Shared Sub SendWait(ByVal keys As String)
        ' Under an X server without a window manager Form.ActiveForm is Nothing.
        Dim oForm As Form = Form.ActiveForm
        If oForm Is Nothing AndAlso Application.OpenForms.Count > 0 Then oForm = Application.OpenForms(Application.OpenForms.Count - 1)
        If oForm Is Nothing Then Return
        For i As Integer = 1 To (keys.Length - keys.Replace("{TAB}", "").Length) \ "{TAB}".Length
            oForm.SelectNextControl(oForm.ActiveControl, True, True, True, True)
        Next
    End Sub

End Class
