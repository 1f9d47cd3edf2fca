' Shows one live peak meter per channel of the default playback device in a borderless window,
' with the same settings reachable from the window's own context menu and from a tray-icon menu.
' On Loaded the audio device is opened first so the channel count is known. Then the meter grid, a
' 16 ms render timer, saved window placement, appearance settings and the tray menu are set up,
' and finally both menus are synced to My.Settings. Every menu handler writes one setting, saves
' it, applies it and resyncs both menus through SetAllValuesContextMenu. A nested notification
' client only sets a flag when the default device changes; the next timer tick swaps devices and
' rebuilds the grid if the channel count differs.
Imports NAudio.CoreAudioApi
Imports NAudio.CoreAudioApi.Interfaces
Imports System.Windows.Threading
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shell

Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Enumerator kept for the whole window lifetime, since the endpoint callback is registered on
    ''' it here and unregistered in MainWindow_Closed.
    ''' </summary>
    Dim de As MMDeviceEnumerator
    ''' <summary>
    ''' Current default render endpoint for the Multimedia role; replaced in dTimer_Tick after a
    ''' default-device change.
    ''' </summary>
    Dim device As MMDevice
    Dim newDefaultPlaybackDeviceDetectedTime As Date
    ''' <summary>
    ''' Set by the device-change event and cleared by the next timer tick once it has fetched the
    ''' new default device.
    ''' </summary>
    Dim newDefaultPlaybackDeviceDetected As Boolean = False

    Dim notificationClient As NotificationClientImplementation

    ''' <summary>
    ''' One meter per channel, with meter i drawn in grid column i; rebuilt together with g whenever
    ''' channels changes.
    ''' </summary>
    Dim vu() As VUMeter
    Dim dTimer As DispatcherTimer
    Dim g As Grid
    ''' <summary>
    ''' Channel count of device; the meter array, the grid columns and the render loop all use it as
    ''' their size.
    ''' </summary>
    Dim channels As Integer

    Dim mouseDrag As Boolean = False
    Dim mouseDownX As Integer
    Dim mouseDownY As Integer

    'System tray Icon
    Dim n_Icon As Forms.NotifyIcon
    'Context menu
    Dim n_ContextMenuStrip As Forms.ContextMenuStrip
    Dim n_cm_Locked As Forms.ToolStripMenuItem
    Dim n_cm_Scaling As Forms.ToolStripMenuItem
    Dim n_cm_Scaling_Linear As Forms.ToolStripMenuItem
    Dim n_cm_Scaling_Log As Forms.ToolStripMenuItem
    Dim n_cm_ListenToSource As Forms.ToolStripMenuItem
    Dim n_cm_Opacity As Forms.ToolStripMenuItem
    ''' <summary>
    ''' Ten items for 10% to 100% opacity; the bound 9 gives indices 0 to 9.
    ''' </summary>
    Dim n_cm_Opacity_Values(9) As Forms.ToolStripMenuItem
    Dim n_cm_About As Forms.ToolStripMenuItem
    Dim n_cm_Close As Forms.ToolStripMenuItem
    Dim n_cm_StayOnTop As Forms.ToolStripMenuItem
    Dim n_cm_Startup As Forms.ToolStripMenuItem
    Dim n_cm_Rotate As Forms.ToolStripMenuItem
    ''' <summary>
    ''' Four items, for 0, 90, 180 and 270 degrees.
    ''' </summary>
    Dim n_cm_Rotate_Values(3) As Forms.ToolStripMenuItem

    'Window Services
    Dim ws As WindowsServices

    ''' <summary>
    ''' Order matters: channels must be known before InitVUMeters, ws must exist before
    ''' SetClickThrough, and both the meters and the tray items must exist before
    ''' SetAllValuesContextMenu walks them.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        InitAudioDevice()
        InitVUMeters()
        InitTimer()

        InitWindowProperties()

        SetOpacity()
        SetClickThrough()
        SetStayOnTop()
        SetRotate()

        InitNotify()

        SetAllValuesContextMenu()

    End Sub

    Private Sub InitWindowProperties()
        ' The window handle only exists once the window has been created, which is why this runs
        ' from Loaded.
        ws = New WindowsServices(New System.Windows.Interop.WindowInteropHelper(Me).Handle)

        'Restore window properties
        If Not (Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift)) Then
            ' Holding Shift at startup skips this restore and leaves the window's default
            ' placement, for example to recover a window saved off-screen.
            Me.Top = My.Settings.FormTop
            Me.Left = My.Settings.FormLeft
            Me.Height = My.Settings.FormHeight
            Me.Width = My.Settings.FormWidth

            ' Clamp to the virtual screen: with a screen width of 1920, Left 1800 and ActualWidth
            ' 200, the right edge is 2000 > 1920, so Left becomes 1720.
            If Me.Left + Me.ActualWidth > SystemParameters.VirtualScreenWidth Then
                Me.Left = SystemParameters.VirtualScreenWidth - Me.ActualWidth
            End If

            If Me.Top + Me.ActualHeight > SystemParameters.VirtualScreenHeight Then
                Me.Top = SystemParameters.VirtualScreenHeight - Me.ActualHeight
            End If

            ' A window larger than the screen would get a negative value from the clamps above, so
            ' it is pinned to 0 to keep the top-left corner visible.
            If Me.Top < 0 Then Me.Top = 0
            If Me.Left < 0 Then Me.Left = 0

        End If

    End Sub

    Private Sub InitAudioDevice()

        ' Enumerator, device and callback are created only on the first call; a later call would
        ' just repeat the channel check.
        If de Is Nothing Then

            de = New MMDeviceEnumerator
            device = de.GetDefaultAudioEndpoint(DataFlow.Render, Role.Multimedia)

            ' The channel count comes from the length of the peak-value list, e.g. 2 for a stereo
            ' device.
            Dim p As AudioMeterInformationChannels = device.AudioMeterInformation.PeakValues
            channels = p.Count

            notificationClient = New NotificationClientImplementation()

            de.RegisterEndpointNotificationCallback(notificationClient)

            ' The handler only sets a flag; the device itself is swapped later, on the timer tick.
            AddHandler notificationClient.DefaultOutputDeviceChanged, AddressOf NewDefaultPlaybackDevice

        End If
        ' A device reporting no channels ends the app, because the meter grid needs at least one
        ' column.
        If channels < 1 Then
            MsgBox("No default audio device found!", MsgBoxStyle.Critical, "Closing application...")
            Me.Close()
        End If

    End Sub

    Private Sub InitTimer()

        'initialize timer
        dTimer = New DispatcherTimer()
        ' 16 ms gives about 60 ticks a second, with one meter refresh per tick.
        dTimer.Interval = TimeSpan.FromMilliseconds(16)
        AddHandler dTimer.Tick, AddressOf dTimer_Tick
        dTimer.Start()

    End Sub

    Private Sub InitVUMeters()

        Dim cdefs() As ColumnDefinition
        Dim i As Integer

        If Not g Is Nothing Then
            ' Removing the old grid lets this run again after a channel change without stacking
            ' grids.
            phGrid.Children.Remove(g)
        End If

        'define grid
        g = New Grid()
        g.HorizontalAlignment = HorizontalAlignment.Stretch
        g.VerticalAlignment = VerticalAlignment.Stretch
        g.ShowGridLines = False

        Dim b As SolidColorBrush = New SolidColorBrush()
        b.Color = Color.FromRgb(0, 0, 0)
        g.Background = b

        phGrid.Children.Add(g)

        'column definitions
        ReDim cdefs(channels - 1)
        ' Default column definitions are equal star widths, so every channel gets the same share
        ' of the width.
        For i = 0 To channels - 1
            cdefs(i) = New ColumnDefinition()
            g.ColumnDefinitions.Add(cdefs(i))
        Next

        'initialize
        ReDim vu(channels - 1)
        For i = 0 To channels - 1
            vu(i) = New VUMeter()
            vu(i).SetValue(Grid.ColumnProperty, i)
            ' Each new meter takes the stored scaling at once, so a rebuild keeps the chosen
            ' scale.
            vu(i).LogScaling = My.Settings.LogScaling
            g.Children.Add(vu(i))
        Next

    End Sub


    Private Sub InitNotify()

        'Context Menu Icon
        n_Icon = New Forms.NotifyIcon()
        ' Clicking the tray icon raises the window.
        AddHandler n_Icon.Click, AddressOf BringToFront

        'Context Menu
        n_ContextMenuStrip = New Forms.ContextMenuStrip()

        'Create Menu
        n_cm_Locked = New Forms.ToolStripMenuItem("Locked", Nothing, AddressOf n_cm_Locked_Click, "Locked")
        n_ContextMenuStrip.Items.Add(n_cm_Locked)
        n_cm_StayOnTop = New Forms.ToolStripMenuItem("Stay On Top", Nothing, AddressOf n_cm_StayOnTop_Click, "Stay On Top")
        n_ContextMenuStrip.Items.Add(n_cm_StayOnTop)
        n_cm_Opacity = New Forms.ToolStripMenuItem("Set Opacity", Nothing, Nothing, "Set Opacity")

        ' Each opacity item shows a percent and carries the matching fraction in Tag, e.g. i = 4
        ' gives "50%" and 0.5; SetAllValuesContextMenu compares this Tag with My.Settings.Opacity
        ' to decide which item is checked.
        For i As Integer = 0 To 9
            Dim o_text As String
            o_text = CStr((i + 1) * 10) & "%"
            Dim o_value = CDbl(i + 1) / 10
            n_cm_Opacity_Values(i) = New Forms.ToolStripMenuItem(o_text, Nothing, AddressOf n_cm_Opacity_Click, o_text)
            n_cm_Opacity_Values(i).Tag = o_value
        Next
        n_cm_Opacity.DropDownItems.AddRange(n_cm_Opacity_Values)
        n_ContextMenuStrip.Items.Add(n_cm_Opacity)

        n_cm_Scaling = New Forms.ToolStripMenuItem("Scale", Nothing, Nothing, "Scale")
        n_cm_Scaling_Linear = New Forms.ToolStripMenuItem("Linear: 0-100% (10% steps)", Nothing, AddressOf n_cm_Scaling_Linear_Click, "Linear: 0-100% (10% steps)")
        n_cm_Scaling_Log = New Forms.ToolStripMenuItem("Logarithmic: dBFS (0db to -60db, 6db steps)", Nothing, AddressOf n_cm_Scaling_Log_Click, "Logarithmic: dBFS (0db to -60db, 6db steps)")
        n_cm_Scaling.DropDownItems.Add(n_cm_Scaling_Linear)
        n_cm_Scaling.DropDownItems.Add(n_cm_Scaling_Log)
        n_ContextMenuStrip.Items.Add(n_cm_Scaling)

        n_cm_Rotate = New Forms.ToolStripMenuItem("Rotate", Nothing, Nothing, "Rotate")
        n_cm_Rotate_Values(0) = New Forms.ToolStripMenuItem("0°", Nothing, AddressOf n_cm_Rotate_Click, "0°")
        ' Tags hold the angle as an Integer; the handlers convert it with CDbl before storing it
        ' in My.Settings.Rotate.
        n_cm_Rotate_Values(0).Tag = 0
        n_cm_Rotate_Values(1) = New Forms.ToolStripMenuItem("90°", Nothing, AddressOf n_cm_Rotate_Click, "90°")
        n_cm_Rotate_Values(1).Tag = 90
        n_cm_Rotate_Values(2) = New Forms.ToolStripMenuItem("180°", Nothing, AddressOf n_cm_Rotate_Click, "180°")
        n_cm_Rotate_Values(2).Tag = 180
        n_cm_Rotate_Values(3) = New Forms.ToolStripMenuItem("270°", Nothing, AddressOf n_cm_Rotate_Click, "270°")
        n_cm_Rotate_Values(3).Tag = 270
        n_cm_Rotate.DropDownItems.AddRange(n_cm_Rotate_Values)
        n_ContextMenuStrip.Items.Add(n_cm_Rotate)

        n_ContextMenuStrip.Items.Add(New Forms.ToolStripSeparator)

        n_cm_ListenToSource = New Forms.ToolStripMenuItem("Listen To Source", Nothing, AddressOf n_cm_ListenToSource_Click, "Listen To Source")
        n_ContextMenuStrip.Items.Add(n_cm_ListenToSource)

        n_ContextMenuStrip.Items.Add(New Forms.ToolStripSeparator)

        n_cm_Startup = New Forms.ToolStripMenuItem("Start Automatically", Nothing, AddressOf n_cm_Startup_Click, "Start Automatically")
        n_ContextMenuStrip.Items.Add(n_cm_Startup)

        n_cm_About = New Forms.ToolStripMenuItem("About", Nothing, AddressOf n_cm_About_Click, "About")
        n_ContextMenuStrip.Items.Add(n_cm_About)

        n_cm_Close = New Forms.ToolStripMenuItem("Exit", Nothing, AddressOf n_cm_Close_Click, "Exit")
        n_ContextMenuStrip.Items.Add(n_cm_Close)

        ' The relative path is resolved against the current working directory, so the icon file
        ' must be found there at startup.
        n_Icon.Icon = New System.Drawing.Icon("icon.ico")
        n_Icon.Visible = True
        n_Icon.Text = "VUMeters"
        n_Icon.ContextMenuStrip = n_ContextMenuStrip

    End Sub

    Private Sub BringToFront(sender As Object, e As EventArgs)

        'MainWindow.Activate() or MainWindow.Focus() do not work - workaround:
        If My.Settings.StayOnTop = True Then
            Me.Topmost = True
        Else
            ' Setting Topmost on and then off lifts the window above the others without leaving it
            ' pinned when Stay On Top is off.
            Me.Topmost = True
            Me.Topmost = False
        End If

        Me.Activate()
    End Sub

    Private Sub MainWindow_Deactivated(sender As Object, e As EventArgs) Handles Me.Deactivated
        'bring to front if closing a file dialog
        If My.Settings.StayOnTop = True Then
            ' Re-asserting Topmost on every deactivation keeps the pinned window above whatever
            ' took focus.
            Me.Topmost = True
        End If
    End Sub

    Private Sub phGrid_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles phGrid.MouseLeftButtonDown
        ' DragMove blocks until the mouse button is released, so the cursor reset and the save
        ' only run once the drag is over.
        System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.SizeAll
        DragMove()
        System.Windows.Input.Mouse.OverrideCursor = Nothing
        SaveWindowPositionSize()
    End Sub

    Private Sub MainWindow_LostFocusOrClosing(sender As Object, e As Object) Handles Me.LostFocus, Me.Closing
        ' Saving on focus loss and on closing also covers resizes made through the border, which
        ' do not pass through the drag handler.
        SaveWindowPositionSize()
    End Sub

    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Unregistering stops the enumerator from calling back into a closed window.
        de.UnregisterEndpointNotificationCallback(notificationClient)
        ' Any way of closing removes the tray icon, not only the two Exit items.
        n_Icon?.Dispose()
    End Sub

    Private Sub SaveWindowPositionSize()
        ' CInt rounds half to even, e.g. a width of 120.5 is stored as 120 and 121.5 as 122.
        My.Settings.FormHeight = CInt(Me.ActualHeight)
        My.Settings.FormWidth = CInt(Me.ActualWidth)
        My.Settings.FormTop = CInt(Me.Top)
        My.Settings.FormLeft = CInt(Me.Left)

        My.Settings.Save()

    End Sub
    Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        ' Any minimize or maximize is undone at once, so the window always stays in its normal
        ' placement.
        If Not Me.WindowState = WindowState.Normal Then Me.WindowState = WindowState.Normal
    End Sub

    Private Sub SetClickThrough()

        ' Locked mode pairs SetWindowExTransparent with a zero resize border, so the window cannot
        ' be resized; unlocked mode restores a 5-pixel border on every side.
        If My.Settings.Locked = True Then
            ws.SetWindowExTransparent()

            'disable rezising when Locked
            Dim chrome As WindowChrome = New WindowChrome()
            ' A caption height of 0 leaves no title-bar area, so moving the window goes through
            ' phGrid_MouseLeftButtonDown instead.
            chrome.CaptionHeight = 0
            chrome.ResizeBorderThickness = New Thickness(0, 0, 0, 0)
            WindowChrome.SetWindowChrome(Me, chrome)
        Else
            ws.SetWindowExOpaque()
            Dim chrome As WindowChrome = New WindowChrome()
            chrome.CaptionHeight = 0
            chrome.ResizeBorderThickness = New Thickness(5, 5, 5, 5)
            WindowChrome.SetWindowChrome(Me, chrome)
        End If

    End Sub

    Private Sub SetOpacity()
        Me.Opacity = My.Settings.Opacity
    End Sub

    Private Sub SetStayOnTop()
        Me.Topmost = My.Settings.StayOnTop
    End Sub

    Private Sub SetRotate()
        ' The rotation is a layout transform on phGrid, so 90 or 270 degrees swaps the grid's
        ' width and height in layout.
        Me.phGrid.LayoutTransform = New RotateTransform(My.Settings.Rotate)
    End Sub

    ''' <summary>
    ''' Brings both menus and the meters in line with My.Settings; every handler calls it last, so
    ''' it is the one place where a changed setting shows up in the UI.
    ''' </summary>
    Private Sub SetAllValuesContextMenu()

        ' One shortcut instance serves the Start Automatically check in both the window menu and
        ' the tray menu.
        Dim shortcut As StartupShortcut = New StartupShortcut

        'log scaling
        For Each v As VUMeter In vu
            ' This loop is how a scaling change reaches the meters; the scaling click handlers
            ' only save the setting and call this method.
            v.LogScaling = My.Settings.LogScaling
        Next

        'For each contextmenu entry
        For Each m As MenuItem In phGrid.ContextMenu.Items.OfType(Of MenuItem)
            Select Case m.Name
                Case "cmListenToSource"
                    m.IsChecked = My.Settings.ListenToSource

                Case "cmRotate"
                    For Each m_sub As MenuItem In m.Items
                        ' Tags are converted with CDbl, so a stored angle of 90.0 matches an item
                        ' tagged 90.
                        If CDbl(m_sub.Tag) = My.Settings.Rotate Then
                            m_sub.IsChecked = True
                        Else
                            m_sub.IsChecked = False
                        End If
                    Next

                Case "cmOpacity"
                    For Each m_sub As MenuItem In m.Items
                        If CDbl(m_sub.Tag) = My.Settings.Opacity Then
                            m_sub.IsChecked = True
                        Else
                            m_sub.IsChecked = False
                        End If
                    Next

                Case "cmStartup"
                    If shortcut.Exists Then
                        m.IsChecked = True
                    Else
                        m.IsChecked = False
                    End If

                Case "cmLocked"
                    m.IsChecked = My.Settings.Locked

                Case "cmStayOnTop"
                    m.IsChecked = My.Settings.StayOnTop

                Case "cmScaling"
                    For Each m_sub As MenuItem In m.Items
                        Select Case m_sub.Name
                            Case "cmScalingLog"
                                m_sub.IsChecked = My.Settings.LogScaling
                            Case "cmScalingLinear"
                                m_sub.IsChecked = Not My.Settings.LogScaling
                        End Select
                    Next

            End Select
        Next

        'for each notify menu entry
        n_cm_Locked.Checked = My.Settings.Locked
        n_cm_StayOnTop.Checked = My.Settings.StayOnTop
        n_cm_ListenToSource.Checked = My.Settings.ListenToSource
        ' One opacity item ends up checked when the stored value equals one of the ten tags;
        ' otherwise none is.
        For Each n_i In n_cm_Opacity_Values
            If CDbl(n_i.Tag) = My.Settings.Opacity Then
                n_i.Checked = True
            Else
                n_i.Checked = False
            End If
        Next
        For Each n_i In n_cm_Rotate_Values
            If CDbl(n_i.Tag) = My.Settings.Rotate Then
                n_i.Checked = True
            Else
                n_i.Checked = False
            End If
        Next
        n_cm_Scaling_Linear.Checked = Not My.Settings.LogScaling
        n_cm_Scaling_Log.Checked = My.Settings.LogScaling
        If shortcut.Exists Then
            n_cm_Startup.Checked = True
        Else
            n_cm_Startup.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Toggles the startup shortcut; the check mark is afterwards re-read from Exists rather than
    ''' tracked separately.
    ''' </summary>
    Private Sub StartupShortcutFlip()
        Dim shortcut As StartupShortcut = New StartupShortcut()
        If shortcut.Exists Then
            shortcut.Remove()
        Else
            shortcut.Add()
        End If
    End Sub

    ''' <summary>
    ''' Each tick samples the current device's peaks and pushes them to the meters; the device swap
    ''' and the channel check run first, so the render loop always indexes within vu.
    ''' </summary>
    Private Sub dTimer_Tick(sender As Object, e As EventArgs)

        Try

            'to properly change output device - stop and wait 2 seconds after detected, then proceed
            If newDefaultPlaybackDeviceDetected Then
                ' The timer is stopped while the UI thread sleeps for 2 seconds, giving the new
                ' default device time to settle before it is fetched.
                dTimer.Stop()
                System.Threading.Thread.Sleep(2000)
                device = de.GetDefaultAudioEndpoint(DataFlow.Render, Role.Multimedia)
                newDefaultPlaybackDeviceDetected = False
                dTimer.Start()
            End If

            'Check number of channels
            If Not device.AudioMeterInformation.PeakValues.Count = channels Then
                dTimer.Stop()
                channels = device.AudioMeterInformation.PeakValues.Count
                InitVUMeters()
                dTimer.Start()
                Exit Sub
            End If

            ' MasterVolumeLevelScalar runs from 0 to 1.
            Dim volLev As Single = device.AudioEndpointVolume.MasterVolumeLevelScalar

            Dim p As AudioMeterInformationChannels = device.AudioMeterInformation.PeakValues

            'if Listen To Source is enabled, render as if unity volume
            If My.Settings.ListenToSource = True Then volLev = 1

            'render meters
            For i As Integer = 0 To channels - 1
                ' The shown level is peak times volume: a peak of 0.8 at volume 0.5 shows 0.4,
                ' while with Listen To Source on it shows 0.8.
                vu(i).Level = p(i) * volLev
            Next
        Catch ex As Exception
            ' Any failure, such as a device that vanished, stops the timer, so the meters stay
            ' frozen until restart.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "No longer able to read from default audio device. Please restart.")
            dTimer.Stop()
        End Try

    End Sub

    'Default output device changed event
    Private Sub NewDefaultPlaybackDevice(ByVal defaultDeviceId As String)

        ' Only a flag is set here, leaving the device swap to dTimer_Tick.
        newDefaultPlaybackDeviceDetected = True
        newDefaultPlaybackDeviceDetectedTime = Now
    End Sub


    'Context menu functions
    Private Sub cmListenToSource_Click(sender As Object, e As EventArgs)
        ' The new value is read from IsChecked after the click, so this expects the item to toggle
        ' its own check before Click runs.
        Dim sendingMenuItem As MenuItem = TryCast(sender, MenuItem)
        My.Settings.ListenToSource = sendingMenuItem.IsChecked
        My.Settings.Save()
        SetAllValuesContextMenu()
    End Sub
    Private Sub cmScalingLog_Click(sender As Object, e As EventArgs)
        ' No meter update is needed here, because SetAllValuesContextMenu copies the new
        ' LogScaling to every meter.
        My.Settings.LogScaling = True
        My.Settings.Save()
        SetAllValuesContextMenu()
    End Sub
    Private Sub cmScalingLinear_Click(sender As Object, e As EventArgs)
        My.Settings.LogScaling = False
        My.Settings.Save()
        SetAllValuesContextMenu()
    End Sub
    Private Sub cmOpacity_Click(sender As Object, e As EventArgs)
        ' The item's Tag holds the fraction to store, e.g. 0.5.
        My.Settings.Opacity = CDbl(TryCast(sender, MenuItem).Tag)
        My.Settings.Save()
        SetOpacity()
        SetAllValuesContextMenu()
    End Sub
    Private Sub cmRotate_Click(sender As Object, e As EventArgs)
        My.Settings.Rotate = CDbl(TryCast(sender, MenuItem).Tag)
        My.Settings.Save()
        SetRotate()
        SetAllValuesContextMenu()
    End Sub
    Private Sub cmLocked_Click(sender As Object, e As EventArgs)
        Dim sendingMenuItem As MenuItem = TryCast(sender, MenuItem)
        My.Settings.Locked = sendingMenuItem.IsChecked
        My.Settings.Save()
        SetClickThrough()
        SetAllValuesContextMenu()
    End Sub
    Private Sub cmStayOnTop_Click(sender As Object, e As EventArgs)
        Dim sendingMenuItem As MenuItem = TryCast(sender, MenuItem)
        My.Settings.StayOnTop = sendingMenuItem.IsChecked
        My.Settings.Save()
        SetStayOnTop()
        SetAllValuesContextMenu()
    End Sub
    Private Sub cmStartup_Click(sender As Object, e As EventArgs)
        StartupShortcutFlip()
        SetAllValuesContextMenu()
    End Sub
    Private Sub cmAbout_Click(sender As Object, e As EventArgs)
        ' Topmost is dropped while the modal About box is open so that it is not covered, then
        ' restored from the setting after ShowDialog returns.
        Me.Topmost = False
        Dim aboutbox As AboutBox1 = New AboutBox1
        aboutbox.ShowDialog()
        SetStayOnTop()
    End Sub
    Private Sub cmClose_Click(sender As Object, e As EventArgs)
        ' The tray icon is disposed before closing, so it leaves the tray at once.
        n_Icon.Dispose()
        Me.Close()
    End Sub

    'Context Menu (notify icon) Functions
    Private Sub n_cm_Locked_Click(sender As Object, e As EventArgs)
        Dim sendingMenuItem As Forms.ToolStripMenuItem = TryCast(sender, Forms.ToolStripMenuItem)
        ' Tray items do not set CheckOnClick, so Checked still holds the old state and Not gives
        ' the new value.
        My.Settings.Locked = Not sendingMenuItem.Checked
        My.Settings.Save()
        SetClickThrough()
        SetAllValuesContextMenu()
    End Sub
    Private Sub n_cm_StayOnTop_Click(sender As Object, e As EventArgs)
        Dim sendingMenuItem As Forms.ToolStripMenuItem = TryCast(sender, Forms.ToolStripMenuItem)
        My.Settings.StayOnTop = Not sendingMenuItem.Checked
        My.Settings.Save()
        SetStayOnTop()
        SetAllValuesContextMenu()
    End Sub
    Private Sub n_cm_Scaling_Log_Click(sender As Object, e As EventArgs)
        My.Settings.LogScaling = True
        My.Settings.Save()
        SetAllValuesContextMenu()
    End Sub
    Private Sub n_cm_Scaling_Linear_Click(sender As Object, e As EventArgs)
        My.Settings.LogScaling = False
        My.Settings.Save()
        SetAllValuesContextMenu()
    End Sub
    Private Sub n_cm_ListenToSource_Click(sender As Object, e As EventArgs)
        Dim sendingMenuItem As Forms.ToolStripMenuItem = TryCast(sender, Forms.ToolStripMenuItem)
        ' Uses the same inversion of Checked as n_cm_Locked_Click.
        My.Settings.ListenToSource = Not sendingMenuItem.Checked
        My.Settings.Save()
        SetAllValuesContextMenu()
    End Sub
    Private Sub n_cm_Opacity_Click(sender As Object, e As EventArgs)
        Dim sendingMenuItem As Forms.ToolStripMenuItem = TryCast(sender, Forms.ToolStripMenuItem)
        ' Tag was set to the fraction in InitNotify, e.g. 0.3 for the 30% item.
        My.Settings.Opacity = CDbl(sendingMenuItem.Tag)
        My.Settings.Save()
        SetOpacity()
        SetAllValuesContextMenu()
    End Sub
    Private Sub n_cm_Rotate_Click(sender As Object, e As EventArgs)
        Dim sendingMenuItem As Forms.ToolStripMenuItem = TryCast(sender, Forms.ToolStripMenuItem)
        ' Tag holds the Integer angle, widened to Double for the setting.
        My.Settings.Rotate = CDbl(sendingMenuItem.Tag)
        My.Settings.Save()
        SetRotate()
        SetAllValuesContextMenu()
    End Sub
    Private Sub n_cm_Startup_Click(sender As Object, e As EventArgs)
        StartupShortcutFlip()
        SetAllValuesContextMenu()
    End Sub
    Private Sub n_cm_About_Click(sender As Object, e As EventArgs)
        ' Same Topmost handling as cmAbout_Click.
        Me.Topmost = False
        Dim aboutbox As AboutBox1 = New AboutBox1
        aboutbox.ShowDialog()
        SetStayOnTop()
    End Sub
    Private Sub n_cm_Close_Click(sender As Object, e As EventArgs)
        n_Icon.Dispose()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Adapter for the audio endpoint notification interface that forwards only default-device
    ''' changes as a .NET event; every other callback is ignored.
    ''' </summary>
    Public Class NotificationClientImplementation
        Implements IMMNotificationClient

        Public Event DefaultOutputDeviceChanged(ByVal defaultDeviceId As String)

        Private Sub OnDeviceStateChanged(deviceId As String, newState As DeviceState) Implements IMMNotificationClient.OnDeviceStateChanged
        End Sub

        Private Sub OnDeviceAdded(pwstrDeviceId As String) Implements IMMNotificationClient.OnDeviceAdded
        End Sub

        Private Sub OnDeviceRemoved(deviceId As String) Implements IMMNotificationClient.OnDeviceRemoved
        End Sub

        Private Sub OnDefaultDeviceChanged(flow As DataFlow, deviceRole As Role, defaultDeviceId As String) Implements IMMNotificationClient.OnDefaultDeviceChanged
            ' Only the render flow with the Multimedia role matches the endpoint MainWindow opens,
            ' so changes for capture devices or other roles raise nothing.
            If flow = DataFlow.Render And deviceRole = Role.Multimedia Then
                RaiseEvent DefaultOutputDeviceChanged(defaultDeviceId)
            End If

        End Sub

        Private Sub OnPropertyValueChanged(pwstrDeviceId As String, key As PropertyKey) Implements IMMNotificationClient.OnPropertyValueChanged
        End Sub
    End Class

End Class
