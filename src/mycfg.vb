Imports System.IO

''' <summary>
''' The program's own settings, kept as NAME=VALUE lines in DeployManager.cfg beside the program.
''' A list value holds its items separated by commas.
''' </summary>
Public Class mycfg
    Private ReadOnly _path As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DeployManager.cfg")
    Private ReadOnly _values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        For Each line As String In File.ReadAllLines(_path)
            Dim i As Integer = line.IndexOf("="c)
            If i > 0 Then _values(line.Substring(0, i).Trim()) = line.Substring(i + 1).Trim()
        Next
    End Sub

    Public Function GetValue(ByVal name As String) As String
        Return _values(name)
    End Function

    Public Function ReadList(ByVal name As String) As List(Of String)
        Return _values(name).Split(","c).Select(Function(v) v.Trim()).ToList()
    End Function

    Public Sub SetList(ByVal name As String, ByVal items As String())
        _values(name) = String.Join(",", items)
    End Sub

    Public Sub UpdateConfig()
        File.WriteAllLines(_path, _values.Select(Function(kv) kv.Key & "=" & kv.Value))
    End Sub
End Class
