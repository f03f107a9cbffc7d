Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports BMDSwitcherAPI
''' <summary>
''' Holds the connection to one switcher, the macro names read from it, and the WebView2 page built
''' from them; the constructor fills these in order: connect, read the macros, then build the page
''' once WebView2 is ready.
''' </summary>
Public Class Form2
    ''' <summary>
    ''' Folder of the running assembly; the button template, the generated page and the position
    ''' file are all resolved against it.
    ''' </summary>
    Public AppPath As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)

    Private _atemIpAddress As String
    ''' <summary>
    ''' Set only by InitializeAtemConnection; it stays Nothing if connecting fails, and both
    ''' ListAllMacros and ExecuteMacro check for that.
    ''' </summary>
    Private _switcher As BMDSwitcherAPI.IBMDSwitcher = Nothing
    Private _macroControl As BMDSwitcherAPI.IBMDSwitcherMacroControl = Nothing

    ''' <summary>
    ''' One entry per macro slot; ListAllMacros sets Allow to True for every slot the switcher
    ''' reports as valid.
    ''' </summary>
    Public Structure MacroInfoStruct
        Dim Title As String
        Dim Descr As String
        Dim Allow As Boolean
    End Structure
    ''' <summary>
    ''' Allocated with 100 entries in the constructor, indexed by macro slot, so index 7 is the slot
    ''' the page shows as 07.
    ''' </summary>
    Dim MacroInfo As MacroInfoStruct()
    ''' <summary>
    ''' Holds two lines, Left then Top, as written by P_Position.
    ''' </summary>
    Dim PosFile As String = Path.Combine(AppPath, "Position.txt")
    Public Sub New(atemIpAddress As String, atemProduct As String)
        InitializeComponent()
        _atemIpAddress = atemIpAddress
        Me.Text = $"ATEM Mini マクロ実行　{atemIpAddress}  {atemProduct}"
        InitializeAtemConnection()
        ' Must be allocated before ListAllMacros writes into it; entries for slots that are never
        ' filled keep Nothing for Title and Descr.
        ReDim MacroInfo(99)
        For i As Integer = 0 To 99
            MacroInfo(i).Allow = False
        Next
        ListAllMacros()
        ' Not awaited, so the constructor goes on while WebView2 starts; the button page is built
        ' later in P_NextNew.
        Me.InitializeAsync()
        Application.DoEvents()
        If File.Exists(PosFile) Then
            ' P_Position joins the values with CR LF, so splitting on CR leaves a leading LF on
            ' the second item, which the implicit conversion to Integer accepts as whitespace.
            Dim DATS As String() = My.Computer.FileSystem.ReadAllText(PosFile).Split(Chr(13))
            Me.Left = DATS(0)
            Me.Top = DATS(1)
        Else
            ' With no saved position, the window is aligned to the top-right corner of the first
            ' screen.
            Me.Left = Screen.AllScreens(0).Bounds.X + Screen.AllScreens(0).Bounds.Width - Me.Width
            Me.Top = Screen.AllScreens(0).Bounds.Top
        End If
    End Sub

    Private Sub P_NextNew()
        ' Turning off the status bar, context menu, dev tools and browser keys makes the page
        ' behave like a fixed button panel.
        WV1.CoreWebView2.Settings.IsStatusBarEnabled = False
        WV1.CoreWebView2.Settings.AreDefaultContextMenusEnabled = False
        WV1.CoreWebView2.Settings.AreDevToolsEnabled = False
        WV1.CoreWebView2.Settings.AreBrowserAcceleratorKeysEnabled = False
        ' Runs only after CoreWebView2 exists, because P_CreateButtons calls Navigate on it.
        P_CreateButtons()
    End Sub
    Private Sub InitializeAtemConnection()
        If String.IsNullOrEmpty(_atemIpAddress) Then
            MessageBox.Show("ATEMのIPアドレスが設定されていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Try
            ' 利用可能な Discovery クラスのインスタンスを取得し、ConnectTo はリフレクションで呼び出す
            Dim discovery = Me.CreateSwitcherDiscovery()

            If discovery Is Nothing Then
                MessageBox.Show("互換性のある ATEM Discovery コンポーネントが見つかりませんでした。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            Dim discoveryError As _BMDSwitcherConnectToFailure
            ' ConnectTo is found by name on whichever discovery class was created, so no single
            ' SDK version of the class is required at compile time.
            Dim mi As MethodInfo = discovery.GetType().GetMethod("ConnectTo")
            If mi IsNot Nothing Then
                ' The second and third parameters are written back into this array by Invoke,
                ' which is why the switcher and the failure are read from args(1) and args(2)
                ' afterwards.
                Dim args As Object() = New Object() {_atemIpAddress, Nothing, discoveryError}
                mi.Invoke(discovery, args)
                _switcher = CType(args(1), IBMDSwitcher)
                discoveryError = args(2)
            End If

            If _switcher IsNot Nothing Then
                ' A cast on the COM object asks it for the macro-control interface; Nothing means
                ' this model does not expose it.
                _macroControl = TryCast(_switcher, IBMDSwitcherMacroControl)
                If _macroControl Is Nothing Then
                    MessageBox.Show("このATEMモデルはマクロコントロール機能をサポートしていません。", "警告", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                MessageBox.Show($"ATEMへの接続に失敗しました。(理由: {discoveryError})", "接続エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show($"接続初期化エラー: {ex.Message}", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Function CreateSwitcherDiscovery() As Object
        Try
            ' Types are searched in the interop assembly that defines IBMDSwitcherDiscovery.
            Dim asm As Assembly = GetType(BMDSwitcherAPI.IBMDSwitcherDiscovery).Assembly
            Dim allTypes As Type() = asm.GetTypes()

            ' Discoveryっぽいクラスをリスト化
            Dim candidates As List(Of Type) = allTypes _
                .Where(Function(t) t.IsClass AndAlso t.Name.Contains("Discovery") AndAlso t.Name.EndsWith("Class")) _
                .ToList()

            ' バージョン抽出関数を定義（v11_1_0 -> 11.1.0 などに変換して Version として解釈）
            Dim getVer As Func(Of Type, Version) = Function(t)
                                                       ' クラス名例: CBMDSwitcherDiscoveryClass_v11_1_0
                                                       Dim name As String = t.Name
                                                       If name = "CBMDSwitcherDiscoveryClass" Then Return New Version(0, 0, 0)
                                                       ' Takes the first version-like suffix, for example
                                                       ' "v11_1_0" becomes "11.1.0"; a bare "v11" gives
                                                       ' "11", which Version.TryParse rejects, so it ranks
                                                       ' as 0.0.0.
                                                       Dim m = System.Text.RegularExpressions.Regex.Match(name, "v(\d+)_(\d+)_(\d+)|v(\d+)_(\d+)|v(\d+)")
                                                       If m.Success Then
                                                           ' 取り出して "x.y.z" 形式に統一
                                                           Dim verText As String = m.Value.Substring(1).Replace("_", ".")
                                                           Dim v As Version = Nothing
                                                           If Version.TryParse(verText, v) Then Return v
                                                       End If
                                                       Return New Version(0, 0, 0)
                                                   End Function

            ' バージョン降順にソートして、一番上のクラスから順に試してインスタンス化
            Dim ordered As List(Of Type) = candidates.OrderByDescending(getVer).ToList()

            For Each t As Type In ordered
                Try
                    ' The newest class that can be instantiated wins; one that throws just moves
                    ' the loop on to the next.
                    Dim inst = Activator.CreateInstance(t)
                    If inst IsNot Nothing Then Return inst
                Catch ex As Exception
                    ' 次の候補を試す
                End Try
            Next
        Catch ex As Exception
            MsgBox($"ディスカバリー動的取得エラー: {ex.Message}")
        End Try
        Return Nothing
    End Function

    ' フォームが閉じられるときの処理
    Private Sub Form2_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        End
    End Sub

    Private Sub P_CreateButtons()
        Dim btnTemp As String = Path.Combine(AppPath, "BTNTemplate.htm")
        Dim DAT As String = My.Computer.FileSystem.ReadAllText(btnTemp, Encoding.GetEncoding("shift-jis"))
        Dim p1, p2 As Integer
        ' InStr is 1-based, so p1 - 1 is the string index of <REPEAT>; the search for the closing
        ' tag starts from there.
        p1 = InStr(DAT, "<REPEAT>", CompareMethod.Text)
        p2 = InStr(p1, DAT, "</REPEAT>", CompareMethod.Text)
        ' The block runs from <REPEAT> through </REPEAT> and the one character after it, and the
        ' markers stay inside each copy.
        Dim RepeatPart As String = DAT.Substring(p1 - 1, p2 - p1 + 10)
        DAT = Replace(DAT, RepeatPart, "####REPEAT####")
        Dim N As String() = New String(99) {}
        Dim NewDAT As String
        ' Buttons are generated only for slots 6 to 99; N(0) to N(5) stay Nothing and Join turns
        ' them into empty lines.
        For i As Integer = 6 To 99
            N(i) = RepeatPart
            ' Buttons form two columns, 75 apart, starting at 225: slots 6 and 7 get 225, slots 8
            ' and 9 get 300.
            Dim T As Integer = Fix((i - 6) / 2) * 75 + 225
            N(i) = Replace(N(i), "##TOP##", T)
            If (i Mod 2 = 0) Then
                N(i) = Replace(N(i), "##POSX##", "left")
            Else
                N(i) = Replace(N(i), "##POSX##", "right")
            End If
            ' For slot 7 this gives the link M07, which WV1_NavigationStarting turns back into a
            ' macro index.
            N(i) = Replace(N(i), "##URL##", $"M{Format(i, "00")}")
            N(i) = Replace(N(i), "##NUMBER##", Format(i, "00"))
            ' Per-slot placeholders such as ##TITLE07## let the next loop fill every copy with its
            ' own slot's text.
            N(i) = Replace(N(i), "##TITLE##", "##TITLE" & Format(i, "00") & "##")
            N(i) = Replace(N(i), "##DESCR##", "##DESCR" & Format(i, "00") & "##")
        Next
        NewDAT = Replace(DAT, "####REPEAT####", Join(N, vbCrLf))
        For i As Integer = 0 To 99
            ' Titles and descriptions are HTML-encoded so that macro names cannot inject markup
            ' into the page.
            NewDAT = Replace(NewDAT, $"##TITLE{Format(i, "00")}##", System.Net.WebUtility.HtmlEncode(MacroInfo(i).Title))
            NewDAT = Replace(NewDAT, $"##DESCR{Format(i, "00")}##", System.Net.WebUtility.HtmlEncode(MacroInfo(i).Descr))
        Next
        Dim HTML As String = Path.Combine(AppPath, "btnHTML.htm")
        ' The page is rewritten on every build, replacing any earlier btnHTML.htm.
        My.Computer.FileSystem.WriteAllText(HTML, NewDAT, False)
        WV1.CoreWebView2.Navigate($"file:///{HTML}")
    End Sub


    ' macroIndex はマクロプールのインデックス (0始まり) と仮定
    Private Sub Button1_Click(sender As Object, e As EventArgs)
        ExecuteMacro(0) ' 例: インデックス0のマクロを実行
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs)
        ExecuteMacro(1) ' 例: インデックス1のマクロを実行
    End Sub
    ' マクロ実行メソッド
    Private Sub ExecuteMacro(macroIndex As Integer)
        ' Slots with neither title nor description are ignored; in VB a Nothing string compares
        ' equal to "", so slots that were never filled are skipped too.
        If MacroInfo(macroIndex).Title = "" And MacroInfo(macroIndex).Descr = "" Then Exit Sub
        ' A 300 ms ping is made before each run so that an unplugged switcher is reported here
        ' instead of surfacing as a COM error.
        If Not basMain.CanPingQuick(_atemIpAddress, 300) Then
            MessageBox.Show($"ATEM Miniが応答しません{vbCrLf}接続を確認してから再起動してください{vbCrLf}(自動的に終了します)", "pingエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End If
        If _macroControl Is Nothing Then
            MessageBox.Show("ATEMと接続されていないか、マクロ機能が利用できません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Try
            ' マクロを実行
            ' Run(index) の index は uint 型
            _macroControl.Run(CUInt(macroIndex))

        Catch exCOM As COMException
            ' COM API が返すエラー (例: マクロが存在しない、ロックされているなど)
            MessageBox.Show($"マクロ実行中にCOMエラーが発生しました{vbCrLf}ATEM Miniの接続を確認してください{vbCrLf}{vbCrLf} 0x{exCOM.ErrorCode:X8} - {exCOM.Message}", "マクロ実行エラー(COM)", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            ' その他のエラー
            MessageBox.Show($"マクロ実行中にエラーが発生しました{vbCrLf}ATEM Miniの接続を確認してください{vbCrLf}{ex.Message}", "マクロ実行エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Form2_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' フォームが閉じられたときに接続を解放
        If _macroControl IsNot Nothing Then
            ' Releasing both COM references here frees the SDK objects when the form closes.
            Marshal.ReleaseComObject(_macroControl)
            _macroControl = Nothing
        End If
        If _switcher IsNot Nothing Then
            Marshal.ReleaseComObject(_switcher)
            _switcher = Nothing
        End If
    End Sub

    ' 利用可能なマクロのタイトル、説明を取得する
    Private Sub Button3_Click(sender As Object, e As EventArgs)
        ListAllMacros()
    End Sub

    Private Sub ListAllMacros()
        If _switcher Is Nothing Then
            MessageBox.Show("ATEMに接続されていません。")
            Return
        End If

        Try
            ' 汎用的な macro pool インターフェースを取得
            Dim pool = TryCast(_switcher, IBMDSwitcherMacroPool)
            If pool IsNot Nothing Then
                ' スロット数を取得して、各インデックスの有効性を確認
                Dim maxCount As UInteger = 0
                ' The slot count comes back through the ByRef argument.
                pool.GetMaxCount(maxCount)

                ' With a count of zero, maxCount - 1 overflows, and slots at 100 or above would
                ' overrun MacroInfo; either ends the listing in the Catch, which reports it.
                For idx As UInteger = 0 To CUInt(maxCount - 1)
                    Dim isValid As Integer = 0
                    pool.IsValid(idx, isValid)
                    ' Nonzero means the slot holds a macro.
                    If isValid Then
                        Dim name As String = ""
                        Dim descr As String = ""
                        pool.GetName(idx, name)
                        pool.GetDescription(idx, descr)
                        MacroInfo(CInt(idx)).Title = name
                        MacroInfo(CInt(idx)).Descr = descr
                        MacroInfo(CInt(idx)).Allow = True
                    End If
                Next
            Else

            End If
        Catch ex As Exception
            MessageBox.Show($"マクロ一覧の取得中にエラーが発生しました{vbCrLf}ATEM Miniの接続を確認してください{vbCrLf}{ex.Message}", "マクロ取得エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub WV1_NavigationStarting(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationStartingEventArgs) Handles WV1.NavigationStarting
        ' For a clicked link, the last path segment is the generated name, such as "M07".
        Dim sBase As String = IO.Path.GetFileName(e.Uri)
        ' Only the generated page itself may load.
        If sBase = "btnHTML.htm" Then Exit Sub

        ' Every other navigation is cancelled, so the panel never leaves its page even when the
        ' link is not a macro.
        e.Cancel = True
        ' ===================================
        ' ＵＲＬがマクロボタンの場合、実行
        If sBase.Length <> 3 Then Exit Sub
        If sBase.Substring(0, 1) <> "M" Then Exit Sub
        If Not IsNumeric(sBase.Substring(1, 2)) Then Exit Sub
        ' The two-digit text "07" is implicitly converted to the Integer 7.
        ExecuteMacro(sBase.Substring(1, 2))
    End Sub

    Private Sub Form2_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd
        ' Saved only when a move or resize ends, not while dragging.
        P_Position()
    End Sub
    Private Sub P_Position() ' 位置情報の保存
        ' Minimized windows report off-screen coordinates, so nothing is stored in that state.
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        My.Computer.FileSystem.WriteAllText(PosFile, Me.Left & vbCrLf & Me.Top, False)
    End Sub

    Private Async Sub InitializeAsync()
        ' The handler is attached before awaiting so P_NextNew is already registered when
        ' initialization completes.
        AddHandler WV1.CoreWebView2InitializationCompleted, AddressOf P_NextNew
        Await WV1.EnsureCoreWebView2Async(Nothing)
    End Sub
End Class
