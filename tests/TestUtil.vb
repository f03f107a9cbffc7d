Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the form tests share: the program's folder, a switchers file for the switcher stand-in,
''' and ways to wait on the WinForms message loop.
''' </summary>
Friend Module TestUtil
    Friend ReadOnly AppDir As String = ATEMMctrl.basMain.AppPath

    ''' <summary>
    ''' Points the switcher stand-in at a file listing two switchers on loopback addresses; returns
    ''' the macro log beside it, emptied.
    ''' </summary>
    Friend Function UseLoopbackSwitchers() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "atem-tests")
        Directory.CreateDirectory(dir)
        Dim file As String = Path.Combine(dir, "switchers.txt")
        IO.File.WriteAllText(file, "127.0.0.7" & vbTab & "ATEM Mini Pro" & vbLf &
                                   vbTab & "0" & vbTab & "Opening" & vbTab & "Camera 1 full screen" & vbLf &
                                   vbTab & "7" & vbTab & "Ending" & vbTab & "Fade to black" & vbLf &
                                   "127.0.0.9" & vbTab & "ATEM Mini" & vbLf)
        Environment.SetEnvironmentVariable("BMD_SWITCHERS", file)
        Dim log As String = Path.Combine(dir, "macro-runs.log")
        IO.File.Delete(log)
        Return log
    End Function

    ''' <summary>Runs act on the first open form of type T once it is shown (for modal dialogs).</summary>
    Friend Sub WhenShown(Of T As Form)(act As Action(Of T))
        Dim tm As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                If f Is Nothing Then Return
                                tm.Stop()
                                act(f)
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>Pumps messages until done is true or the seconds run out.</summary>
    Friend Sub PumpUntil(done As Func(Of Boolean), seconds As Integer)
        Dim limit As Date = Now.AddSeconds(seconds)
        While Not done() AndAlso Now < limit
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub
End Module
