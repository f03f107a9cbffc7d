' Stand-in for the switcher SDK's COM interop (BMDSwitcherAPI) and for the switchers on the network,
' which can't be had here. Only the members that ATEMMctrl calls are present.
' The switchers come from a tab-separated text file: the path in the environment variable
' BMD_SWITCHERS, else switchers.txt beside this assembly. One switcher a line (address, product
' name), its macros on the indented lines below it (slot, name, description); '#' starts a comment.
' A macro run is appended to macro-runs.log beside that file and written to standard output.

''' <summary>Why ConnectTo gave no switcher.</summary>
Public Enum _BMDSwitcherConnectToFailure
    NoResponse = 1
End Enum

Public Interface IBMDSwitcherDiscovery
    Sub ConnectTo(address As String, ByRef switcher As IBMDSwitcher, ByRef failure As _BMDSwitcherConnectToFailure)
End Interface

Public Interface IBMDSwitcher
    Sub GetProductName(ByRef productName As String)
End Interface

Public Interface IBMDSwitcherMacroPool
    Sub GetMaxCount(ByRef maxCount As UInteger)
    Sub IsValid(index As UInteger, ByRef valid As Integer)
    Sub GetName(index As UInteger, ByRef name As String)
    Sub GetDescription(index As UInteger, ByRef description As String)
End Interface

Public Interface IBMDSwitcherMacroControl
    Sub Run(index As UInteger)
End Interface

''' <summary>
''' Connects to a switcher that the switchers file lists; any other address gives Nothing and a
''' failure value.
''' </summary>
Public Class CBMDSwitcherDiscoveryClass
    Implements IBMDSwitcherDiscovery

    Public Sub ConnectTo(address As String, ByRef switcher As IBMDSwitcher, ByRef failure As _BMDSwitcherConnectToFailure) Implements IBMDSwitcherDiscovery.ConnectTo
        switcher = Nothing
        Dim file As String = Environment.GetEnvironmentVariable("BMD_SWITCHERS")
        If String.IsNullOrEmpty(file) Then
            file = Path.Combine(Path.GetDirectoryName(GetType(CBMDSwitcherDiscoveryClass).Assembly.Location), "switchers.txt")
        End If

        Dim found As Switcher = Nothing
        For Each line As String In IO.File.ReadAllLines(file)
            If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
            Dim fields() As String = line.Trim().Split(ControlChars.Tab)
            If Char.IsWhiteSpace(line(0)) Then
                If found IsNot Nothing Then found.Macros(CInt(fields(0))) = fields
            ElseIf found IsNot Nothing Then
                Exit For
            ElseIf fields(0) = address Then
                found = New Switcher With {.Address = address, .ProductName = fields(1), .LogFile = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(file)), "macro-runs.log")}
            End If
        Next

        If found Is Nothing Then
            failure = _BMDSwitcherConnectToFailure.NoResponse
        Else
            switcher = found
        End If
    End Sub
End Class

''' <summary>The creatable form of the discovery class.</summary>
Public Class CBMDSwitcherDiscovery
    Inherits CBMDSwitcherDiscoveryClass
End Class

''' <summary>One switcher of the file, with 100 macro slots.</summary>
Friend Class Switcher
    Implements IBMDSwitcher, IBMDSwitcherMacroPool, IBMDSwitcherMacroControl

    Public Address As String
    Public ProductName As String
    Public LogFile As String
    ''' <summary>Slot to the macro's fields: slot, name, description.</summary>
    Public Macros As New Dictionary(Of Integer, String())

    Public Sub GetProductName(ByRef productName As String) Implements IBMDSwitcher.GetProductName
        productName = Me.ProductName
    End Sub

    Public Sub GetMaxCount(ByRef maxCount As UInteger) Implements IBMDSwitcherMacroPool.GetMaxCount
        maxCount = 100
    End Sub

    Public Sub IsValid(index As UInteger, ByRef valid As Integer) Implements IBMDSwitcherMacroPool.IsValid
        valid = If(Macros.ContainsKey(CInt(index)), 1, 0)
    End Sub

    Public Sub GetName(index As UInteger, ByRef name As String) Implements IBMDSwitcherMacroPool.GetName
        name = Field(index, 1)
    End Sub

    Public Sub GetDescription(index As UInteger, ByRef description As String) Implements IBMDSwitcherMacroPool.GetDescription
        description = Field(index, 2)
    End Sub

    Private Function Field(index As UInteger, column As Integer) As String
        Dim fields() As String = Nothing
        If Not Macros.TryGetValue(CInt(index), fields) OrElse fields.Length <= column Then Return ""
        Return fields(column)
    End Function

    Public Sub Run(index As UInteger) Implements IBMDSwitcherMacroControl.Run
        If Not Macros.ContainsKey(CInt(index)) Then Return
        Dim line As String = String.Join(ControlChars.Tab, Address, index, Field(index, 1))
        IO.File.AppendAllText(LogFile, line & Environment.NewLine)
        Console.WriteLine(line)
    End Sub
End Class
