''' <summary>
''' Identifies this machine: its processor ID and system serial number as Windows reports them
''' through WMI, and a string unique to this machine made from both.
''' </summary>
Module Crypt

    Public Function CpuId() As String
        Return WmiValue("SELECT ProcessorId FROM Win32_Processor", "ProcessorId")
    End Function

    Public Function SystemSerialNumber() As String
        Return WmiValue("SELECT SerialNumber FROM Win32_BIOS", "SerialNumber")
    End Function

    ''' <summary>
    ''' A SHA-256 hash (hex) of this machine's processor ID and serial number.
    ''' </summary>
    Public Function unique_string() As String
        Using mySha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Dim bytHash() As Byte = mySha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(CpuId() & "|" & SystemSerialNumber()))
            Return BitConverter.ToString(bytHash).Replace("-", "")
        End Using
    End Function

    ' The first object's property of a WMI query, read late-bound through the scripting locator.
    Private Function WmiValue(ByVal strQuery As String, ByVal strProperty As String) As String
        Dim objLocator As Object = CreateObject("WbemScripting.SWbemLocator")
        Dim objService As Object = objLocator.ConnectServer(".", "root\cimv2")
        For Each objItem As Object In objService.ExecQuery(strQuery)
            Return CStr(CallByName(objItem, strProperty, CallType.Get)).Trim()
        Next
        Return ""
    End Function

End Module
