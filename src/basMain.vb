Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Reflection
Imports System.Xml.Serialization

''' <summary>
''' What the forms share: the program's folder, the quick ping and the settings.
''' </summary>
Public Module basMain
    ''' <summary>
    ''' Folder of the running assembly, where the settings and the scan results are kept.
    ''' </summary>
    Public AppPath As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)

    ''' <summary>
    ''' The settings in use; frmSetting's property grid edits this object in place.
    ''' </summary>
    Public Setting As New clsSetting()

    Dim SettingFile As String = Path.Combine(AppPath, "Setting.xml")

    ''' <summary>
    ''' True when the address answers a ping within timeout milliseconds; any failure gives False.
    ''' </summary>
    Public Function CanPingQuick(ipAddress As String, timeout As Integer) As Boolean
        Try
            Using p As New Ping()
                Return p.Send(ipAddress, timeout).Status = IPStatus.Success
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the settings from Setting.xml in AppPath; with no file, the defaults stay.
    ''' </summary>
    Public Sub Setting_Load()
        If Not File.Exists(SettingFile) Then Exit Sub
        Using r As New StreamReader(SettingFile)
            Setting = CType(New XmlSerializer(GetType(clsSetting)).Deserialize(r), clsSetting)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the settings to Setting.xml in AppPath.
    ''' </summary>
    Public Sub Setting_Save()
        Using w As New StreamWriter(SettingFile)
            Call New XmlSerializer(GetType(clsSetting)).Serialize(w, Setting)
        End Using
    End Sub
End Module

''' <summary>
''' The settings that frmSetting edits.
''' </summary>
Public Class clsSetting
    <Description("ネットワーク探索の並列数")>
    Public Property MaxDegreeOfParallelism As Integer = 254

    <Description("マクロを実行するショートカットキー"), Editor(GetType(CollectionEditor), GetType(UITypeEditor))>
    Public Property ShortcutKeys As New List(Of ShortcutKey)
End Class

''' <summary>
''' One shortcut key: the macro slot it runs and the key that runs it.
''' </summary>
Public Class ShortcutKey
    Public Property マクロインデックス As Integer
    Public Property 設定キー As Keys
End Class
