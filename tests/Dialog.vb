<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the modal dialogs that a call shows: a timer started before the call ticks inside
''' ShowDialog and hands the last open form to the next step, one step a tick. Steps record what
''' they see; the tests assert after the call. Forms still open well after the last step are
''' closed, so a dialog that should have closed fails the test instead of hanging it.
''' </summary>
Friend Module Dialog

    Friend Function Drive(Of T)(ByVal Show As Func(Of T), ByVal ParamArray Steps() As Action(Of Form)) As T
        Dim nStep As Integer = 0
        Using oTimer As New Timer()
            oTimer.Interval = 100
            AddHandler oTimer.Tick,
                Sub()
                    If Application.OpenForms.Count = 0 Then Return
                    Dim oForm As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                    nStep += 1
                    If nStep <= Steps.Length Then
                        ' Mono does not tick a timer again while its Tick runs, so a step that
                        ' opens a further dialog runs after this Tick has returned.
                        oForm.BeginInvoke(Steps(nStep - 1), oForm)
                    ElseIf nStep > Steps.Length + 30 Then
                        oForm.Close()
                    End If
                End Sub
            oTimer.Start()
            Return Show()
        End Using
    End Function

    Friend Function Find(Of TControl As Control)(ByVal oForm As Form, ByVal Name As String) As TControl
        Return CType(oForm.Controls.Find(Name, True)(0), TControl)
    End Function

    ''' <summary>Types the values into the login dialog's boxes and clicks Connect.</summary>
    Friend Function Connect(ByVal Datasource As String, ByVal User As String, ByVal Password As String, ByVal Database As String) As Action(Of Form)
        Return Sub(oForm)
                   Find(Of Control)(oForm, "xcboDatabase").Text = Database
                   Find(Of Control)(oForm, "xcboDatasource").Text = Datasource
                   Find(Of Control)(oForm, "xcboUser").Text = User
                   Find(Of Control)(oForm, "xtxtPassword").Text = Password
                   Find(Of Button)(oForm, "xbtnConnect").PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Selects Oracle, MS SQL and Access in turn, recording whether the "..." button shows, and
    ''' clicks it.
    ''' </summary>
    Friend Function Browse(ByVal Visible As List(Of Boolean)) As Action(Of Form)
        Return Sub(oForm)
                   For Each sDatabase As String In New String() {"Oracle", "MS SQL", "Access"}
                       Find(Of ComboBox)(oForm, "xcboDatabase").SelectedItem = sDatabase
                       Visible.Add(Find(Of Button)(oForm, "xbtnAccess").Visible)
                   Next
                   Find(Of Button)(oForm, "xbtnAccess").PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Types the file name into the file dialog (a managed form under Mono, whose File name box
    ''' has the focus) and clicks its Open button.
    ''' </summary>
    Friend Function ChooseFile(ByVal FileName As String) As Action(Of Form)
        Return Sub(oFileDialog)
                   Dim oOpen As Button = Nothing
                   For Each oControl As Control In oFileDialog.Controls
                       If TypeOf oControl Is ComboBox AndAlso oControl.Focused Then oControl.Text = FileName
                       If oControl.Text = "Open" Then oOpen = CType(oControl, Button)
                   Next
                   oOpen.PerformClick()
               End Sub
    End Function

    ''' <summary>A new folder with an empty file db.mdb, the Access data source.</summary>
    Friend Function NewFolder() As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(sFolder)
        File.WriteAllText(Path.Combine(sFolder, "db.mdb"), "")
        Return sFolder
    End Function

End Module
