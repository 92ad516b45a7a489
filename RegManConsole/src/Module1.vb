''' <summary>
''' Console entry point that logs start-up, parses slash-separated options from the command line
''' into the public fields, calls RunRoutine and logs shutdown. Every option is read before
''' RunRoutine runs, so the fields hold their final values by then.
''' </summary>
Module Module1

    Public strComputerID As String = Environ("COMPUTERNAME")
    ''' <summary>
    ''' Ends with a backslash so that file names can be appended directly.
    ''' </summary>
    Public strProjDir As String = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location) & "\"
    ''' <summary>
    ''' Stays Nothing unless PROJECTWISE mode finds a file option.
    ''' </summary>
    Public strRegFilePath As String = Nothing
    Public blnDebug As Boolean = False
    Public blnTesting As Boolean = False
    Public blnPWSource As Boolean = False
    Public intMaxBytes As Integer = 500000
    Public Sub Main()

        Write2Log(Diagnostics.EventLogEntryType.Information, "I-1-001", "RegManConsole-Main()", "Console Start:  The RegMan console application is starting.", False)
        Dim strCmdLine As String = Command()
        ' A command line without any "/" is passed through ConvertCommandSyntax before splitting.
        If Not strCmdLine.Contains("/") Then
            strCmdLine = ConvertCommandSyntax(strCmdLine)
        End If
        blnDebug = False
        ' Testing is on unless a testing option turns it off.
        blnTesting = True
        ' The text before the first "/" becomes element 0 and matches no option.
        Dim strArray() As String = strCmdLine.Split("/")
        Dim intI As Integer

        For intI = 0 To strArray.Length - 1
            If Trim(strArray(intI).ToLower).StartsWith("debug") Then
                ' Any other ending turns the flag off: "debug=t" and "debug=true" set True, while
                ' "debug=yes" sets False.
                If (Trim(strArray(intI).ToLower).EndsWith("true") = True) Or (Trim(strArray(intI).ToLower).EndsWith("t") = True) Then
                    blnDebug = True
                Else
                    blnDebug = False
                End If

            ElseIf Trim(strArray(intI).ToLower).StartsWith("testing") Then
                If (Trim(strArray(intI).ToLower).EndsWith("true") = True) Or (Trim(strArray(intI).ToLower).EndsWith("t") = True) Then
                    blnTesting = True
                Else
                    blnTesting = False
                End If
            ElseIf Trim(strArray(intI).ToLower).StartsWith("mode") Then
                ' The master, update and site_locator modes return from Main without calling
                ' RunRoutine or logging the stop message.
                If Trim(strArray(intI).ToLower).EndsWith("master") Then
                    Exit Sub
                ElseIf Trim(strArray(intI).ToLower).EndsWith("update") Then
                    Exit Sub
                ElseIf Trim(strArray(intI).ToLower).EndsWith("pw") Or Trim(strArray(intI).ToLower).EndsWith("projectwise") Then
                    Write2Log(EventLogEntryType.Information, "I-1-002", "RegManConsole-Main()", "The RegMan console application is in PROJECTWISE mode.", False)
                    Dim intX As Integer
                    ' Scans every token again, so /file is found whether it comes before or after
                    ' /mode.
                    For intX = 0 To strArray.Length - 1
                        If Trim(strArray(intX).ToLower).StartsWith("file") Then
                            Dim strArray2() As String = Trim(strArray(intX)).Split("=")
                            ' A file token without "=" ends the search.
                            If strArray2.Length < 2 Then Exit For
                            ' For example "/file=C:\a.resourcelist" stores
                            ' GetPWFiles("C:\a.resourcelist").ToString.
                            If strArray2(1).ToLower.EndsWith("resourcelist") Then
                                strRegFilePath = GetPWFiles(Trim(strArray2(1))).ToString
                            Else
                                strRegFilePath = Trim(strArray2(1))
                            End If
                            blnPWSource = True
                        End If
                    Next
                ElseIf Trim(strArray(intI).ToLower).EndsWith("site_locator") Then
                    Exit Sub
                End If
            ElseIf Trim(strArray(intI).ToLower).StartsWith("dsname") Then
            ElseIf Trim(strArray(intI).ToLower).StartsWith("dsqualname") Then
            ElseIf Trim(strArray(intI).ToLower).StartsWith("projname") Then
            ElseIf Trim(strArray(intI).ToLower).StartsWith("projno") Then
            ElseIf Trim(strArray(intI).ToLower).StartsWith("pwworkdir") Then
            End If
        Next

        ' Also runs when no mode option was given.
        RunRoutine()
        Write2Log(Diagnostics.EventLogEntryType.Information, "I-1-003", "RegManConsole-Main()", "Console Stop:  The RegMan console application is stopping.", False)
    End Sub

End Module
