Imports ATEMMctrl

Public Class Form2Tests
    <Fact>
    Public Sub PanelShowsMacrosAndRunsTheClickedOne()
        ' The log comes back emptied, so it holds only this test's runs.
        Dim log As String = UseLoopbackSwitchers()
        Dim f As New Form2("127.0.0.7", "ATEM Mini Pro")
        f.Show()
        Dim buttons = f.WV1.Controls.OfType(Of Button)().ToList()

        ' One button per slot, 100 in all, each captioned with the two-digit slot, name and
        ' description.
        Assert.Equal(100, buttons.Count)
        Assert.Equal("00 Opening Camera 1 full screen", buttons(0).Text)
        Assert.Equal("07 Ending Fade to black", buttons(7).Text)
        buttons(1).PerformClick()
        buttons(7).PerformClick()
        ' Slot 1 has no macro, so the switcher's Run ignores it and only slot 7 is logged.
        Assert.Equal({"127.0.0.7" & vbTab & "7" & vbTab & "Ending"}, File.ReadAllLines(log))
        f.Hide()
    End Sub

    <Fact>
    Public Sub PanelOpensWhereItWasLastMoved()
        UseLoopbackSwitchers()
        File.Delete(Path.Combine(AppDir, "Position.txt"))
        Dim f As New Form2("127.0.0.7", "ATEM Mini Pro")
        f.Show()
        ' With no Position.txt, the panel opens flush with the right edge of the first screen.
        Assert.Equal(Screen.AllScreens(0).Bounds.Right - f.Width, f.Left)

        f.Left = 40
        f.Top = 30
        ' OnResizeEnd is protected, so it is invoked through reflection; the new panel must open
        ' at the saved point without being shown.
        GetType(Form).GetMethod("OnResizeEnd", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
        f.Hide()

        Dim g As New Form2("127.0.0.7", "ATEM Mini Pro")
        Assert.Equal(New Drawing.Point(40, 30), g.Location)
    End Sub
End Class
