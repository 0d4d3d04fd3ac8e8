' Tests of frmMain, driven through its menu, timer and mouse handlers as the program joins
' them. Settings are shared by the whole run and saved between runs, so each check is relative.
Public Class FrmMainTests

    ''' <summary>
    ''' Show raises Load, and the 50 ms pump lets the queued messages and the first timer ticks run
    ''' before any test looks at the form.
    ''' </summary>
    Private Shared Function ShowMain() As frmMain
        Dim f As New frmMain()
        f.Show()
        Pump(50)
        Return f
    End Function

    ' Runs the message loop, so the timer ticks and updBar's continuations come back.
    Private Shared Sub Pump(ms As Integer)
        ' Each pass handles the queued messages and then sleeps 5 ms, so a call lasts at least ms
        ' milliseconds without a busy spin.
        Dim sw = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
    End Sub

    ' Opens the right-click menu and one of its entries, as a right click and a hover do.
    Private Shared Function Open(f As frmMain, menu As ToolStripMenuItem) As ToolStripItemCollection
        ' The context menu is shown at the form's top-left corner first, so the entry's drop-down
        ' opens under a shown menu.
        f.ctMenu.Show(f, Point.Empty)
        menu.ShowDropDown()
        ' The live collection is returned, so callers can index it by position or, as the settings
        ' test does, by the item's Name.
        Return menu.DropDownItems
    End Function

    <Fact>
    Public Sub StartShowsTheBorderlessWindowWithItsMenu()
        Using f = ShowMain()
            Assert.Equal("GiantHealthBar", f.Text)
            Assert.Equal(FormBorderStyle.None, f.FormBorderStyle)
            Assert.Equal(New Size(155, 30), f.ClientSize)
            Assert.Equal({"Select Alt", "Settings", "Quit"}, f.ctMenu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
            Assert.All(f.ctMenu.Items.Cast(Of ToolStripItem), Sub(i) Assert.NotNull(i.Image))
        End Using
    End Sub

    <Fact>
    Public Sub SelectAltWithNoClientListsOnlySomeoneChecked()
        Using f = ShowMain()
            ' With no client process running, the only alt entry is the checked placeholder
            ' "Someone".
            Dim items = Open(f, f.SelectAltToolStripMenuItem)
            Assert.Equal("Someone", Assert.Single(items.Cast(Of ToolStripMenuItem)).Text)
            Assert.True(CType(items(0), ToolStripMenuItem).Checked)
            items(0).PerformClick()
            ' The menu is hidden and reopened, so the check is read from a new opening and not
            ' from the click.
            f.SelectAltToolStripMenuItem.HideDropDown()
            Assert.True(CType(Open(f, f.SelectAltToolStripMenuItem)(0), ToolStripMenuItem).Checked)
        End Using
    End Sub

    <Fact>
    Public Sub AutoPickLeavesAProcessNamedNewAloneWhenItsWindowIsNotTheClients()
        ' A GUID in "N" form makes the folder unique, so repeated runs don't share a path.
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "ghb-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        ' Copying sleep under the name "new" creates a process with that name and no window; the
        ' argument 30 keeps it alive longer than the test.
        IO.File.Copy("/bin/sleep", IO.Path.Combine(dir, "new"))
        Using other = Process.Start(IO.Path.Combine(dir, "new"), "30")
            Try
                Using f = ShowMain()
                    ' 300 ms gives the timer several ticks to try to pick the process up.
                    Pump(300)
                    Assert.Equal("GiantHealthBar", f.Text)
                    Assert.Equal("Someone", Assert.Single(Open(f, f.SelectAltToolStripMenuItem).Cast(Of ToolStripItem)).Text)
                End Using
            Finally
                ' The process is killed before the folder is deleted, so its program file is no
                ' longer running.
                other.Kill()
                IO.Directory.Delete(dir, True)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub HealthBarTickWithNoClientBringsBackTheOwnIconInBothModes()
        Using f = ShowMain()
            ' The settings instance is shared with the other tests and is not reset afterwards.
            GHB.My.Settings.highQuality = False
            ' SystemIcons.Error marks the icon, so NotSame proves that a tick replaced it.
            f.Icon = SystemIcons.Error
            Pump(300)
            Assert.NotSame(SystemIcons.Error, f.Icon)

            GHB.My.Settings.highQuality = True
            f.Icon = SystemIcons.Error
            ' A 1x1 bitmap is planted, so the test can see that high-quality mode clears the
            ' background.
            f.BackgroundImage = New Bitmap(1, 1)
            Pump(300)
            Assert.NotSame(SystemIcons.Error, f.Icon)
            Assert.Null(f.BackgroundImage)
        End Using
    End Sub

    <Fact>
    Public Sub TitleFallsBackToGiantHealthBarWithNoAlt()
        Using f = ShowMain()
            f.Text = "Alice"
            Pump(300)
            Assert.Equal("GiantHealthBar", f.Text)
        End Using
    End Sub

    <Fact>
    Public Sub LeftDragMovesTheWindowAndTheLocationSetting()
        Using f = ShowMain()
            f.Location = New Point(100, 100)
            ' A move with no button pressed and the right-button drag below must leave the window
            ' where it is.
            f.MoveForm_MouseMove(f, New MouseEventArgs(MouseButtons.None, 0, 30, 30, 0))
            f.MoveForm_MouseDown(f, New MouseEventArgs(MouseButtons.Right, 1, 10, 5, 0))
            f.MoveForm_MouseMove(f, New MouseEventArgs(MouseButtons.Right, 0, 30, 30, 0))
            Assert.Equal(New Point(100, 100), f.Location)

            f.MoveForm_MouseDown(f, New MouseEventArgs(MouseButtons.Left, 1, 10, 5, 0))
            ' The pointer moves from (10,5) to (14,8), a change of (4,3), which takes the window
            ' from (100,100) to (104,103).
            f.MoveForm_MouseMove(f, New MouseEventArgs(MouseButtons.Left, 0, 14, 8, 0))
            f.MoveForm_MouseUp(f, New MouseEventArgs(MouseButtons.Left, 1, 14, 8, 0))
            ' After the button is released, a further move must not shift the window again.
            f.MoveForm_MouseMove(f, New MouseEventArgs(MouseButtons.None, 0, 30, 30, 0))
            Assert.Equal(New Point(104, 103), f.Location)
            Assert.Equal(New Point(104, 103), GHB.My.Settings.Location)
        End Using
    End Sub

    <Theory>
    <InlineData("TopMostToolStripMenuItem", "TopMost")>
    <InlineData("QualityToolStripMenuItem", "highQuality")>
    <InlineData("DisableGroupingToolStripMenuItem", "disableGrouping")>
    Public Sub SettingsEntryFlipsItsSettingAndShowsItChecked(entry As String, setting As String)
        Using f = ShowMain()
            ' CallByName reads the setting by its name at run time, so one test body serves all
            ' three boolean settings.
            Dim before As Boolean = CallByName(GHB.My.Settings, setting, CallType.Get)
            Dim item = CType(Open(f, f.SettingsToolStripMenuItem)(entry), ToolStripMenuItem)
            Assert.True(item.Enabled)
            Assert.Equal(before, item.Checked)
            item.PerformClick()
            f.SettingsToolStripMenuItem.HideDropDown()
            Open(f, f.SettingsToolStripMenuItem)
            Assert.Equal(Not before, CallByName(GHB.My.Settings, setting, CallType.Get))
            Assert.Equal(Not before, item.Checked)
            ' Whichever entry was clicked, the window's TopMost must match the setting.
            Assert.Equal(GHB.My.Settings.TopMost, f.TopMost)
        End Using
    End Sub

    <Fact>
    Public Sub NameIsTheTitleWhereItHasNoDash()
        ' Mono gives every process the title "null", so the " - " branch can't be reached here.
        Dim p = Process.GetCurrentProcess()
        Assert.Equal(p.MainWindowTitle, p.Name())
    End Sub

    <Fact>
    Public Sub QuitEndsTheProgramAndItsSettingsAreReadOnTheNextStart()
        ' Earlier tests leave unsaved changes: start from what the last run saved.
        Dim before As Boolean = New GHB.My.MySettings().TopMost
        GHB.My.Settings.TopMost = before
        Dim steps As New Timer() With {.Interval = 200, .Enabled = True}
        AddHandler steps.Tick, Sub()
                                   ' The timer stops first, so it fires only once inside the
                                   ' message loop started below.
                                   steps.Stop()
                                   GHB.My.MyProject.Forms.frmMain.TopMostToolStripMenuItem.PerformClick()
                                   GHB.My.MyProject.Forms.frmMain.QuitToolStripMenuItem.PerformClick()
                               End Sub
        ' Run blocks until Quit ends the application; a new instance then reads what was saved.
        GHB.My.MyProject.Application.Run({})
        Assert.Equal(Not before, New GHB.My.MySettings().TopMost)
    End Sub
End Class
