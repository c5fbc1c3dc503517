Imports System.Threading

Partial Public NotInheritable Class TrayLocationForm
    Dim updateThread As Thread = New Thread(AddressOf RunLocationLoop)
    ''' <summary>
    ''' The constructing thread owns this mutex from the start. CloseApplication releases it, so
    ''' that call must run on the same thread or ReleaseMutex throws.
    ''' </summary>
    Friend SingleInstanceMutex As New Threading.Mutex(True, j.bz(619611496))
    Private components As System.ComponentModel.IContainer
    Private NotifyIcon As NotifyIcon
    Private NotifyContext As ContextMenu
    Friend WithEvents OpenLinkItem As MenuItem
    Friend WithEvents CaptionItemTwo As MenuItem
    Friend WithEvents CaptionItem As MenuItem
    Friend WithEvents StartupItem As MenuItem
    Friend WithEvents WebsiteItem As MenuItem
    Friend WithEvents AboutItem As MenuItem
    Friend WithEvents ExitItem As MenuItem

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' The argument matches the check compared at the top of UpdateStartupShortcut, so
        ' launching checks the existing shortcut instead of toggling it.
        UpdateStartupShortcut(j.bz(619611519))
        ' This thread is a foreground thread, so it keeps the process alive until CloseApplication
        ' aborts it. It writes to NotifyIcon, which TrayLocationForm_Load creates, so it waits for
        ' the icon before touching it.
        updateThread.Start()

    End Sub
    Private Sub TrayLocationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Zero opacity and size keep the form invisible, leaving the tray icon as the only
        ' interface.
        Me.Opacity = 0
        Me.Size = New Drawing.Size(0, 0)
        Me.ShowInTaskbar = False
        NotifyIcon = New NotifyIcon
        NotifyIcon.Icon = a.ap()
        NotifyIcon.Text = j.bz(619611468)

        NotifyIcon.Visible = True
        CreateMenu()
    End Sub
    Private Sub CreateMenu()

        NotifyContext = New ContextMenu

        'StartupItem
        StartupItem = New MenuItem

        NotifyContext.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {StartupItem})
        ' Each item is placed at the current end, so the menu order is the order of these blocks.
        StartupItem.Index = NotifyContext.MenuItems.Count - 1
        StartupItem.Text = j.bz(619611445)
        StartupItem.Enabled = True
        ' The check mark comes from the saved setting, not from whether the shortcut exists.
        StartupItem.Checked = My.Settings.StartWithWindows

        'WebsiteItem
        WebsiteItem = New MenuItem

        NotifyContext.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {WebsiteItem})
        WebsiteItem.Index = NotifyContext.MenuItems.Count - 1
        WebsiteItem.Text = j.bz(619611627)
        WebsiteItem.Enabled = True

        'CaptionItemTwo
        CaptionItemTwo = New MenuItem

        NotifyContext.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {CaptionItemTwo})
        CaptionItemTwo.Index = NotifyContext.MenuItems.Count - 1
        CaptionItemTwo.Text = j.bz(619611584)
        ' Disabled, so this line only labels the menu and cannot be clicked.
        CaptionItemTwo.Enabled = False

        'OpenLinkItem
        OpenLinkItem = New MenuItem

        NotifyContext.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {OpenLinkItem})
        OpenLinkItem.Index = NotifyContext.MenuItems.Count - 1
        OpenLinkItem.Text = j.bz(619611608)
        OpenLinkItem.Enabled = True

        'AboutItem
        AboutItem = New MenuItem

        NotifyContext.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {AboutItem})
        AboutItem.Index = NotifyContext.MenuItems.Count - 1
        AboutItem.Text = j.bz(619611566)
        AboutItem.Enabled = True

        'CaptionItem
        CaptionItem = New MenuItem

        NotifyContext.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {CaptionItem})
        CaptionItem.Index = NotifyContext.MenuItems.Count - 1
        CaptionItem.Text = j.bz(619611584)
        CaptionItem.Enabled = False

        ExitItem = New MenuItem

        NotifyContext.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {ExitItem})
        ExitItem.Index = NotifyContext.MenuItems.Count - 1
        ExitItem.Text = j.bz(619611554)
        ExitItem.Enabled = True

        NotifyIcon.ContextMenu = NotifyContext

        AddHandler OpenLinkItem.Click, AddressOf OpenLinkItem_Click
        AddHandler AboutItem.Click, AddressOf AboutItem_Click
        AddHandler StartupItem.Click, AddressOf StartupItem_Click
        AddHandler WebsiteItem.Click, AddressOf WebsiteItem_Click
        AddHandler ExitItem.Click, AddressOf CloseApplication
    End Sub
    Private Sub StartupItem_Click()
        ' The setting is saved before the shortcut changes, so the next launch's check at startup
        ' sees the new value.
        My.Settings.StartWithWindows = Not My.Settings.StartWithWindows
        My.Settings.Save()
        StartupItem.Checked = My.Settings.StartWithWindows
        If My.Settings.StartWithWindows Then
            UpdateStartupShortcut(j.bz(619611574))
        Else
            UpdateStartupShortcut(j.bz(619611528))
        End If
    End Sub
    Private Sub OpenLinkItem_Click()
        Process.Start(j.bz(619611549))
    End Sub
    Private Sub AboutItem_Click()
        MsgBox(j.bz(619611249) + System.Windows.Forms.Application.ProductVersion + j.bz(619611231), MsgBoxStyle.Information, j.bz(619611306))
    End Sub
    Private Sub WebsiteItem_Click()
        Process.Start(j.bz(619611318))
    End Sub
    Private Sub CloseApplication()
        NotifyIcon.Visible = False
        ' Without the abort, the location thread would keep the process running after the form
        ' closes.
        updateThread.Abort()
        SingleInstanceMutex.ReleaseMutex()
        Me.Close()
    End Sub
    Friend Sub RunLocationLoop()
        Static oldLat As Double = 0

        Static oldLong As Double = 0
        Dim tracker As New LocationTracker()
        tracker.StartWatching()
        ' If the watcher does not start within one second, the loop never runs and the tooltip
        ' keeps its initial text.
        If tracker.HasWatcherStarted Then
            Do

                Thread.Sleep(500)

                ' The loop polls every 500 ms until the tracker reports a settled position and the
                ' form has loaded its icon.
                If tracker.HasStablePosition AndAlso NotifyIcon IsNot Nothing Then
                    If oldLat <> tracker.LastPosition.Position.Location.Latitude OrElse oldLong <> tracker.LastPosition.Position.Location.Longitude Then
                        NotifyIcon.Text = j.bz(619611281) + tracker.LastPosition.Position.Location.Latitude.ToString(j.bz(619612018)) + j.bz(619611969) + tracker.LastPosition.Position.Location.Longitude.ToString(j.bz(619612018))

                    End If

                    NotifyIcon.Icon = a.aq()

                    tracker.StopWatching()
                    ' 900000 ms is 15 minutes. The watcher is stopped during the wait and
                    ' restarted afterwards.
                    Thread.Sleep(900000)
                    ' StartWatching clears HasStablePosition, so the next pass waits for a fresh
                    ' settled position.
                    tracker.StartWatching()
                End If
            Loop
        End If
    End Sub
    ''' <summary>
    ''' Any error is caught and ignored, leaving the startup folder as it was with no message.
    ''' </summary>
    Friend Sub UpdateStartupShortcut(ByVal mode As String)
        Try
            ' The target is built from the executable's own folder, so it does not depend on where
            ' the program was started from.
            Dim AppExeDir As String = System.Windows.Forms.Application.StartupPath + j.bz(619611949)
            Dim StartupFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Startup)
            Dim AppExe As String = j.bz(619611962)
            Dim AutoRun As String = StartupFolder + j.bz(619611906) + AppExe
            ' Check mode returns early only when the setting is on and the existing shortcut
            ' already points at this executable. Otherwise it switches to create mode. If the
            ' setting is off, the shortcut is deleted below and not recreated.
            If mode = j.bz(619611519) Then
                If My.Settings.StartWithWindows = True Then
                    If System.IO.File.Exists(AutoRun) Then
                        Dim wshShell As Object = CreateObject(j.bz(619611930))
                        Dim linked As Object = CallByName(wshShell, j.bz(619612130), CallType.Get, Environment.SpecialFolder.Startup)

                        Dim propToChange As Object = CallByName(linked, j.bz(619612146), CallType.Get, AppExe)
                        If CallByName(CallByName(propToChange, j.bz(619612098), CallType.Get), j.bz(619612112), CallType.Get).ToString = AppExeDir + j.bz(619612075) Then
                            Exit Sub
                        Else
                            mode = j.bz(619611574)
                        End If
                    Else
                        mode = j.bz(619611574)
                    End If

                End If
            End If
            ' Any existing shortcut is removed first, so create mode always writes a fresh one.
            If System.IO.File.Exists(AutoRun) Then
                System.IO.File.Delete(AutoRun)
            End If
            If mode = j.bz(619611574) Then
                Try
                    Dim shortcut As Object
                    Dim WshShellAutoRun As Object = CreateObject(j.bz(619612094))

                    shortcut = CallByName(WshShellAutoRun, j.bz(619612042), CallType.Get, StartupFolder + j.bz(619612055))
                    CallByName(shortcut, j.bz(619611768), CallType.Let, AppExeDir)
                    ' The working directory is set to the same folder the target was built from.
                    CallByName(shortcut, j.bz(619611721), CallType.Let, System.Windows.Forms.Application.StartupPath)
                    CallByName(shortcut, j.bz(619611728), CallType.Let, 4)
                    CallByName(shortcut, j.bz(619611682), CallType.Let, CallByName(WshShellAutoRun, j.bz(619611661), CallType.Get, AppExeDir + j.bz(619611884)))
                    CallByName(shortcut, j.bz(619611874), CallType.Method)

                    shortcut = Nothing
                    WshShellAutoRun = Nothing
                Catch
                End Try

            End If
        Catch
        End Try
    End Sub
End Class
