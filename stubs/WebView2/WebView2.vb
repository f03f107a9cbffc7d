' Stand-in for the WebView2 browser control, whose loader is Windows-only. It is no browser: it
' reads the local page that Navigate names and shows each of its links as a button captioned with
' the link's text; a click navigates to the link's href, resolved against the page. Scripts and
' styles are not run. Only the members that ATEMMctrl calls are present.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Microsoft.Web.WebView2.Core

Namespace Microsoft.Web.WebView2.WinForms

    Public Class WebView2
        Inherits FlowLayoutPanel
        Implements ISupportInitialize

        Public Property AllowExternalDrop As Boolean
        Public Property CreationProperties As Object
        Public Property DefaultBackgroundColor As Color
        Public Property ZoomFactor As Double
        Public ReadOnly Property CoreWebView2 As CoreWebView2

        Public Event CoreWebView2InitializationCompleted As EventHandler(Of CoreWebView2InitializationCompletedEventArgs)
        Public Event NavigationStarting As EventHandler(Of CoreWebView2NavigationStartingEventArgs)

        Public Sub New()
            AutoScroll = True
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Function EnsureCoreWebView2Async(Optional environment As Object = Nothing) As Task
            _CoreWebView2 = New CoreWebView2(Me)
            RaiseEvent CoreWebView2InitializationCompleted(Me, New CoreWebView2InitializationCompletedEventArgs())
            Return Task.CompletedTask
        End Function

        Friend Sub Navigate(uri As String)
            Dim e As New CoreWebView2NavigationStartingEventArgs(uri)
            RaiseEvent NavigationStarting(Me, e)
            If e.Cancel Then Return

            ' file:/// and an absolute Linux path give four slashes; one is put back before the path.
            Dim pagePath As String = uri.Substring("file:".Length).TrimStart("/"c)
            If Not Path.IsPathRooted(pagePath) Then pagePath = "/" & pagePath
            Dim page As New Uri(pagePath)
            Controls.Clear()
            For Each link As Match In Regex.Matches(File.ReadAllText(pagePath), "<a\s[^>]*href\s*=\s*[""']([^""']*)[""'][^>]*>(.*?)</a>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                Dim caption As String = Net.WebUtility.HtmlDecode(Regex.Replace(link.Groups(2).Value, "<[^>]*>", " "))
                Dim button As New Button With {.Text = Regex.Replace(caption, "\s+", " ").Trim(), .Size = New Size(240, 60)}
                Dim target As String = New Uri(page, Net.WebUtility.HtmlDecode(link.Groups(1).Value)).AbsoluteUri
                AddHandler button.Click, Sub() Navigate(target)
                Controls.Add(button)
            Next
        End Sub
    End Class

End Namespace

Namespace Microsoft.Web.WebView2.Core

    Public Class CoreWebView2
        Private ReadOnly _view As WinForms.WebView2

        Friend Sub New(view As WinForms.WebView2)
            _view = view
        End Sub

        Public ReadOnly Property Settings As New CoreWebView2Settings()

        Public Sub Navigate(uri As String)
            _view.Navigate(uri)
        End Sub
    End Class

    Public Class CoreWebView2Settings
        Public Property IsStatusBarEnabled As Boolean = True
        Public Property AreDefaultContextMenusEnabled As Boolean = True
        Public Property AreDevToolsEnabled As Boolean = True
        Public Property AreBrowserAcceleratorKeysEnabled As Boolean = True
    End Class

    Public Class CoreWebView2InitializationCompletedEventArgs
        Inherits EventArgs
    End Class

    Public Class CoreWebView2NavigationStartingEventArgs
        Inherits EventArgs

        Friend Sub New(uri As String)
            Me.Uri = uri
        End Sub

        Public ReadOnly Property Uri As String
        Public Property Cancel As Boolean
    End Class

End Namespace
