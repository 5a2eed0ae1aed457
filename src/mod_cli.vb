' Interprets profile command lines. cli_main splits a line on spaces and passes MONITOR commands
' to cli_monitor, which tells myPerformance to stop, start or clear its monitors, to set the
' profile name and version, or to define a monitor. getValue reads the value from a KEY=value
' token, turns % into spaces, and records success in the shared flag blnCLI_Valid. Each caller
' must check that flag straight after the call, before the next getValue overwrites it. ADD fields
' are positional, so each key must sit in its fixed token slot.
Option Strict Off
Option Explicit On

Imports Monitor.ModLogging
Module mod_cli
    ''' <summary>
    ''' Set by every getValue call and read by cli_monitor immediately afterwards. It holds the
    ''' outcome of the most recent call only.
    ''' </summary>
    Private blnCLI_Valid As Boolean ' command line is valid
    Public Function cli_main(ByVal strCommandLine As String, ByVal intLineNumber As Integer) As Boolean
        ' ---------------------------------------------------------------------------------------------------------------- -
        ' interprete command line
        '
        ' enter   : strCommandLine, intLineNumber
        ' exit    : return True
        '
        ' Function : cli_main
        ' ---------------------------------------------------------------------------------------------------------------- -
        '
        Dim strCLI() As String = Split(strCommandLine, " ")
        ' Matching is case-sensitive. Lines whose first word is not exactly MONITOR, such as
        ' blanks or other text, are ignored.
        Select Case strCLI(0)

            Case "MONITOR"
                ' A False from cli_monitor only adds this message. cli_main still returns True, so
                ' the caller keeps reading lines.
                If Not cli_monitor(strCLI, intLineNumber) Then
                    MsgBox("error CLI : " + strCommandLine + " line " & intLineNumber, _
                           MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "CLI Error")

                End If
            Case Else


        End Select
        Return True
    End Function

    ''' <summary>
    ''' Needs at least two tokens, since strCLI(1) is always read. Returns False only when a SET or
    ''' ADD key is missing or an ADD number is not numeric.
    ''' </summary>
    Function cli_monitor(ByVal strCLI() As String, ByVal intLineNumber As Integer) As Boolean
        ' ---------------------------------------------------------------------------------------------------------------- -
        ' parse command line
        '
        ' monitor stop
        ' monitor clear
        ' monitor start
        '
        ' enter   : strCLI 
        '
        Dim blnReturn As Boolean
        Dim intInterval As Integer
        Dim intRepeatCount As Integer
        Dim strName As String
        Dim strType As String
        Dim strInstance As String
        Dim strUnit As String = ""
        Dim intWarning As Integer
        Dim intError As Integer
        Dim strResult As String = ""
        Dim strDescription As String = ""
        Dim strProfileName As String ' monitor profile identification
        Dim strProfileVersion As String ' monitor profile identification

        Select Case strCLI(1)
            Case "STOP"
                myPerformance.stop_monitors()

                Log("OS Monitor stopped", "Program", "I")
            Case "START"
                myPerformance.start_monitors()

                Log("OS Monitor started", "Program", "I")

            Case "CLEAR"
                myPerformance.clear_monitors()


            Case "SET"
                ' NAME must be in the third token and VERSION in the fourth. Neither profile field
                ' is changed unless both tokens parse.
                strProfileName = getValue(strCLI(2), "NAME")
                ' This failure returns without its own message; cli_main then reports the whole
                ' line.
                If Not blnCLI_Valid Then Return False
                strProfileVersion = getValue(strCLI(3), "VERSION")
                If Not blnCLI_Valid Then Return False
                myPerformance.ProfileName = strProfileName ' conformance with map
                myPerformance.ProfileVersion = strProfileVersion ' conformance with map

            Case "SHOW"

            Case "ADD"
                ' Expected layout is ADD type NAME= INSTANCE= WARNING= ERROR= INTERVAL=
                ' REPEATCOUNT=, with each key in exactly that position.
                strType = strCLI(2)
                strResult = (getValue(strCLI(3), "NAME"))
                ' Every key check returns before define_monitor, so a bad field registers no
                ' partial monitor. WARNING, ERROR, INTERVAL and REPEATCOUNT must be numbers.
                If Not blnCLI_Valid Then
                    ' On failure strResult holds the error text built by getValue, so that text is
                    ' what the message box shows.
                    MsgBox(strResult, _
                           MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, cThisApp.strTitle)
                    Return False
                Else
                    strName = strResult
                End If
                strResult = (getValue(strCLI(4), "INSTANCE"))
                If Not blnCLI_Valid Then
                    MsgBox(strResult, _
                           MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, cThisApp.strTitle)
                    Return False
                Else
                    strInstance = strResult
                End If

                strResult = (getValue(strCLI(5), "WARNING"))
                If Not blnCLI_Valid OrElse Not IsNumeric(strResult) Then
                    MsgBox(strResult, _
                           MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, cThisApp.strTitle)
                    Return False
                Else
                    ' Option Strict Off lets the numeric string convert to Integer implicitly here
                    ' and in the checks below.
                    intWarning = strResult
                End If

                strResult = (getValue(strCLI(6), "ERROR"))
                If Not blnCLI_Valid OrElse Not IsNumeric(strResult) Then
                    MsgBox(strResult, _
                           MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, cThisApp.strTitle)
                    Return False
                Else
                    intError = strResult
                End If
                strResult = (getValue(strCLI(7), "INTERVAL"))
                If Not blnCLI_Valid OrElse Not IsNumeric(strResult) Then
                    MsgBox(strResult, _
                           MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, cThisApp.strTitle)
                    Return False
                Else
                    intInterval = strResult
                End If
                strResult = (getValue(strCLI(8), "REPEATCOUNT"))
                If Not blnCLI_Valid OrElse Not IsNumeric(strResult) Then
                    MsgBox(strResult, _
                           MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, cThisApp.strTitle)
                    Return False
                Else
                    intRepeatCount = strResult
                End If

                ' The type only chooses the unit and the alarm description. Every known type
                ' starts with the result "OK".
                blnReturn = False
                Select Case strType
                    Case Is = "MEM"
                        strUnit = "Mb"
                        strResult = "OK"

                        strDescription = "Not enough free memory"

                        blnReturn = True

                    Case Is = "PROCESS"
                        strUnit = "x"
                        strResult = "OK"

                        strDescription = "process missing"

                        blnReturn = True

                    Case Is = "APPUPTIME"
                        strUnit = "s"
                        strResult = "OK"

                        strDescription = "App restarted"

                        blnReturn = True

                    Case Is = "SYSUPTIME"
                        strUnit = "s"
                        strResult = "OK"

                        strDescription = "System restarted"

                        blnReturn = True
                    Case Is = "CPU_BUSY"

                        strUnit = "%"
                        strResult = "OK"

                        strDescription = "CPU too busy"

                        blnReturn = True

                    Case Is = "CPU_QL"
                        strUnit = "x"
                        strResult = "OK"

                        strDescription = "CPU too busy"

                        blnReturn = True

                    Case Is = "DISK_FREEMB"
                        strUnit = "Mb"
                        strResult = "OK"

                        strDescription = "Not enough free diskspace"

                        blnReturn = True
                    Case Is = "PINGLIST"
                        strUnit = "hosts"
                        strResult = "OK"

                        strDescription = "Not reachable"

                        blnReturn = True

                    Case Is = "PING"
                        strUnit = ""
                        strResult = "OK"

                        strDescription = "Not reachable"

                        blnReturn = True

                    Case Else
                        ' An unknown type is reported here and define_monitor is skipped. The
                        ' function still returns True, so cli_main shows no second message.
                        MsgBox("Invalid command line option : " + strType + "at line " & intLineNumber & ", expected one of MEM,PROCESS,APPUPTIME,SYSUPTIME,CPU_BUSY,CPU_QL,DISK_FREEMB,PINGLIST,PING", _
                               MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, cThisApp.strTitle)
                        Debug.Print("SHIT : " + strType)
                        blnReturn = False

                End Select
                If blnReturn Then
                    ' Runs only after every field has parsed and the type was recognised.
                    myPerformance.define_monitor(intInterval, intRepeatCount, strName, strType, strInstance, strUnit, intWarning, intError, strResult, strDescription)
                End If

            Case Else
                '
                ' not implemented : DISPLAY,  EXECUTE, assign's etc.
                '

        End Select
        ' SHOW, unknown subcommands and unknown ADD types all end here with True.
        Return True
    End Function

    ''' <summary>
    ''' Example: getValue("NAME=My%Disk", "NAME") finds "NAME=" at position 1 and copies from
    ''' position 1+4+1=6, giving "My Disk" and setting the flag True. Because % stands for a space,
    ''' values can hold spaces even though the line was split on spaces.
    ''' </summary>
    Function getValue(ByVal strAssign As String, ByVal strLeft As String) As String
        ' ---------------------------------------------------------------------------------------------------------------- -
        ' parse space
        '
        ' enter   : strAssign = left=value
        '         : strLeft,
        '
        ' exit    : value
        '
        ' uses    : InStr(), Mid(), Replace()
        '
        ' Function : getValue
        ' ---------------------------------------------------------------------------------------------------------------- -
        '
        getValue = ""
        Dim intPos As Integer
        Dim strTemp As String
        ' InStr matches the key anywhere in the token, not only at its start.
        intPos = InStr(strAssign, strLeft & "=")
        ' "NAME=" alone passes this test (length 5 is greater than position 1), so an empty value
        ' counts as valid.
        If intPos > 0 And strAssign.Length > intPos Then
            strTemp = Mid$(strAssign, intPos + strLeft.Length + 1, strAssign.Length - (intPos - 1 - strLeft.Length))
            getValue = Replace(strTemp, "%", " ")
            blnCLI_Valid = True
        Else
            blnCLI_Valid = False
            ' The failure result is a message rather than a value, so callers must test
            ' blnCLI_Valid before using it.
            getValue = "Invalid command line option : " + strAssign + ", expected " + strLeft + "=<value>"
        End If
    End Function
    ''' <summary>
    ''' Like getValue, but it accepts any key before the first "=" and sets no validity flag. A
    ''' failure returns "".
    ''' </summary>
    Function getValue3(ByRef strAssign As String) As String
        ' ---------------------------------------------------------------------------------------------------------------- -
        ' parse space
        '
        ' enter   : strAssign = left=value
        '
        ' exit    : value
        '
        ' uses    : InStr(), Mid(), Replace()
        '
        ' Function : getValue3
        ' ---------------------------------------------------------------------------------------------------------------- -
        '
        getValue3 = ""
        Dim intPos As Integer
        Dim strTemp As String
        intPos = InStr(strAssign, "=")
        If intPos > 0 And strAssign.Length > intPos Then
            strTemp = Mid$(strAssign, intPos + 1, strAssign.Length - (intPos - 1))
            getValue3 = Replace(strTemp, "%", " ")
        Else
            getValue3 = ""
        End If
    End Function
    ''' <summary>
    ''' For NAME="abc" it skips the opening quote, finds the closing quote at position 4 of abc",
    ''' and returns "abc". Unquoted values are returned as they are, with no % replacement.
    ''' </summary>
    Function getValue2(ByRef strAssign As String) As String
        ' ---------------------------------------------------------------------------------------------------------------- -
        ' parse space
        '
        ' enter   : strAssign = left="value"
        '
        ' exit    : value
        '
        ' uses    : InStr(), Mid()
        '
        ' Function : getValue2
        ' ---------------------------------------------------------------------------------------------------------------- -
        '
        getValue2 = ""
        Dim intPos As Integer
        Dim intPos2 As Integer
        Dim strTemp As String

        intPos = InStr(strAssign, "=")
        If intPos > 0 And strAssign.Length > intPos Then
            If Mid$(strAssign, intPos + 1, 1) = """" Then
                strTemp = Mid$(strAssign, intPos + 2)
                Debug.Print("strTemp = " & strTemp)
                intPos2 = InStr(strTemp, """")
                ' With no closing quote the result stays "".
                If intPos2 > 0 Then
                    getValue2 = Mid$(strTemp, 1, intPos2 - 1)
                End If
                Debug.Print("value = " & getValue2)
            Else
                getValue2 = Mid$(strAssign, intPos + 1, strAssign.Length - (intPos - 1))
            End If
        Else
            getValue2 = ""
        End If
    End Function

End Module
