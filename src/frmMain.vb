' Keeps a small window that mirrors a pixel strip from a chosen client window, either as a live
' DWM thumbnail or as a bitmap captured with PrintWindow, depending on the highQuality setting.
' The client process is picked on load when exactly one qualifies, or from a menu that
' listProcesses rebuilds each time it opens. A timer calls updBar, which runs getHealthbar on a
' worker thread, draws the strip into the window icon, and then either refreshes the thumbnail or
' replaces it with the bitmap background. AltPP and the thumb handle are shared by all these
' paths, and setupThumb has to run after AltPP changes for the thumbnail to follow the new window.
' Dragging the form moves it, and releasing the button focuses the client again.
Imports System.Drawing.Drawing2D
Imports System.Text
Imports Microsoft.WindowsAPICodePack.Taskbar


Public Class frmMain
    ''' <summary>
    ''' The client process being mirrored, or Nothing when none is chosen; the capture, the
    ''' thumbnail and the title all read it.
    ''' </summary>
    Private AltPP As Process = Nothing
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)>
    Private Shared Sub GetClassName(ByVal hWnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Integer)
    End Sub
    ''' <summary>
    ''' True only between a left-button press and its release, so mouse moves drag the form only
    ''' while the button is held.
    ''' </summary>
    Public MoveForm As Boolean
    Public MoveForm_MousePosition As Point
    ''' <summary>
    ''' DWM thumbnail handle, zero until setupThumb registers one; every register and unregister
    ''' call goes through this one field.
    ''' </summary>
    Private thumb As IntPtr = IntPtr.Zero
    Private paneOpen As Boolean = False
    ''' <summary>
    ''' Icon of the running executable, put back as the window icon whenever no strip could be
    ''' captured.
    ''' </summary>
    Private MeIcon As Icon = Icon.ExtractAssociatedIcon(Environment.GetCommandLineArgs()(0))

    Private Sub MyBase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Mono scales the form by its own font and regrows it when the bound Location is applied.
        Me.ClientSize = New Size(155, 30)
        ' Auto-selection happens only when the choice is unambiguous; with zero or several
        ' candidates AltPP stays Nothing until the user picks one.
        Dim possiblePP As List(Of Process) = listProcesses()
        If possiblePP.Count = 1 Then
            AltPP = possiblePP.Item(0)
        End If
        ' setupThumb registers nothing while AltPP is Nothing, so this only sets up a thumbnail
        ' after the auto-selection above.
        setupThumb()
        handleGrouping()
    End Sub

    Private Sub SelectAlt_Click(sender As ToolStripMenuItem, e As EventArgs) Handles SomeoneToolStripMenuItem.Click
        AltPP = Nothing
        ' Any other item is matched against window titles of the form "<item text> - ...", and if
        ' several match, the last one wins.
        If sender.Text IsNot "Someone" Then
            For Each client As Process In listProcesses()
                If client.MainWindowTitle.StartsWith(sender.Text + " - ") Then
                    AltPP = client
                End If
            Next
        End If
        If AltPP IsNot Nothing Then
            setupThumb()
        Else
            ' No match leaves thumb registered to the old window, so it is dropped here; the form
            ' then shows nothing until a client is picked.
            DwmUnregisterThumbnail(thumb)
        End If
    End Sub

    Private Sub SelectAltToolStripMenuItem_DropDownOpening(sender As Object, e As EventArgs) Handles SelectAltToolStripMenuItem.DropDownOpening
        ' The menu is rebuilt on every open, so it reflects processes that started or exited since
        ' the last time.
        SelectAltToolStripMenuItem.DropDownItems.Clear()
        Dim someoneItem = New ToolStripMenuItem("Someone")
        Dim someoneChecked As Boolean = True
        AddHandler someoneItem.Click, AddressOf SelectAlt_Click
        SelectAltToolStripMenuItem.DropDownItems.Add(someoneItem)
        For Each client As Process In listProcesses().OrderBy(Function(p) p.MainWindowTitle)
            Dim clientItem = New ToolStripMenuItem(client.Name())
            AddHandler clientItem.Click, AddressOf SelectAlt_Click
            SelectAltToolStripMenuItem.DropDownItems.Add(clientItem)

            clientItem.Image = client.GetIcon(False)?.ToBitmap()

            ' AltPP?.Id is Nothing when no client is chosen, which never equals a real Id, so only
            ' "Someone" stays checked.
            If client.Id = AltPP?.Id Then
                clientItem.Checked = True
                someoneChecked = False
            Else
                clientItem.Checked = False
            End If
        Next
        someoneItem.Checked = someoneChecked
        ' This also happens when AltPP is set but its process is no longer listed; AltPP itself is
        ' kept, and only the thumbnail is dropped.
        If someoneChecked Then
            DwmUnregisterThumbnail(thumb)
        End If
    End Sub

    Public Function listProcesses() As List(Of System.Diagnostics.Process)
        Dim pps As New List(Of Process)

        ' Candidates come from processes with either of two executable names; both filters below
        ' must pass for one to be listed.
        For Each p As Process In System.Diagnostics.Process.GetProcessesByName("new").Concat(System.Diagnostics.Process.GetProcessesByName("moac"))
            If Not p.MainWindowTitle.StartsWith("Someone") Then
                ' The window class check keeps only processes whose main window has this exact
                ' class; a process without a main window gets a zero handle and fails it.
                If GetWindowClass(p.MainWindowHandle) = "MAINWNDMOAC" Then
                    pps.Add(p)
                End If
            End If
        Next
        Return pps
    End Function
#Region "Borderless Window"
    ''' <summary>
    ''' Field order follows the native thumbnail properties struct. Each Rectangle is read natively
    ''' as left, top, right and bottom, so its Width and Height fields act as right and bottom
    ''' coordinates.
    ''' </summary>
    Public Structure DWM_THUMBNAIL_PROPERTIES
        Public dwFlags As DwmThumbnailFlags
        Public rcDestination As Rectangle
        Public rcSource As Rectangle
        Public opacity As Byte
        Public fVisible As Boolean
        Public fSourceClientAreaOnly As Boolean
    End Structure

    ''' <summary>
    ''' Bits for dwFlags; DWM reads only the properties whose bits are set, and both setupThumb and
    ''' updBar set all five.
    ''' </summary>
    <Flags>
    Public Enum DwmThumbnailFlags As UInteger
        DWM_TNP_RECTDESTINATION = &H1
        DWM_TNP_RECTSOURCE = &H2
        DWM_TNP_OPACITY = &H4
        DWM_TNP_VISIBLE = &H8
        DWM_TNP_SOURCECLIENTAREAONLY = &H10
    End Enum


    Public Declare Function DwmRegisterThumbnail Lib "dwmapi.dll" (ByVal Dest As IntPtr, ByVal Src As IntPtr, ByRef Thumb As IntPtr) As Integer

    Public Declare Function DwmUpdateThumbnailProperties Lib "dwmapi.dll" (ByVal hThumbnail As IntPtr, ByRef props As DWM_THUMBNAIL_PROPERTIES) As Integer

    Public Declare Function DwmUnregisterThumbnail Lib "dwmapi.dll" (ByVal Thumb As IntPtr) As Integer
#End Region

    Public Function GetWindowClass(hwnd As IntPtr) As String
        ' The buffer holds 256 characters and the same count is passed in, so longer class names
        ' are cut off instead of overrunning the buffer.
        Dim lpClassName As New StringBuilder("", 256)
        GetClassName(hwnd, lpClassName, 256)
        Return lpClassName.ToString()
    End Function

    Public Sub MoveForm_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        If e.Button = MouseButtons.Left Then
            MoveForm = True
            MoveForm_MousePosition = e.Location
        End If
    End Sub

    Public Sub MoveForm_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If MoveForm Then
            ' e.Location is relative to the form, so the form shifts by how far the cursor moved
            ' from the press point. For example, a press at (10,5) and a move to (14,5) shift the
            ' form 4 pixels right, and the cursor is back at (10,5) relative to it.
            Me.Location += e.Location - MoveForm_MousePosition
        End If
    End Sub

    Public Sub MoveForm_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        If e.Button = MouseButtons.Left Then
            MoveForm = False
            If AltPP IsNot Nothing Then
                ' AppActivate would throw for a process that has exited, so it is skipped in that
                ' case.
                If Not AltPP.HasExited Then
                    ' focus on the client window when it's moved out of the way
                    AppActivate(AltPP.Id)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' In thumbnail mode this replaces any existing thumbnail with one from AltPP's current main
    ''' window; in bitmap mode it only removes the thumbnail, because updBar paints the background
    ''' instead.
    ''' </summary>
    Private Sub setupThumb()
        If Not My.Settings.highQuality Then
            ' Use DWM thumbnail
            Dim props As DWM_THUMBNAIL_PROPERTIES
            props.dwFlags = DwmThumbnailFlags.DWM_TNP_RECTDESTINATION _
                Or DwmThumbnailFlags.DWM_TNP_RECTSOURCE _
                Or DwmThumbnailFlags.DWM_TNP_OPACITY _
                Or DwmThumbnailFlags.DWM_TNP_VISIBLE _
                Or DwmThumbnailFlags.DWM_TNP_SOURCECLIENTAREAONLY
            props.opacity = 255
            props.fVisible = True
            ' Read natively as left 388, top 205, right 413 and bottom 208, this is a 25 by 3
            ' pixel source area (413-388 and 208-205), the same block that getHealthbar samples.
            props.rcSource = New Rectangle(388, 205, 413, 208)
            props.rcDestination = New Rectangle(0, 0, Me.Width, Me.Height)
            props.fSourceClientAreaOnly = True
            If AltPP IsNot Nothing Then
                ' Unregistering first keeps at most one thumbnail alive when the selected client
                ' changes.
                DwmUnregisterThumbnail(thumb)
                DwmRegisterThumbnail(Me.Handle, AltPP.MainWindowHandle, thumb)
                DwmUpdateThumbnailProperties(thumb, props)
            End If
        Else
            DwmUnregisterThumbnail(thumb)
        End If
    End Sub
    Private Async Sub updBar()
        Dim result As Bitmap = Nothing
        ' The capture and the pixel scan run off the UI thread. updBar is Async Sub and is not
        ' awaited, so a later tick can start another scan before this one finishes; each scan
        ' keeps its own rows.
        Await Task.Run(Sub() result = getHealthbar())

        If result IsNot Nothing Then
            ' The strip is scaled into a 32 by 16 band starting at y=8, centered vertically in a
            ' 32 by 32 transparent icon.
            Using iconBitmap As Bitmap = New Bitmap(32, 32)
                Using graphic As Graphics = Graphics.FromImage(iconBitmap)
                    graphic.Clear(Color.Transparent)
                    graphic.DrawImage(result, New Rectangle(0, 8, 32, 16))

                    Dim ico As Icon = Icon.FromHandle(iconBitmap.GetHicon())
                    Me.Icon = ico
                    DestroyIcon(ico.Handle) 'Very important, without this will be a big memory leak.
                    ico.Dispose()
                End Using
            End Using
        Else
            Me.Icon = Me.MeIcon
        End If

        ' The thumbnail destination is recomputed on every tick, so it keeps filling the form if
        ' the form is resized.
        If Not My.Settings.highQuality Then
            ' this is mostly hidden by the procbar but might well help if some software on top overlaps the bar
            Dim props As DWM_THUMBNAIL_PROPERTIES
            props.dwFlags = DwmThumbnailFlags.DWM_TNP_RECTDESTINATION _
                Or DwmThumbnailFlags.DWM_TNP_RECTSOURCE _
                Or DwmThumbnailFlags.DWM_TNP_OPACITY _
                Or DwmThumbnailFlags.DWM_TNP_VISIBLE _
                Or DwmThumbnailFlags.DWM_TNP_SOURCECLIENTAREAONLY
            props.opacity = 255
            props.fVisible = True
            props.rcSource = New Rectangle(388, 205, 413, 208)
            props.rcDestination = New Rectangle(0, 0, Me.Width, Me.Height)
            props.fSourceClientAreaOnly = True
            DwmUpdateThumbnailProperties(thumb, props)
            ' In thumbnail mode the captured bitmap was only needed for the icon and is released
            ' here.
            result?.Dispose()
        Else
            DwmUnregisterThumbnail(thumb)
            Me.BackgroundImage?.Dispose()
            ' In bitmap mode the form takes ownership of result, and the previous background is
            ' disposed first so each tick leaves only one bitmap alive.
            Me.BackgroundImage = result
        End If
    End Sub

#Region "Get Window Screenshot"
    <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function PrintWindow(ByVal hwnd As IntPtr,
                     ByVal hDC As IntPtr, ByVal nFlags As UInt32) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("user32.dll")>
    Private Shared Function GetClientRect(ByVal hWnd As IntPtr, ByRef lpRect As System.Drawing.Rectangle) As Boolean
    End Function
#End Region

    ''' <summary>
    ''' Returns Nothing when there is no client, the client area is empty, or anything throws, for
    ''' example reading MainWindowHandle from a process that has exited; callers treat Nothing as
    ''' "no capture".
    ''' </summary>
    Public Function getClientBitmap() As Bitmap
        Try
            If Me.AltPP Is Nothing Then
                Return Nothing
            End If

            Dim rc As Rectangle
            ' A client rectangle always has left and top of 0, so the right and bottom values land
            ' in Width and Height and give the client size directly.
            If Not GetClientRect(Me.AltPP.MainWindowHandle, rc) Then
                Return Nothing
            End If

            If rc.Width = 0 OrElse rc.Height = 0 Then
                Return Nothing
            End If

            Dim bmp As New Bitmap(rc.Width, rc.Height)

            Using memoryGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                Dim dc As IntPtr
                Try
                    dc = memoryGraphics.GetHdc()
                Catch ex As Exception
                    Return Nothing
                End Try
                ' Flag 1 asks PrintWindow for the client area only, which matches the
                ' client-relative coordinates getHealthbar samples.
                PrintWindow(Me.AltPP.MainWindowHandle, dc, 1)
                memoryGraphics.ReleaseHdc()
            End Using
            Return bmp
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Samples up to three 25-pixel rows starting at (388,205) and scales the usable rows to width
    ''' x height. With the defaults, 25x3 becomes 75x15, which is 3x wide and 5x tall. This runs on
    ''' a worker thread from updBar, so the write to paneOpen happens off the UI thread.
    ''' </summary>
    Public Function getHealthbar(Optional ByVal width As Integer = 75, Optional ByVal height As Integer = 15) As Bitmap
        ' Rows that pass the scan are stretched over this whole width by height bitmap. With the
        ' defaults, a 25 by 2 result becomes 3x wide and 7.5x tall.
        Dim bmp As New Bitmap(width, height)
        Dim rows As Integer = 3
        Using memoryGraphics As Graphics = Graphics.FromImage(bmp)
            Using screen As Bitmap = getClientBitmap()
                If screen Is Nothing Then
                    memoryGraphics.Dispose()
                    bmp.Dispose()
                    Return Nothing
                End If

                ' The sampling column starts at 388 and moves to 498 if the first row looks
                ' covered; rows 1 and 2 and the final copy all use the moved column.
                Dim x As Integer = 388
                Dim invalidPxls As Integer
                Dim black As Integer = 0
                For j = 0 To 2
                    invalidPxls = 0
                    black = 0
                    For i = 0 To 24
                        Dim col = screen.GetPixel(x + i, 205 + j).ToArgb()

                        If col = -16777216 Or col = -16776192 Then
                            black += 1
                        End If

                        If Not validColors.Contains(col) Then
                            invalidPxls += 1
                        End If
                        ' On row 0, either a second invalid pixel or 25 pixels of the two values
                        ' counted as black is taken to mean the pane is open. black is then reset
                        ' so that the check after this loop does not also reject row 0.
                        If j = 0 Then
                            If invalidPxls > 1 Or black = 25 Then
                                paneOpen = True
                                black = 0
                                x += 110
                                Exit For
                            Else
                                paneOpen = False
                            End If
                        End If
                        ' On rows 1 and 2, five invalid pixels are enough to stop scanning the
                        ' row, and that row is then cut off below.
                        If invalidPxls >= 5 Then
                            Exit For
                        End If

                    Next
                    ' The copied height ends at the first rejected row, so only the rows above it
                    ' survive.
                    If invalidPxls >= 5 Or black = 25 Then
                        ' Math.Min keeps the earliest rejection, so a bad row 1 cuts the copy to
                        ' one row even if row 2 is fine. If row 0 is rejected, rows becomes 0 and
                        ' the source rectangle has no height.
                        rows = Math.Min(rows, j)
                    End If
                Next

                ' Nearest-neighbour sampling with half-pixel offset keeps each sampled pixel as a
                ' crisp solid block instead of blurring neighbouring colours.
                memoryGraphics.InterpolationMode = InterpolationMode.NearestNeighbor
                memoryGraphics.PixelOffsetMode = PixelOffsetMode.Half

                memoryGraphics.DrawImage(screen, New Rectangle(0, 0, bmp.Width, bmp.Height), New Rectangle(x, 205, 25, rows), GraphicsUnit.Pixel)
            End Using
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' ARGB values a sampled pixel may have and still count as valid; the two values counted as
    ''' black are included, so a black pixel is not also counted as invalid.
    ''' </summary>
    Private Shared ReadOnly validColors As Integer() = {-65536, -64512, -34007, -33495, -14058497, -14057985, -16777216, -16776192, -1}

    Private Sub QuitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QuitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub SettingsToolStripMenuItem_DropDownOpening(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.DropDownOpening
        TopMostToolStripMenuItem.Checked = My.Settings.TopMost
        QualityToolStripMenuItem.Checked = My.Settings.highQuality
        ' Grouping control needs the taskbar API, so the item is greyed out where it is
        ' unsupported, but its check mark still shows the stored setting.
        If TaskbarManager.IsPlatformSupported Then
            DisableGroupingToolStripMenuItem.Enabled = True
        Else
            DisableGroupingToolStripMenuItem.Enabled = False
        End If
        DisableGroupingToolStripMenuItem.Checked = My.Settings.disableGrouping
    End Sub

    Private Sub TopMostToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TopMostToolStripMenuItem.Click
        My.Settings.TopMost = Not My.Settings.TopMost
        ' Mono's binding doesn't follow the setting's PropertyChanged, so the form is set too.
        Me.TopMost = My.Settings.TopMost
    End Sub

    Private Sub QualityToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QualityToolStripMenuItem.Click
        My.Settings.highQuality = Not My.Settings.highQuality
        ' Switching back to thumbnail mode re-registers the thumbnail; in either direction updBar
        ' then refreshes at once instead of waiting for the next tick.
        If Not My.Settings.highQuality Then
            setupThumb()
        End If
        updBar()
    End Sub

    Private Sub DisableGroupingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DisableGroupingToolStripMenuItem.Click
        My.Settings.disableGrouping = Not My.Settings.disableGrouping
        handleGrouping()
    End Sub

    Private Sub handleGrouping()
        If TaskbarManager.IsPlatformSupported Then
            If My.Settings.disableGrouping Then
                ' A fresh random application id on each call keeps this window out of any taskbar
                ' group, while the fixed id below groups all instances together.
                TaskbarManager.Instance.SetApplicationIdForSpecificWindow(Me.Handle, System.Guid.NewGuid().ToString())
            Else
                TaskbarManager.Instance.SetApplicationIdForSpecificWindow(Me.Handle, "GiantHealthBar")
            End If
        End If
    End Sub

    Private Sub tmrTick_Tick(sender As Object, e As EventArgs) Handles tmrTick.Tick
        updBar()
        ' AltName is Nothing when no client is chosen, and VB's string = treats Nothing as equal
        ' to String.Empty, so the title falls back to the default name.
        Dim AltName As String = AltPP?.Name()
        If AltName = String.Empty Then
            ' The title is assigned only when it differs, so ticks that change nothing do not set
            ' Text again.
            If Not Me.Text = "GiantHealthBar" Then
                Me.Text = "GiantHealthBar"
            End If
        Else
            If Not Me.Text = AltName Then
                Me.Text = AltName
            End If
        End If
    End Sub
End Class
