''' <summary>
''' Test helpers: the running main window on the Xvfb display, taps and timer ticks through its
''' own handlers, a fresh settings file for every test, marks left by started programs, and the
''' phone's state in the registry.
''' </summary>
Public MustInherit Class TestApp
    Implements IDisposable

    Private Shared SettingsOriginal As String
    Protected Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "jalveto-" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' Every test starts from the shipped settings, on the window as Sub Main shows it.
    ''' </summary>
    Protected Sub New()
        Dim SettingsFile As String = IO.Path.Combine(AppDir, "Settings.xml")
        If SettingsOriginal Is Nothing Then SettingsOriginal = IO.File.ReadAllText(SettingsFile)
        IO.File.WriteAllText(SettingsFile, SettingsOriginal)
        IO.Directory.CreateDirectory(Dir)
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("System\State", False)
        jalveTo.Config.OpenAnim = False
        Dim f As jalveTo.drateTix = Window
        If f.Visible Then f.LoadiAldato(Nothing, Nothing) Else f.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Dir, True)
    End Sub

    Protected Shared ReadOnly Property AppDir() As String
        Get
            Return IO.Path.GetDirectoryName(GetType(jalveTo.drateTix).Assembly.Location)
        End Get
    End Property

    Protected Shared ReadOnly Property Window() As jalveTo.drateTix
        Get
            Return jalveTo.My.MyProject.Forms.drateTix
        End Get
    End Property

    ''' <summary>
    ''' A finger down at From, moved to Dest and lifted there, through the window's handlers.
    ''' </summary>
    Protected Shared Sub Tap(ByVal X As Integer, ByVal Y As Integer, Optional ByVal DestX As Integer = -1, Optional ByVal DestY As Integer = -1)
        If DestX < 0 Then DestX = X : DestY = Y
        Mouse("OnMouseDown", X, Y, MouseButtons.Left)
        Mouse("OnMouseMove", DestX, DestY, MouseButtons.Left)
        Mouse("OnMouseUp", DestX, DestY, MouseButtons.Left)
    End Sub
    Private Shared Sub Mouse(ByVal Handler As String, ByVal X As Integer, ByVal Y As Integer, ByVal Btn As MouseButtons)
        GetType(Control).GetMethod(Handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance). _
            Invoke(Window, New Object() {New MouseEventArgs(Btn, 1, X, Y, 0)})
    End Sub

    ''' <summary>
    ''' Runs the window's timer handler Count times.
    ''' </summary>
    Protected Shared Sub Ticks(ByVal Count As Integer)
        Dim TickSub As Reflection.MethodInfo = GetType(jalveTo.drateTix).GetMethod("tmr_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For i As Integer = 1 To Count
            TickSub.Invoke(Window, New Object() {Nothing, EventArgs.Empty})
        Next
    End Sub

    ''' <summary>
    ''' An executable script that writes its name and arguments into the file Mark.
    ''' </summary>
    Protected Function Script(ByVal Name As String) As String
        Dim Path As String = IO.Path.Combine(Dir, Name)
        IO.File.WriteAllText(Path, "#!/bin/sh" & vbLf & "echo ""$0 $*"" >> " & Mark & vbLf)
        Process.Start("chmod", "+x " & Path).WaitForExit()
        Return Path
    End Function
    Protected ReadOnly Property Mark() As String
        Get
            Return IO.Path.Combine(Dir, "mark")
        End Get
    End Property
    ''' <summary>
    ''' What the started scripts wrote, once they have (or "" after 5 seconds).
    ''' </summary>
    Protected Function MarkText() As String
        For i As Integer = 1 To 50
            If IO.File.Exists(Mark) AndAlso IO.File.ReadAllText(Mark) <> String.Empty Then Return IO.File.ReadAllText(Mark).Trim
            Threading.Thread.Sleep(100)
        Next
        Return String.Empty
    End Function

    Protected Shared Sub SetState(ByVal Name As String, ByVal Value As Object)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\System\State", Name, Value)
    End Sub

    ''' <summary>
    ''' A private field of a panel, such as Home's button rectangles.
    ''' </summary>
    Protected Shared Function Field(ByVal Panel As Object, ByVal Name As String) As Object
        Return Panel.GetType.GetField(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Panel)
    End Function

    ''' <summary>
    ''' Runs Answer on the open form of that type once it shows, while a modal dialog waits.
    ''' </summary>
    Protected Shared Sub WhenShown(ByVal TypeName As String, ByVal Answer As Action(Of Form))
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms
                                     If f.GetType.Name = TypeName Then tmr.Dispose() : Answer(f) : Exit For
                                 Next
                             End Sub
        tmr.Start()
    End Sub
End Class
