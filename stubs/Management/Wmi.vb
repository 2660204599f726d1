' Stand-in for System.Management (WMI) and GetObject("winmgmts:..."): Win32_BaseBoard and Win32_Processor answered from this machine.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace System.Management
    Public Class SelectQuery
        Public ReadOnly Property ClassName As String

        ' Takes a class name or a WQL "SELECT ... FROM class" query.
        Public Sub New(queryOrClassName As String)
            Dim m = Regex.Match(queryOrClassName, "\bfrom\s+(\w+)", RegexOptions.IgnoreCase)
            ClassName = If(m.Success, m.Groups(1).Value, queryOrClassName.Trim())
        End Sub
    End Class

    Public Class ManagementObject
        Private ReadOnly _properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ParamArray nameValues As Object())
            For i = 0 To nameValues.Length - 1 Step 2
                _properties(nameValues(i)) = nameValues(i + 1)
            Next
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Return _properties(propertyName)
            End Get
        End Property
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly _query As SelectQuery

        Public Sub New(query As SelectQuery)
            _query = query
        End Sub

        Public Function [Get]() As List(Of ManagementObject)
            Select Case _query.ClassName.ToLowerInvariant()
                Case "win32_baseboard"
                    Return New List(Of ManagementObject) From {New ManagementObject(
                        "SerialNumber", If(Dmi("board_serial"), File.ReadAllText("/etc/machine-id").Trim()),
                        "Version", Dmi("board_version"), "Product", Dmi("board_name"), "Manufacturer", Dmi("board_vendor"))}
                Case "win32_processor"
                    Return New List(Of ManagementObject) From {New ManagementObject("ProcessorId", ProcessorId())}
                Case Else
                    Throw New NotSupportedException("WMI class " & _query.ClassName & " is not provided here.")
            End Select
        End Function

        ' DMI board fields; Nothing when absent, empty or readable only by root.
        Private Shared Function Dmi(field As String) As String
            Try
                Dim value = File.ReadAllText("/sys/class/dmi/id/" & field).Trim()
                Return If(value = "", Nothing, value)
            Catch
                Return Nothing
            End Try
        End Function

        ' Windows' ProcessorId: CPUID leaf 1 EDX (feature bits, by their Linux flag names) then EAX (signature), from /proc/cpuinfo.
        Private Shared Function ProcessorId() As String
            Dim info As New Dictionary(Of String, String)
            For Each line In File.ReadAllText("/proc/cpuinfo").Split(ControlChars.Lf)
                If line.Trim() = "" AndAlso info.Count > 0 Then Exit For
                If line.Contains(":") Then info(line.Split(":"c)(0).Trim()) = line.Substring(line.IndexOf(":"c) + 1).Trim()
            Next
            If Not info.ContainsKey("cpu family") Then Return Nothing
            Dim family = CInt(info("cpu family")), model = CInt(info("model")), stepping = CInt(info("stepping"))
            Dim eax = stepping Or (model And 15) << 4 Or Math.Min(family, 15) << 8 Or (model >> 4) << 16 Or Math.Max(family - 15, 0) << 20
            Dim bits = "fpu vme de pse tsc msr pae mce cx8 apic - sep mtrr pge mca cmov pat pse36 pn clflush - dts acpi mmx fxsr sse sse2 ss ht tm ia64 pbe".Split(" "c)
            Dim flags = If(info.ContainsKey("flags"), info("flags"), "").Split(" "c), edx = 0L
            For b = 0 To 31
                If flags.Contains(bits(b)) Then edx = edx Or 1L << b
            Next
            Return edx.ToString("X8") & eax.ToString("X8")
        End Function
    End Class

    ' What GetObject("winmgmts:...") returns: WMI's scripting service object, here with ExecQuery.
    Public Class SWbemServices
        Public Function ExecQuery(query As String) As List(Of ManagementObject)
            Return New ManagementObjectSearcher(New SelectQuery(query)).Get()
        End Function
    End Class
End Namespace

Namespace DeployManager
    ' Mono's GetObject cannot bind monikers. Code in namespace DeployManager that calls GetObject unqualified finds this
    ' module before the imported Microsoft.VisualBasic.Interaction; other monikers go on to Interaction.GetObject.
    Public Module WmiMoniker
        Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
            If PathName IsNot Nothing AndAlso PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then Return New Global.System.Management.SWbemServices
            Return Interaction.GetObject(PathName, [Class])
        End Function
    End Module
End Namespace
