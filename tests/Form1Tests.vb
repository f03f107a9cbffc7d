Imports ATEMMctrl

''' <summary>
''' Form1 tests that share basMain's Setting, Setting.xml and ScanResult.txt in AppDir; test
''' parallelization is turned off, so they run one at a time.
''' </summary>
Public Class Form1Tests
    <Fact>
    Public Sub StartLoadsSettingsAndShowsVersion()
        ' 16 is saved and Setting is then reset to its default of 254, so the assertion can only
        ' see 16 again if Form1 reads Setting.xml back when it is shown.
        Setting.MaxDegreeOfParallelism = 16
        Setting_Save()
        Setting = New clsSetting()

        Dim f As Form1 = ATEMMctrl.My.MyProject.Forms.Form1
        f.Show()
        Application.DoEvents()

        Assert.Equal(16, Setting.MaxDegreeOfParallelism)
        Dim v As Version = GetType(Form1).Assembly.GetName().Version
        Assert.Contains($"Ver.{v.Major}.{v.Minor}.{v.Build}", f.Text)
        Assert.False(f.dOpen.Enabled)
        f.Hide()
    End Sub

    <Fact>
    Public Sub IPSelectSetsTheChosenAddress()
        Dim main As Form1 = ATEMMctrl.My.MyProject.Forms.Form1
        ' frmIPSelect reads uIPs and writes uIP through Form1's default instance, so the list must
        ' be set on that instance and not on a New Form1.
        main.uIPs = New List(Of String) From {"127.0.0.5", "127.0.0.6"}
        ' WhenShown has to be set up before ShowDialog, because ShowDialog blocks until the dialog
        ' closes. The timer then fires inside the dialog's own message loop, picks the second
        ' entry and clicks OK.
        WhenShown(Of frmIPSelect)(Sub(d)
                                      Assert.Equal(2, d.LB1.Items.Count)
                                      d.LB1.SelectedIndex = 1
                                      d.dOK.PerformClick()
                                  End Sub)
        Dim f As New frmIPSelect()
        f.ShowDialog()

        Assert.Equal("127.0.0.6", main.uIP)
    End Sub

    <Fact>
    Public Sub ScanListsSwitchersAndSavesThem()
        UseLoopbackSwitchers()
        File.Delete(Path.Combine(AppDir, "ScanResult.txt"))
        Dim f As New Form1()
        f.Show()
        f.uIP = "127.0.0.5"

        f.dScan.PerformClick()
        PumpUntil(Function() f.dSetting.Enabled, 120)

        ' Rows are sorted, so the check does not depend on the order in which the scan added them.
        Dim rows = f.LV1.Items.Cast(Of ListViewItem).Select(Function(r) r.Text & "," & r.SubItems(1).Text).OrderBy(Function(s) s).ToList()
        Assert.Equal({"127.0.0.7,ATEM Mini Pro", "127.0.0.9,ATEM Mini"}, rows)
        Assert.Contains("2台", f.SBP1.Text)
        Assert.True(f.dOpen.Enabled)
        Dim saved = File.ReadAllText(Path.Combine(AppDir, "ScanResult.txt")).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(rows, saved.OrderBy(Function(s) s).ToList())
    End Sub

    <Fact>
    Public Sub JournalRelistsAddressesThatAnswer()
        File.WriteAllText(Path.Combine(AppDir, "ScanResult.txt"), "127.0.0.7,ATEM Mini Pro" & vbCrLf & "127.0.0.9,ATEM Mini")
        Dim f As New Form1()
        f.Show()
        Assert.True(f.dJournal.Enabled)

        f.dJournal.PerformClick()

        ' Every 127.x address is loopback, so both answer a ping and both stay listed in file
        ' order.
        Assert.Equal({"127.0.0.7", "127.0.0.9"}, f.LV1.Items.Cast(Of ListViewItem).Select(Function(r) r.Text))
        Assert.Equal("ATEM Mini", f.LV1.Items(1).SubItems(1).Text)
    End Sub

    <Fact>
    Public Sub PingFailsQuietlyForABadAddress()
        ' Ping.Send throws on a name it cannot resolve; CanPingQuick catches that and returns
        ' False.
        Assert.False(CanPingQuick("no such host", 300))
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndTurnedIntoShortcutKeys()
        Dim js As String = Path.Combine(AppDir, "ShortcutKeys.js")
        File.Delete(js)
        File.Delete(Path.Combine(AppDir, "Setting.xml"))
        Setting = New clsSetting()
        Dim f As New Form1()
        f.Show()
        WhenShown(Of frmSetting)(Sub(d)
                                     ' Assert.Same shows that the grid edits the shared Setting
                                     ' object itself, so the edits below are what gets saved.
                                     Assert.Same(Setting, d.PG1.SelectedObject)
                                     Setting.MaxDegreeOfParallelism = 8
                                     Setting.ShortcutKeys.Add(New ShortcutKey With {.マクロインデックス = 7, .設定キー = Keys.Control Or Keys.K})
                                     d.Close()
                                 End Sub)
        f.dSetting.PerformClick()

        ' Resetting first proves that the values come back from Setting.xml and not from memory.
        Setting = New clsSetting()
        Setting_Load()
        Assert.Equal(8, Setting.MaxDegreeOfParallelism)
        Assert.Equal(Keys.Control Or Keys.K, Setting.ShortcutKeys.Single().設定キー)
        ' Slot 7 is expected to appear as the two-digit "M07".
        Assert.Contains("{ ctrl: true , alt: false, shift: false, code: ""KeyK"", href: ""M07"" },", File.ReadAllText(js))
    End Sub
End Class
