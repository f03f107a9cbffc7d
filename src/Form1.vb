Imports BMDSwitcherAPI
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Runtime.ExceptionServices
Imports System.IO
Imports System.Text

Public Class Form1
    Public uIPs As List(Of String)
    Public uIP As String
    Private po As New ParallelOptions() With {.MaxDegreeOfParallelism = 254}
    Dim ScanResultFile As String = IO.Path.Combine(AppPath, "ScanResult.txt")
    Dim wTimeStart As Date = Now()
    Dim ScanCount As Integer = 0

    ''' <summary>
    ''' Runs once at startup: loads settings before copying their parallelism limit into po, then
    ''' settles the local IPv4 address that scans start from. With several addresses, the choice is
    ''' left to frmIPSelect; with none, uIP stays empty and a later scan stops at its warning.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Setting_Load()
        po.MaxDegreeOfParallelism = Setting.MaxDegreeOfParallelism
        uIPs = GetLocalIpAddresses()
        If uIPs.Count > 1 Then
            Dim f As New frmIPSelect()
            f.ShowDialog()
        ElseIf uIPs.Count > 0 Then
            uIP = uIPs(0)
        End If

        '中断した探索結果ファイルがない場合
        If Not File.Exists(ScanResultFile) Then dJournal.Enabled = False

        'フォーム現在のバージョン情報をタイトルに表示する。
        Text = String.Format("{0} Ver.{1}.{2}.{3} ({4})",
                             Text, My.Application.Info.Version.Major, My.Application.Info.Version.Minor,
                             My.Application.Info.Version.Build, uIP)
        ' Opening a macro panel needs a list row, so this button stays off until a scan succeeds.
        dOpen.Enabled = False
        SBP1.Text = "ネットワーク内のATEM Miniを探索してください"
        PB1.Visible = False

    End Sub

    ''' <summary>
    ''' End stops the process at once, without closing Form2 windows or running further form events.
    ''' </summary>
    Private Sub dEnd_Click(sender As Object, e As EventArgs) Handles dEnd.Click
        End


    End Sub

    ''' <summary>
    ''' P_ScanATEM is Async Sub, so this handler returns at its first Await while the scan runs on.
    ''' </summary>
    Private Sub dScan_Click(sender As Object, e As EventArgs) Handles dScan.Click
        Cursor.Current = Cursors.WaitCursor

        wTimeStart = Now()
        P_ScanATEM()

    End Sub

    ''' <summary>
    ''' The attribute lets .NET Framework deliver an AccessViolationException from the switcher SDK
    ''' to the Catch below instead of ending the process. Returns True only when the address answers
    ''' the quick ping and ConnectTo yields a device; any other exception is swallowed and counts as
    ''' no device.
    ''' </summary>
    <HandleProcessCorruptedStateExceptions>
    Private Function TryGetAtemInfo(ipAddress As String, ByRef productName As String) As Boolean
        ' The ping runs first so that silent addresses never reach the slower SDK connect.
        If Not CanPingQuick(ipAddress, 300) Then Return False

        Dim sdk As CBMDSwitcherDiscovery = Nothing
        Dim dev As IBMDSwitcher = Nothing
        productName = String.Empty
        Try
            sdk = New CBMDSwitcherDiscovery()
            Dim failure As _BMDSwitcherConnectToFailure
            sdk.ConnectTo(ipAddress, dev, failure) ' 機器なければ例外かnullかは環境による

            If dev IsNot Nothing Then
                dev.GetProductName(productName) ' 機種名取得
                Return True
            End If
        Catch ex As AccessViolationException
            ' Exchange returns the old flag, so among parallel scan threads only the first one to
            ' fail shows the message and exits; later ones fall through to Return False.
            If Interlocked.Exchange(_fatalErrorShown, 1) = 0 Then
                MsgBox(String.Format("[TryGetAtemInfo 致命的例外] IP={0} : {1}{2}{3}プログラムを再起動してください",
                           ipAddress, ex.Message, vbCrLf, vbCrLf), vbCritical)
                Environment.Exit(1)
            End If
        Catch ex As Exception
        Finally
            ' COM リソース解放
            If dev IsNot Nothing AndAlso Marshal.IsComObject(dev) Then Marshal.ReleaseComObject(dev)
            If sdk IsNot Nothing AndAlso Marshal.IsComObject(sdk) Then Marshal.ReleaseComObject(sdk)
            dev = Nothing
            sdk = Nothing
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Shared, so the show-once flag holds across all threads and all Form1 instances.
    ''' </summary>
    Private Shared _fatalErrorShown As Integer = 0

    ''' <summary>
    ''' Keeps only non-loopback IPv4 addresses of this host; the scan splits uIP into four
    ''' dot-separated parts, so IPv6 addresses would fail that check.
    ''' </summary>
    Private Function GetLocalIpAddresses() As List(Of String)
        Dim ipList As New List(Of String)
        Dim host = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName())

        For Each ip In host.AddressList
            If ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork AndAlso
               Not System.Net.IPAddress.IsLoopback(ip) Then
                ipList.Add(ip.ToString())
            End If
        Next

        Return ipList
    End Function


    ''' <summary>
    ''' Overwrites ScanResult.txt with one "ip,product" line per list row, joined by CRLF, the
    ''' format dJournal_Click splits back apart. With no rows the array is empty and the file is
    ''' written empty.
    ''' </summary>
    Private Sub P_SaveScanResult()
        Dim sbs() As String

        ReDim sbs(LV1.Items.Count - 1)
        For i As Integer = 0 To LV1.Items.Count - 1
            sbs(i) = LV1.Items(i).Text & "," & LV1.Items(i).SubItems(1).Text
        Next

        My.Computer.FileSystem.WriteAllText(ScanResultFile, Join(sbs, vbCrLf), False)

    End Sub

    ''' <summary>
    ''' マクロ実行パネルの呼び出し
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub dOpen_Click(sender As Object, e As EventArgs) Handles dOpen.Click
        P_OpenButtonForm()
    End Sub

    Private Sub LV1_DoubleClick(sender As Object, e As EventArgs) Handles LV1.DoubleClick
        P_OpenButtonForm()
    End Sub

    ''' <summary>
    ''' Needs a selected row. The window is hidden rather than closed, so this form and its state
    ''' live on behind Form2.
    ''' </summary>
    Private Sub P_OpenButtonForm()
        If LV1.SelectedItems.Count = 0 Then Exit Sub

        Dim name As String = LV1.SelectedItems(0).Text
        Dim ip As String = LV1.SelectedItems(0).SubItems(1).Text

        Dim f As New Form2(name, ip)
        f.Show()
        Me.Hide()   'このフォームは隠す

    End Sub


    ''' <summary>
    ''' Scan threads only raise ScanCount; this UI-thread tick copies it into the progress bar, so
    ''' no control is touched off the UI thread.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        PB1.Value = ScanCount
    End Sub

    ''' <summary>
    ''' 前回の探索記録で表示
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub dJournal_Click(sender As Object, e As EventArgs) Handles dJournal.Click
        Dim s As String = My.Computer.FileSystem.ReadAllText(ScanResultFile)
        Dim sbs() As String = Split(s, vbCrLf)
        LV1.Items.Clear()
        '--> ping確認の上　ping応答するIPアドレスのみ
        Dim nondetect As Integer = 0
        For i As Integer = 0 To UBound(sbs)
            ' a(0) is the address and a(1) the product name, in the order P_SaveScanResult wrote
            ' them.
            Dim a() As String = Split(sbs(i), ",")
            If CanPingQuick(a(0), 300) Then
                Dim aLvitm As New ListViewItem(a(0))
                aLvitm.SubItems.Add(a(1))
                LV1.Items.Add(aLvitm)
            Else
                '応答しない場合カウント
                nondetect += 1
            End If
        Next

        If LV1.Items.Count = 0 Then
            'ping応答した機器が全滅の場合
            MsgBox(String.Format("前回結果に登録されたIPアドレスは全て応答しませんでした{0}ネットワーク探索を試してみてください", vbCrLf), vbCritical)
        Else
            If nondetect > 0 Then
                MsgBox(String.Format("前回結果に登録されたIPアドレスのうち{0}件は応答しませんでした", nondetect),
                       vbInformation)
            End If
        End If


    End Sub

    ''' <summary>
    ''' 設定呼び出し
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub dSetting_Click_1(sender As Object, e As EventArgs) Handles dSetting.Click
        ' The property grid edits the shared Setting object in place, so changes take effect even
        ' before Setting_Save stores them.
        Dim dlg As New frmSetting()
        dlg.PG1.SelectedObject = Setting
        dlg.ShowDialog()

        ' Runs after the dialog closes however it was closed: saves, reapplies the parallelism
        ' limit to later scans, and rebuilds ShortcutKeys.js from the current shortcut list.
        Setting_Save()
        po.MaxDegreeOfParallelism = Setting.MaxDegreeOfParallelism
        GenerateShortcutKeysJs(Setting.ShortcutKeys, Path.Combine(AppPath, "ShortcutKeys.js"))

    End Sub

    Private Async Sub P_ScanATEM()
        ' Scan, previous-results and settings are locked during the scan so it cannot be started
        ' twice or have its settings changed mid-run. After a successful scan only settings comes
        ' back; scan is re-enabled only when nothing was found.
        dScan.Enabled = False
        dJournal.Enabled = False
        dSetting.Enabled = False

        LV1.Items.Clear()
        SBP1.Text = String.Format("ネットワーク探索中 お待ちください (po:{0})", po.MaxDegreeOfParallelism)

        Dim list As List(Of AtemDevice) = Await ScanAtemSdkAsync()

        ' 成功後の処理
        If list.Count > 0 Then
            For Each pAtemDevice As AtemDevice In list
                Dim aLvitm As New ListViewItem(pAtemDevice.IpAddress)
                aLvitm.SubItems.Add(pAtemDevice.ProductName)
                LV1.Items.Add(aLvitm)
            Next

            Timer1.Enabled = False
            ' Elapsed time runs from the dScan click; for example 65.25 seconds shows as
            ' "01:05.25".
            Dim wTimeInt As TimeSpan = Now() - wTimeStart
            SBP1.Text = String.Format("ネットワーク探索終了　{0}台 ({1})", list.Count, wTimeInt.ToString("mm\:ss\.ff"))
            dOpen.Enabled = True
            P_SaveScanResult()  '　探索結果保存
        Else
            SBP1.Text = "ネットワーク内にATEM Miniが発見できませんでした"
            dScan.Enabled = True
            ScanCount = 0
        End If
        dSetting.Enabled = True
        PB1.Visible = False
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' One found mixer: the probed address and the product name the SDK reported.
    ''' </summary>
    Public Structure AtemDevice
        Public IpAddress As String
        Public ProductName As String
    End Structure

    ''' <summary>
    ''' Probes host numbers 1 to 254 on the first three parts of uIP: for a.b.c.d it tries a.b.c.1
    ''' through a.b.c.254. Code before the Await runs on the UI thread, and the rest resumes there,
    ''' so the Finally may touch controls. A validation failure returns an empty list, which the
    ''' caller reports as nothing found.
    ''' </summary>
    Private Async Function ScanAtemSdkAsync() As Task(Of List(Of AtemDevice))
        Dim deviceList As New List(Of AtemDevice)
        Timer1.Enabled = True
        PB1.Visible = True
        PB1.Value = 0
        ScanCount = 0
        Try
            Dim sbs() As String      'クラスCの3番目まで取得

            ' UI要素の初期化（メインスレッド）
            If String.IsNullOrWhiteSpace(uIP) Then
                MessageBox.Show("スキャン元のIPアドレスが選択されていません。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return deviceList
            End If
            sbs = uIP.Trim().Split("."c)

            If sbs.Length <> 4 Then
                MessageBox.Show($"IPアドレスの形式が正しくありません: {uIP}", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return deviceList
            End If

            Dim baseIP As String = $"{sbs(0)}.{sbs(1)}.{sbs(2)}."

            ' Matches the 254 addresses probed, so ScanCount reaches the bar's maximum exactly.
            PB1.Maximum = 254

            Dim listLock As New Object()
            ' Separate locks guard the counter and the list; List(Of T) is not safe for concurrent
            ' Add, and results arrive in no fixed order.
            Dim lockObj As New Object()

            ' 並列処理本体（バックグラウンドへ）
            Await Task.Run(
                Sub()
                    ' The upper bound is exclusive, so i runs from 1 to 254, leaving out the .0
                    ' and .255 ends of the range.
                    Parallel.For(1, 255, po, Sub(i, state)
                                                 Dim targetIP As String = baseIP & i
                                                 Dim productName As String = ""

                                                 ' プログレスバー進行（スレッドセーフ）
                                                 SyncLock lockObj
                                                     ScanCount += 1
                                                 End SyncLock

                                                 If TryGetAtemInfo(targetIP, productName) Then
                                                     Dim info As New AtemDevice() With {
                                                        .IpAddress = targetIP,
                                                        .ProductName = productName
                                                     }
                                                     SyncLock listLock
                                                         deviceList.Add(info)
                                                     End SyncLock
                                                 End If
                                             End Sub)
                End Sub)

        Finally
            Timer1.Enabled = False
            PB1.Visible = False
        End Try

        Return deviceList

    End Function

    ''' <summary>
    ''' ショートカットキートグルファイル作成
    ''' </summary>
    ''' <param name="shortcuts"></param>
    ''' <param name="outputJsPath"></param>
    Public Sub GenerateShortcutKeysJs(shortcuts As IEnumerable(Of ShortcutKey), outputJsPath As String)
        If shortcuts Is Nothing Then
            Throw New ArgumentNullException(NameOf(shortcuts))
        End If
        If String.IsNullOrWhiteSpace(outputJsPath) Then
            Throw New ArgumentNullException(NameOf(outputJsPath))
        End If

        Dim sb As New StringBuilder()
        sb.AppendLine("// 自動生成ファイル（ShortcutKey リストから出力）")
        sb.AppendLine("const KEY_BINDINGS = [")

        For Each sc As ShortcutKey In shortcuts

            If sc Is Nothing Then Continue For

            ' マクロインデックスは 0–99 の前提だが念のため範囲チェック
            If sc.マクロインデックス < 0 OrElse sc.マクロインデックス > 99 Then
                ' スキップして次の設定に
                Continue For
            End If

            Dim keys As Keys = sc.設定キー
            If keys = Keys.None Then
                Continue For
            End If

            Dim ctrl As Boolean = (keys And Keys.Control) = Keys.Control
            Dim alt As Boolean = (keys And Keys.Alt) = Keys.Alt
            Dim shift As Boolean = (keys And Keys.Shift) = Keys.Shift

            ' Modifierを除いた「ベースキー」を抽出
            Dim baseKey As Keys = keys And Keys.KeyCode
            If baseKey = Keys.None OrElse baseKey = Keys.ControlKey OrElse
           baseKey = Keys.LControlKey OrElse baseKey = Keys.RControlKey OrElse
           baseKey = Keys.ShiftKey OrElse baseKey = Keys.LShiftKey OrElse baseKey = Keys.RShiftKey OrElse
           baseKey = Keys.Menu OrElse baseKey = Keys.LMenu OrElse baseKey = Keys.RMenu Then
                Continue For
            End If

            Dim codeStr As String = ConvertKeysToJsCode(baseKey)
            If String.IsNullOrEmpty(codeStr) Then
                Continue For
            End If

            ' D2 pads to two digits, so index 5 gives "M05" and 42 gives "M42".
            Dim href As String = String.Format("M{0:D2}", sc.マクロインデックス)

            Dim ctrlStr As String = ctrl.ToString().ToLowerInvariant()
            Dim altStr As String = alt.ToString().ToLowerInvariant()
            Dim shiftStr As String = shift.ToString().ToLowerInvariant()

            ' Doubled braces emit literal braces; {0,-5} pads "true" to five characters so the
            ' columns line up with "false".
            sb.AppendLine(String.Format("  {{ ctrl: {0,-5}, alt: {1,-5}, shift: {2,-5}, code: ""{3}"", href: ""{4}"" }},",
                                    ctrlStr, altStr, shiftStr, codeStr, href))
        Next

        sb.AppendLine("];")

        ' 書き込み（フォルダ存在チェック）
        Dim dir As String = IO.Path.GetDirectoryName(outputJsPath)
        If Not String.IsNullOrEmpty(dir) AndAlso Not IO.Directory.Exists(dir) Then
            IO.Directory.CreateDirectory(dir)
        End If

        ' UTF-8 (BOMなし) で書き込み
        IO.File.WriteAllText(outputJsPath, sb.ToString(), New UTF8Encoding(False))

    End Sub

    ''' <summary>
    ''' Keys を JS の e.code に相当する文字列に変換する。
    ''' 実運用上よく使うものをサポート。漏れがある場合は適宜追加してください。
    ''' </summary>
    ''' <param name="baseKey">Modifierを除いたベースキー</param>
    ''' <returns></returns>
    Private Function ConvertKeysToJsCode(baseKey As Keys) As String
        ' 文字 A–Z
        If baseKey >= Keys.A AndAlso baseKey <= Keys.Z Then
            ' Letter keys share their character codes, so Keys.K (75) minus Keys.A (65) is 10, and
            ' 65 + 10 gives "K", making "KeyK".
            Return "Key" & ChrW(Asc("A"c) + (baseKey - Keys.A))
        End If

        ' 数字 0–9 → Digit0 ～ Digit9
        If baseKey >= Keys.D0 AndAlso baseKey <= Keys.D9 Then
            Return "Digit" & (baseKey - Keys.D0).ToString()
        End If

        ' テンキー NumPad0–NumPad9 → Numpad0～
        If baseKey >= Keys.NumPad0 AndAlso baseKey <= Keys.NumPad9 Then
            Return "Numpad" & (baseKey - Keys.NumPad0).ToString()
        End If

        ' ファンクションキー F1–F24
        If baseKey >= Keys.F1 AndAlso baseKey <= Keys.F24 Then
            ' F1 to F24 are consecutive in Keys, so Keys.F5 minus Keys.F1 is 4, plus 1 gives "F5".
            Return "F" & ((baseKey - Keys.F1) + 1).ToString()
        End If

        Select Case baseKey
            ' 記号系（よく使うもの）
            Case Keys.Space : Return "Space"
            Case Keys.Enter : Return "Enter"
            Case Keys.Escape : Return "Escape"
            Case Keys.Tab : Return "Tab"
            Case Keys.Back : Return "Backspace"
            Case Keys.Delete : Return "Delete"
            Case Keys.Insert : Return "Insert"
            Case Keys.Home : Return "Home"
            Case Keys.End : Return "End"
            Case Keys.PageUp : Return "PageUp"
            Case Keys.PageDown : Return "PageDown"
            Case Keys.Up : Return "ArrowUp"
            Case Keys.Down : Return "ArrowDown"
            Case Keys.Left : Return "ArrowLeft"
            Case Keys.Right : Return "ArrowRight"

            Case Keys.Multiply : Return "NumpadMultiply"
            Case Keys.Add : Return "NumpadAdd"
            Case Keys.Subtract : Return "NumpadSubtract"
            Case Keys.Decimal : Return "NumpadDecimal"
            Case Keys.Divide : Return "NumpadDivide"

            ' 記号キー: VKとJS code の対応は日本語配列などで異なるため、
            ' 必要に応じて運用側で定義を追加してください。
            Case Keys.OemMinus : Return "Minus"
            Case Keys.Oemplus : Return "Equal"
            Case Keys.OemOpenBrackets : Return "BracketLeft"
            Case Keys.OemCloseBrackets : Return "BracketRight"
            Case Keys.OemPipe : Return "Backslash"
            Case Keys.OemSemicolon : Return "Semicolon"
            Case Keys.OemQuotes : Return "Quote"
            Case Keys.Oemcomma : Return "Comma"
            Case Keys.OemPeriod : Return "Period"
            Case Keys.OemQuestion : Return "Slash"
            Case Keys.Oemtilde : Return "Backquote"

            Case Else
                Return String.Empty
        End Select
    End Function


End Class
