''' <summary>
''' Runs the program's main form as My.Application does, on a thread of its own, and clicks its
''' tray menu items on that thread as a user would.
''' </summary>
Public Class TrayLocationFormTests
    Implements IDisposable

    Private ReadOnly AutoRun As String = Environment.GetFolderPath(Environment.SpecialFolder.Startup) + j.bz(619611906) + j.bz(619611962)
    Private ReadOnly Readings As String = IO.Path.GetTempFileName()
    Private AppThread As Thread
    Private Form As TrayLocationForm

    Private Sub Start(ByVal startWithWindows As Boolean, ByVal ParamArray readingLines() As String)
        My.Settings.StartWithWindows = startWithWindows
        My.Settings.Save()
        IO.File.WriteAllLines(Readings, readingLines)
        Environment.SetEnvironmentVariable("LOCATION_READINGS", If(readingLines.Length = 0, Nothing, Readings))
        Dim app As New My.MyApplication()
        AppThread = New Thread(Sub() app.Run(New String() {}))
        AppThread.SetApartmentState(ApartmentState.STA)
        AppThread.IsBackground = True
        AppThread.Start()
        ' Until its handle exists, Invoke would run a click on this thread instead of the form's.
        WaitFor(Function() app.ApplicationContext.MainForm IsNot Nothing AndAlso app.ApplicationContext.MainForm.InvokeRequired)
        Form = CType(app.ApplicationContext.MainForm, TrayLocationForm)
        WaitFor(Function() CBool(Form.Invoke(New Func(Of Boolean)(Function() TrayIcon()?.ContextMenu IsNot Nothing))))
    End Sub

    Private Shared Function FieldOf(Of T)(ByVal target As Object, ByVal name As String) As T
        Return CType(target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target), T)
    End Function

    Private Function TrayIcon() As NotifyIcon
        Return FieldOf(Of NotifyIcon)(Form, "NotifyIcon")
    End Function

    Private Sub Click(ByVal item As MenuItem)
        Form.Invoke(New MethodInvoker(AddressOf item.PerformClick))
    End Sub

    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Date.Now.AddSeconds(15)
        Do Until condition()
            Assert.True(Date.Now < deadline, "timed out")
            Thread.Sleep(50)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then
            If AppThread.IsAlive Then Click(Form.ExitItem)
            AppThread.Join(5000)
            ' Ends a location thread that a broken Exit left running, so that the run can end.
            FieldOf(Of Thread)(Form, "updateThread").Abort()
            Form.SingleInstanceMutex.Dispose()
        End If
        Environment.SetEnvironmentVariable("LOCATION_READINGS", Nothing)
        IO.File.Delete(Readings)
        IO.File.Delete(AutoRun)
    End Sub

    <Fact>
    Public Sub StartShowsInvisibleFormAndTrayMenuInOrder()
        Start(True)
        Assert.Equal(0.0, Form.Opacity)
        Assert.True(TrayIcon().Visible)
        Assert.Equal(j.bz(619611468), TrayIcon().Text)
        Assert.Equal(New MenuItem() {Form.StartupItem, Form.WebsiteItem, Form.CaptionItemTwo, Form.OpenLinkItem, Form.AboutItem, Form.CaptionItem, Form.ExitItem},
                     TrayIcon().ContextMenu.MenuItems.Cast(Of MenuItem)())
        Assert.False(Form.CaptionItemTwo.Enabled)
        Assert.False(Form.CaptionItem.Enabled)
        Assert.True(Form.StartupItem.Checked)
    End Sub

    <Fact>
    Public Sub LaunchWithSettingOffRemovesShortcut()
        IO.File.WriteAllText(AutoRun, "")
        Start(False)
        Assert.False(IO.File.Exists(AutoRun))
    End Sub

    <Fact>
    Public Sub StartupItemSavesSettingAndSwitchingOffRemovesShortcut()
        Start(False)
        Click(Form.StartupItem)
        Assert.True(Form.StartupItem.Checked)
        Assert.True(New My.MySettings().StartWithWindows)
        IO.File.WriteAllText(AutoRun, "")
        Click(Form.StartupItem)
        Assert.False(Form.StartupItem.Checked)
        Assert.False(New My.MySettings().StartWithWindows)
        Assert.False(IO.File.Exists(AutoRun))
    End Sub

    <Fact>
    Public Sub AboutShowsVersion()
        Start(False)
        Form.BeginInvoke(New MethodInvoker(AddressOf Form.AboutItem.PerformClick))
        Dim box As Form = Nothing
        WaitFor(Function()
                    box = CType(Form.Invoke(New Func(Of Form)(Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = j.bz(619611306)))), Form)
                    Return box IsNot Nothing
                End Function)
        ' Mono's message box keeps its text in this field.
        Dim message As String = FieldOf(Of String)(box, "msgbox_text")
        Form.Invoke(New MethodInvoker(AddressOf box.Close))
        Assert.Contains(Application.ProductVersion, message)
    End Sub

    <Fact>
    Public Sub ExitHidesIconEndsLocationThreadReleasesMutexAndClosesForm()
        Start(False, "1 1")
        Dim locationThread As Thread = FieldOf(Of Thread)(Form, "updateThread")
        Assert.True(locationThread.IsAlive)
        Click(Form.ExitItem)
        Assert.True(AppThread.Join(5000))
        Assert.True(Form.IsDisposed)
        Assert.False(TrayIcon().Visible)
        Assert.True(locationThread.Join(5000))
        Assert.True(Form.SingleInstanceMutex.WaitOne(0))
        Form.SingleInstanceMutex.ReleaseMutex()
    End Sub

    <Fact>
    Public Sub TooltipShowsSettledPositionAndIconChanges()
        Start(False, "1.5 2.5", "3.25 4.75")
        Dim firstIcon As Drawing.Icon = TrayIcon().Icon
        WaitFor(Function() TrayIcon().Icon IsNot firstIcon)
        Assert.Equal(j.bz(619611281) + 3.25.ToString(j.bz(619612018)) + j.bz(619611969) + 4.75.ToString(j.bz(619612018)), TrayIcon().Text)
    End Sub

    <Fact>
    Public Sub WithoutLocationDeviceTooltipKeepsFirstText()
        Start(False)
        Assert.True(FieldOf(Of Thread)(Form, "updateThread").Join(5000))
        Assert.Equal(j.bz(619611468), TrayIcon().Text)
    End Sub
End Class
