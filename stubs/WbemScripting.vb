' Stand-in for Windows' WMI scripting objects (WbemScripting.SWbemLocator), built into the program.
' Mono has no WMI; CreateObject("WbemScripting.SWbemLocator") makes this class by its ProgId. It holds
' only the members that Crypt calls and answers its two queries from this machine's own data.
Imports System.Runtime.InteropServices

<ProgId("WbemScripting.SWbemLocator")>
Public Class SWbemLocator

    ' The locator serves as its own connection to the local namespace.
    Public Function ConnectServer(ByVal strServer As String, ByVal strNamespace As String) As Object
        Return Me
    End Function

    Public Function ExecQuery(ByVal strQuery As String) As Object()
        If strQuery.EndsWith("Win32_Processor") Then Return {New Win32_Processor}
        If strQuery.EndsWith("Win32_BIOS") Then Return {New Win32_BIOS}
        Return {}
    End Function

End Class

Public Class Win32_Processor
    ' The feature bits of CPUID leaf 1 in EDX, bit 0 first, by the names /proc/cpuinfo gives them.
    Private Shared ReadOnly EdxFlags() As String = {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep",
        "mtrr", "pge", "mca", "cmov", "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe"}

    ''' <summary>
    ''' As Windows gives it: EDX then EAX of CPUID leaf 1 in hex, read from the first processor of
    ''' /proc/cpuinfo.
    ''' </summary>
    Public ReadOnly Property ProcessorId As String
        Get
            Dim info As New Dictionary(Of String, String)
            For Each strLine As String In IO.File.ReadAllLines("/proc/cpuinfo")
                If strLine.Trim() = "" Then Exit For
                Dim intPos As Integer = strLine.IndexOf(":")
                If intPos > 0 Then info(strLine.Substring(0, intPos).Trim()) = strLine.Substring(intPos + 1).Trim()
            Next
            Dim strFlags() As String = If(info.ContainsKey("flags"), info("flags"), "").Split(" "c)
            Dim lngEdx As Long = 0
            For intBit As Integer = 0 To 31
                If EdxFlags(intBit) <> "" AndAlso strFlags.Contains(EdxFlags(intBit)) Then lngEdx = lngEdx Or (1L << intBit)
            Next
            Dim intFamily As Integer = Val(If(info.ContainsKey("cpu family"), info("cpu family"), ""))
            Dim intModel As Integer = Val(If(info.ContainsKey("model"), info("model"), ""))
            Dim intStepping As Integer = Val(If(info.ContainsKey("stepping"), info("stepping"), ""))
            ' EAX: stepping, model, family, extended model, extended family.
            Dim lngEax As Long = (intStepping And &HF) Or ((intModel And &HF) << 4) Or (Math.Min(intFamily, 15) << 8) Or
                                 ((intModel >> 4) << 16) Or (Math.Max(intFamily - 15, 0) << 20)
            Return lngEdx.ToString("X8") & lngEax.ToString("X8")
        End Get
    End Property
End Class

Public Class Win32_BIOS
    ''' <summary>
    ''' The system's serial number from DMI, or this installation's machine ID where there is none.
    ''' </summary>
    Public ReadOnly Property SerialNumber As String
        Get
            For Each strFile As String In {"/sys/class/dmi/id/product_serial", "/etc/machine-id"}
                Try
                    Dim strSerial As String = IO.File.ReadAllText(strFile).Trim()
                    If strSerial <> "" Then Return strSerial
                Catch ex As Exception
                    ' absent, or readable by root only: try the next
                End Try
            Next
            Return ""
        End Get
    End Property
End Class
