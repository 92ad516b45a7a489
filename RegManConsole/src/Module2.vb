Imports System.IO
Imports System.Xml
Imports ICSharpCode

Module Module2


    ''' <summary>
    ''' Writes a line of text to the log file.  The log is contained within an xml file in "XML" format.  Nothing happens here if the Debug setting is false and debugonly = true.
    ''' </summary>
    ''' <param name="strTag">The message tag</param>
    ''' <param name="strProcedure">The procedure from which the message was sent</param>
    ''' <param name="strMsg">The actual text message</param>
    ''' <param name="blnDebugOnly">Whether or not the message should be logged when Debug=False</param>
    ''' <remarks></remarks>
    Public Sub Write2Log(ByVal MsgType As EventLogEntryType, ByVal strTag As String, ByVal strProcedure As String, ByVal strMsg As String, ByVal blnDebugOnly As Boolean)

        ' check to confirm whether or not debug only statement need be written
        If blnDebugOnly Then
            If Not blnDebug Then
                Exit Sub
            End If
        End If

        ' define general log file variables
        Dim strLogPath As String = strProjDir & "regman_log.xml"

        ' define the log file xml variables
        Dim objFileInfo As System.IO.FileInfo = New FileInfo(strLogPath)
        Dim objXMLDoc As System.Xml.XmlDocument
        Dim objRoot As System.Xml.XmlNode
        Dim objEntry As System.Xml.XmlNode
        Dim objUTCDateTime As System.Xml.XmlElement
        Dim objComputerID As System.Xml.XmlElement
        Dim objCategory As System.Xml.XmlElement
        Dim objTag As System.Xml.XmlElement
        Dim objProcedure As System.Xml.XmlElement
        Dim objMessage As System.Xml.XmlElement

        ' first confirm the existence of the log file
        ' if the routine returns false then the file does not exist and needs to be created
        Try
            If Not objFileInfo.Exists Then
                ' does not exist, then create
                CreateLogFile()
            End If
        Catch excError As Exception
            Exit Sub
        End Try
        ' another file existence check is to verify whether or not the file has reached max size
        Try
            If IsMaxSize() Then

                ' if max size has been reached then delete the current log file and start a new one
                System.IO.File.Delete(strLogPath)

                CreateLogFile()
            End If
        Catch excError As Exception
            Exit Sub
        End Try

        objXMLDoc = New XmlDocument

        ' load the xml document
        Try
            objXMLDoc.Load(strLogPath)
        Catch excError As Exception
            Exit Sub
        End Try

        objRoot = objXMLDoc.Item("LOG")
        objEntry = objXMLDoc.CreateElement("ENTRY")
        objUTCDateTime = objXMLDoc.CreateElement("UTCDATE")
        objUTCDateTime.InnerText = Format$(System.DateTime.Now.ToUniversalTime, "MM\/dd\/yyyy HH:mm:ss")
        objEntry.AppendChild(objUTCDateTime)
        objComputerID = objXMLDoc.CreateElement("COMPUTERID")
        objComputerID.InnerText = strComputerID
        objEntry.AppendChild(objComputerID)
        objCategory = objXMLDoc.CreateElement("CATEGORY")
        objCategory.InnerText = MsgType.ToString
        objEntry.AppendChild(objCategory)
        objTag = objXMLDoc.CreateElement("TAG")
        objTag.InnerText = strTag
        objEntry.AppendChild(objTag)
        objProcedure = objXMLDoc.CreateElement("PROCEDURE")
        objProcedure.InnerText = strProcedure
        objEntry.AppendChild(objProcedure)
        objMessage = objXMLDoc.CreateElement("MESSAGE")
        objMessage.InnerText = strMsg
        objEntry.AppendChild(objMessage)
        objRoot.AppendChild(objEntry)

        Try
            System.IO.File.SetAttributes(strLogPath, CType(FileAttribute.Normal, IO.FileAttributes))
            objXMLDoc.Save(strLogPath)
        Catch excError As Exception
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Creates a log file for debug mode purposes only.  The log is contained within an xml file in "XML" format
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateLogFile()

        ' create the comments
        Dim strComments As String = "This xml file contains the message data (error, information) used by the RegMan program in accordance with SOLVAFEN corporate policy."

        ' create the file path
        Dim strFilePath As String = strProjDir & "regman_log.xml"

        ' create the xml log file
        Dim xWrtr As XmlTextWriter = New XmlTextWriter(strFilePath, System.Text.Encoding.Default)
        xWrtr.WriteStartDocument()
        xWrtr.WriteComment(strComments)
        xWrtr.WriteComment("DO NOT EDIT or DELETE!!!")
        xWrtr.WriteStartElement("LOG")
        xWrtr.WriteEndElement()
        xWrtr.WriteEndDocument()
        xWrtr.Flush()
        xWrtr.Close()
        xWrtr = Nothing

    End Sub


    ''' <summary>
    ''' Reports whether or not the log file has grown to its maximum size
    ''' </summary>
    ''' <returns>true/false</returns>
    ''' <remarks></remarks>
    Public Function IsMaxSize() As Boolean

        ' define the log file xml variables
        Dim strLogPath As String = strProjDir & "regman_log.xml"
        Dim objFileInfo As System.IO.FileInfo = New FileInfo(strLogPath)
        Dim lngFileByteSize As Long
        Dim blnMaxSize As Boolean = False

        ' first confirm the existence of the log file
        If objFileInfo.Exists Then

            ' check the size of the file
            lngFileByteSize = objFileInfo.Length

            ' test the size against the maximum, if greater then set the check to true
            If Not lngFileByteSize <= intMaxBytes Then
                blnMaxSize = True
            End If

        End If

        Return blnMaxSize

    End Function


    ''' <summary>
    ''' Converts the parameter string from the original version syntax to the new syntax
    ''' </summary>
    ''' <param name="strCommand">The string provided in the arguments</param>
    ''' <returns>Updated syntax string to provide to the Main routine executable</returns>
    ''' <remarks>Used for backward compatibility</remarks>
    Public Function ConvertCommandSyntax(ByVal strCommand As String) As String

        Dim strTemp() As String = strCommand.Split(",")

        strTemp(0) = "/debug=" & Trim(strTemp(0))
        strTemp(1) = "/testing=" & Trim(strTemp(1))

        Select Case Trim(strTemp(2).ToLower)
            Case Is = "master", "update"
                strTemp(2) = "/mode=" & Trim(strTemp(2))
                GoTo Finished
            Case Else
                strTemp(2) = "/mode=pw /file=" & Trim(strTemp(2))
        End Select

Finished:
        Return strTemp(0) & " " & strTemp(1) & " " & strTemp(2)

    End Function


    ''' <summary>
    ''' Reports whether or not the processor architecture is 64-bit.
    ''' </summary>
    ''' <returns>true/false</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function Is64Bit() As Boolean
        If Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE").Contains("64") Then
            Return True
        Else
            Return False
        End If
    End Function

    'Function to get the version number of the file provided
    Public Function GetEXEVersion(ByVal strFile As String) As String
        Dim myFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(strFile)
        Return myFileVersionInfo.FileVersion
    End Function

    'Function to get the version of the operating system
    Public Function GetOSVersion() As String

        Dim strOSVer As String = Nothing
        Dim strVersion As String = Nothing

        With System.Environment.OSVersion
            Select Case .Platform
                Case PlatformID.Win32NT
                    Select Case .Version.Major
                        Case 5
                            Select Case .Version.Minor
                                Case 1
                                    strOSVer = "XP"
                            End Select
                        Case 6
                            Select Case .Version.Minor
                                Case 0
                                    strOSVer = "Vista"
                                Case 1
                                    strOSVer = "W7"
                                Case 2
                                    strOSVer = "W10"
                            End Select
                    End Select
            End Select
        End With

        If Is64Bit() Then
            strVersion = strOSVer & "-64"
        Else
            strVersion = strOSVer & "-32"
        End If

        Return strVersion

    End Function


    ''' <summary>
    ''' Uncompresses a zip file
    ''' </summary>
    ''' <param name="strZipFile">The name of the of the file to be uncompressed</param>
    ''' <param name="strZipDir">The path of where the file to be uncompressed is located</param>
    ''' <returns>TRUE or FALSE</returns>
    ''' <remarks></remarks>
    Public Function UncompressFile(ByVal strZipFile As String, ByVal strZipDir As String) As Boolean

        Try
            Dim oFastZip As New ICSharpCode.SharpZipLib.Zip.FastZip
            oFastZip.ExtractZip(strZipFile, strZipDir, "")
        Catch excError As Exception
            Return False
        End Try

        Return True

    End Function

    Public Function GetIPCount() As Integer
        Dim szIP As String = Nothing
        Dim IPHost As System.Net.IPHostEntry
        Dim intKnt As Integer
        Dim intMax As Integer
        IPHost = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName())
        Try
            intKnt = 0
            Do
                szIP = IPHost.AddressList.GetValue(intKnt).ToString
                intKnt = intKnt + 1
            Loop Until intKnt > 999
            intMax = intKnt
        Catch ex As Exception
            intMax = intKnt
        End Try
        Return intMax
    End Function


    ''' <summary>
    ''' Read datasets from per record
    ''' </summary>
    ''' <param name="strFile">The list of xml settings file</param>
    ''' <returns>Single dataset of registry settings XML file</returns>
    ''' <remarks></remarks>
    ''' 
    Public Function CreateDataset(ByVal strFile As String) As DataSet
        Dim dsData As New DataSet()
        Dim intCounter As Integer
        Dim dsDataTemp As New DataSet()
        Dim strTempFile As String
        Dim strArrFileSet() As String

        strArrFileSet = strFile.Split("|"c)

        For intCounter = 0 To strArrFileSet.Length - 1
            strTempFile = strProjDir & "tmp" & intCounter & ".xml"
            Write2Log(EventLogEntryType.Information, "I-2-001", "RegManConsole-CreateDataset()", "Processing the registry settings file:  " & strArrFileSet(intCounter), False)

            'Read encrypted XML and write to temp location
            Decryption.DecryptXML(strArrFileSet(intCounter), strTempFile)

            'Read decrypted XML from temp location
            Try
                dsData = New DataSet()
                dsData.ReadXml(strTempFile)
                dsDataTemp.Merge(dsData)
            Catch ex As Exception
                If Dir$(strTempFile, FileAttribute.Normal) <> "" Then
                    Kill(strTempFile)
                End If

                Return Nothing
            End Try

            If Dir$(strTempFile, FileAttribute.Normal) <> "" Then
                Kill(strTempFile)
            End If
        Next
        Return dsDataTemp

    End Function


    Public Sub WriteTXT(ByVal strFilePath As String, ByVal astrLineText() As String)

        Dim strLine As String


        If Not Directory.Exists(Path.GetDirectoryName(strFilePath)) Then
            Directory.CreateDirectory(Path.GetDirectoryName(strFilePath))
        End If
        Using sw As StreamWriter = New StreamWriter(strFilePath)
            For Each strLine In astrLineText
                sw.WriteLine(strLine)
            Next
        End Using

    End Sub

    Public Sub RunRoutine()

        ' define local variables
        Dim intResult As Integer

        ' processing regsetting.xml for the first time loading as documents
        intResult = ProcessRegSettings()

        ' work with the custom result
        Select Case intResult
            Case Is = -3
                If blnPWSource Then
                    Write2Log(EventLogEntryType.Error, "E-2-001", "RegManConsole-RunRoutine()", "Failed to add the ProjectWise registry setting information to the registry.", False)
                End If
            Case Is = -2
                If blnPWSource Then
                    Write2Log(EventLogEntryType.Error, "E-2-002", "RegManConsole-RunRoutine()", "The ProjectWise registry settings dataset was empty.", False)
                End If
            Case Is = -1
                If blnPWSource Then
                    Write2Log(EventLogEntryType.Error, "E-2-003", "RegManConsole-RunRoutine()", "Failed to read the ProjectWise registry settings file.", False)
                End If
            Case Is = 0
                If blnPWSource Then
                    Write2Log(EventLogEntryType.Information, "I-2-002", "RegManConsole-RunRoutine()", "Could not determine the status for the process of the ProjectWise registry settings file.", False)
                End If
            Case Is = 1
                Write2Log(EventLogEntryType.Information, "I-2-003", "RegManConsole-RunRoutine()", "Successfully processed the ProjectWise registry settings file:  regsettings.xml.", False)
        End Select

        ' log completion message
        Write2Log(EventLogEntryType.Information, "I-2-004", "RegManConsole-RunRoutine()", "The registry settings update is completed.", False)

    End Sub


    Public Function ProcessRegSettings() As Integer

        ' returns integer result
        ' 1 = successful
        ' 0 = unsuccessful
        ' -1 = failed to read source
        ' -2 = .xml dataset is empty or "nothing"
        ' -3 = failed to process update file to workspace successfully

        ' define local variables
        Dim intKnt As Integer
        Dim intResult As Integer = 0
        Dim dsData As New DataSet()

        ' import the UPDATE file into the dataset which represents the original download file(s)
        Try

            dsData = CreateDataset(strRegFilePath)

        Catch excError As Exception

            ' log error
            Write2Log(EventLogEntryType.Error, "E-2-004", "RegManConsole-ProcessRegSettings()", excError.Message, False)

            Return -1

        End Try

        If dsData Is Nothing OrElse dsData.Tables.Count = 0 Then
            Return -2
        End If

        ' log counting message
        Write2Log(EventLogEntryType.Information, "I-2-005", "RegManConsole-ProcessRegSettings()", "There were " & dsData.Tables(0).Rows.Count & " registry settings to validate for this machine.", True)

        ' loop through the datarows collection
        Try

            ' Start looping
            For intKnt = 0 To dsData.Tables(0).Rows.Count - 1

                ' log starting message
                Write2Log(EventLogEntryType.Information, "I-2-006", "RegManConsole-ProcessRegSettings()", "Processing registry setting #" & intKnt + 1 & ".", True)

                ' log the key to be processed
                Write2Log(EventLogEntryType.Information, "I-2-007", "RegManConsole-ProcessRegSettings()", dsData.Tables(0).Rows(intKnt)("RegKeyLoc") & "\" & dsData.Tables(0).Rows(intKnt)("RegKeyName") & " = " & dsData.Tables(0).Rows(intKnt)("RegKeyVal"), True)

                ' define local variables
                Dim arrKey() As String = dsData.Tables(0).Rows(intKnt)("RegKeyLoc").ToString.Split("\")

                ' Check for setting creation
                If InStr(dsData.Tables(0).Rows(intKnt)("UpdateFlag").ToString, "ADD" & ";", CompareMethod.Binary) > 0 Then

                    ' confirm if key exists
                    For intCtr As Integer = 1 To arrKey.Length - 1

                        If Not IsKeyCreated(arrKey, intCtr) Then

                            ' create the key
                            CreateKey(arrKey, intCtr)

                        End If
                    Next
                End If

                ' Get the pathway for this 
                Dim objRegLoc As New System.Text.StringBuilder

                For intCtr As Integer = 1 To arrKey.Length - 1
                    objRegLoc.Append(arrKey(intCtr))
                    'Append a separator except after the last term
                    If intCtr < arrKey.Length - 1 Then objRegLoc.Append("\")
                Next

                ' Check for setting deletion
                If InStr(dsData.Tables(0).Rows(intKnt)("UpdateFlag").ToString, "DELETE" & ";", CompareMethod.Binary) > 0 Then
                    DeleteRegistryKey(arrKey(0), objRegLoc.ToString, dsData.Tables(0).Rows(intKnt)("RegKeyName").ToString, intKnt + 1)
                Else
                    ' write the registry value
                    If InStr(dsData.Tables(0).Rows(intKnt)("UpdateFlag").ToString, "ADD" & ";", CompareMethod.Binary) > 0 And InStr(dsData.Tables(0).Rows(intKnt)("UpdateFlag").ToString, "EDIT" & ";", CompareMethod.Binary) = 0 Then
                        ' Write the registry value for Addition only - - Add only if doesn't exist, don't overwrite
                        WriteRegistryValue(arrKey(0), objRegLoc.ToString, dsData.Tables(0).Rows(intKnt)("RegKeyName").ToString, dsData.Tables(0).Rows(intKnt)("RegKeyVal").ToString, dsData.Tables(0).Rows(intKnt)("RegKeyType").ToString, True, False, intKnt + 1)
                    ElseIf InStr(dsData.Tables(0).Rows(intKnt)("UpdateFlag").ToString, "EDIT" & ";", CompareMethod.Binary) > 0 And InStr(dsData.Tables(0).Rows(intKnt)("UpdateFlag").ToString, "ADD" & ";", CompareMethod.Binary) = 0 Then
                        ' Write the registry value for Editing only - - Overwrite only if it exists, don't add
                        WriteRegistryValue(arrKey(0), objRegLoc.ToString, dsData.Tables(0).Rows(intKnt)("RegKeyName").ToString, dsData.Tables(0).Rows(intKnt)("RegKeyVal").ToString, dsData.Tables(0).Rows(intKnt)("RegKeyType").ToString, False, True, intKnt + 1)
                    ElseIf InStr(dsData.Tables(0).Rows(intKnt)("UpdateFlag").ToString, "ADD" & ";", CompareMethod.Binary) > 0 And InStr(dsData.Tables(0).Rows(intKnt)("UpdateFlag").ToString, "EDIT" & ";", CompareMethod.Binary) > 0 Then
                        ' Write the registry value for Editing and Creating - Add if doesn't exist, overwrite if it does
                        WriteRegistryValue(arrKey(0), objRegLoc.ToString, dsData.Tables(0).Rows(intKnt)("RegKeyName").ToString, dsData.Tables(0).Rows(intKnt)("RegKeyVal").ToString, dsData.Tables(0).Rows(intKnt)("RegKeyType").ToString, True, True, intKnt + 1)
                    Else
                        Write2Log(EventLogEntryType.Information, "I-2-008", "RegManConsole-ProcessRegSettings()", "Bypassing registry setting #" & intKnt + 1 & ".", True)
                    End If
                End If

            Next

            ' set the return variable to successful
            intResult = 1

        Catch excError As Exception

            ' log error
            Write2Log(EventLogEntryType.Error, "E-2-005", "RegManConsole-ProcessRegSettings()", excError.Message, False)

            Return -3

        End Try

        Return intResult

    End Function

    Public Sub WriteRegistryValue(ByVal strParentKey As String, ByVal strChildKey As String, ByVal strName As String, ByVal strValue As String, ByVal strType As String, ByVal blnAdd As Boolean, ByVal blnEdit As Boolean, Optional ByVal intRecord As Integer = 0)


        ' variables
        Dim objRegKey As Microsoft.Win32.RegistryKey
        Dim objRegVal As Microsoft.Win32.RegistryValueKind
        Dim objValue As Object = strValue

        '                                    "HKCR,HKEY_CLASSES_ROOT,\
        '                                    "HKCU,HKEY_CURRENT_USER,\
        '                                    "HKLM,HKEY_LOCAL_MACHINE,\
        '                                    "HKU,HKEY_USERS,\
        '                                    "HKCC,HKEY_CURRENT_CONFIG,\

        'REG_SZ               String.
        'REG_BINARY           Binary data or any data of an unknown format.
        'REG_DWORD            Unsigned 32-bit number.
        'REG_QWORD            Unsigned 64-bit number.
        'REG_MULTI_SZ         Array of null-terminated strings.
        'REG_EXPAND_SZ        Null-terminated string that controls a RegistryKey value name for environment variables.

        'Registry Value Kinds for use with the RegRiteValueFunction
        ' Summary:
        '    Specifies the data types to use when storing values in the registry, or identifies
        '    the data type of a value in the registry.
        Select Case strType
            Case Is = "REG_BINARY" ' Binary data in any form.
                objRegVal = Microsoft.Win32.RegistryValueKind.Binary
                objValue = Enumerable.Range(0, strValue.Length \ 2).Select(Function(i) Convert.ToByte(strValue.Substring(i * 2, 2), 16)).ToArray
            Case Is = "REG_DWORD" ' DWord Value
                objRegVal = Microsoft.Win32.RegistryValueKind.DWord
            Case Is = "REG_EXPAND_SZ" ' Null-terminated string that contains unexpanded references to environment variables (for example, "%PATH%"). It will be a Unicode or ANSI string depending on whether you use the Unicode or ANSI functions. To expand the environment variable references, use the ExpandEnvironmentStrings function. String
                objRegVal = Microsoft.Win32.RegistryValueKind.ExpandString
            Case Is = "REG_MULTI_SZ" ' Array of null-terminated strings, terminated by two null characters. MultiString
                objRegVal = Microsoft.Win32.RegistryValueKind.MultiString
                objValue = Split(strValue, "\0")
            Case Is = "REG_QWORD" ' QWord Value
                objRegVal = Microsoft.Win32.RegistryValueKind.QWord
            Case Is = "REG_SZ" ' Null-terminated string, it will be a Unicode or ANSI string. String
                objRegVal = Microsoft.Win32.RegistryValueKind.String
            Case Else
                objRegVal = Microsoft.Win32.RegistryValueKind.String
        End Select


        Select Case strParentKey
            Case Is = "HKCR", "HKEY_CLASSES_ROOT"
                ' write to HKEY_CLASSES_ROOT
                ' get the SubKey HKEY_CLASSES_ROOT
                objRegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(strChildKey, True)
                If objRegKey Is Nothing Then
                    If Not blnAdd Then
                        ' do not create the Key because this setting is only to edit existing values
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-009", "RegManConsole-WriteRegistryValue()", "Registry setting #" & intRecord & " does not exist.", True)
                        End If
                        Exit Sub
                    Else
                        ' create the Key
                        Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(strChildKey)
                        ' Create Key for the specified location
                        objRegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(strChildKey, True)
                        objRegKey.SetValue(strName, objValue, objRegVal)
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-010", "RegManConsole-WriteRegistryValue()", "Adding registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    End If
                End If
                If objRegKey.GetValue(strName) Is Nothing Then
                    If Not blnAdd Then
                        ' do not create the Key because this setting is only to edit existing values
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-011", "RegManConsole-WriteRegistryValue()", "Registry setting #" & intRecord & " does not exist.", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    Else
                        ' Create the Key
                        objRegKey.SetValue(strName, objValue, objRegVal)
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-012", "RegManConsole-WriteRegistryValue()", "Adding registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    End If
                End If
                If Not blnEdit Then
                    ' do not overwrite the Key because this setting is only to add new values
                    If intRecord > 0 Then
                        Write2Log(EventLogEntryType.Information, "I-2-013", "RegManConsole-WriteRegistryValue()", "Bypassing registry setting #" & intRecord & ".", True)
                    End If
                    objRegKey.Close()
                    Exit Sub
                End If
                objRegKey.SetValue(strName, objValue, objRegVal)
                If intRecord > 0 Then
                    Write2Log(EventLogEntryType.Information, "I-2-014", "RegManConsole-WriteRegistryValue()", "Editing registry setting #" & intRecord & ".", True)
                End If
                objRegKey.Close()
            Case Is = "HKCU", "HKEY_CURRENT_USER"
                ' write to HKEY_CURRENT_USER
                ' get the SubKey HKEY_CURRENT_USER
                objRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strChildKey, True)
                If objRegKey Is Nothing Then
                    If Not blnAdd Then
                        ' do not create the Key because this setting is only to edit existing values
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-015", "RegManConsole-WriteRegistryValue()", "Registry setting #" & intRecord & " does not exist.", True)
                        End If
                        Exit Sub
                    Else
                        ' create the Key
                        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(strChildKey)
                        ' Create Key for the specified location
                        objRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strChildKey, True)
                        objRegKey.SetValue(strName, objValue, objRegVal)
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-016", "RegManConsole-WriteRegistryValue()", "Adding registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    End If
                End If
                If objRegKey.GetValue(strName) Is Nothing Then
                    If Not blnAdd Then
                        ' do not create the Key because this setting is only to edit existing values
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-017", "RegManConsole-WriteRegistryValue()", "Registry setting #" & intRecord & " does not exist.", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    Else
                        ' Create the Key
                        objRegKey.SetValue(strName, objValue, objRegVal)
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-018", "RegManConsole-WriteRegistryValue()", "Adding registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    End If
                End If
                If Not blnEdit Then
                    ' do not overwrite the Key because this setting is only to add new values
                    If intRecord > 0 Then
                        Write2Log(EventLogEntryType.Information, "I-2-019", "RegManConsole-WriteRegistryValue()", "Bypassing registry setting #" & intRecord & ".", True)
                    End If
                    objRegKey.Close()
                    Exit Sub
                End If
                objRegKey.SetValue(strName, objValue, objRegVal)
                If intRecord > 0 Then
                    Write2Log(EventLogEntryType.Information, "I-2-020", "RegManConsole-WriteRegistryValue()", "Editing registry setting #" & intRecord & ".", True)
                End If
                objRegKey.Close()
            Case Is = "HKLM", "HKEY_LOCAL_MACHINE"
                ' write to HKEY_LOCAL_MACHINE
                ' get the SubKey HKEY_LOCAL_MACHINE
                objRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strChildKey, True)
                If objRegKey Is Nothing Then
                    If Not blnAdd Then
                        ' do not create the Key because this setting is only to edit existing values
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-021", "RegManConsole-WriteRegistryValue()", "Registry setting #" & intRecord & " does not exist.", True)
                        End If
                        Exit Sub
                    Else
                        ' create the Key
                        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(strChildKey)
                        ' Create Key for the specified location
                        objRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strChildKey, True)
                        objRegKey.SetValue(strName, objValue, objRegVal)
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-022", "RegManConsole-WriteRegistryValue()", "Adding registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    End If
                End If
                If objRegKey.GetValue(strName) Is Nothing Then
                    If Not blnAdd Then
                        ' do not create the Key because this setting is only to edit existing values
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-023", "RegManConsole-WriteRegistryValue()", "Registry setting #" & intRecord & " does not exist.", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    Else
                        ' Create the Key
                        objRegKey.SetValue(strName, objValue, objRegVal)
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-024", "RegManConsole-WriteRegistryValue()", "Adding registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    End If
                End If
                If Not blnEdit Then
                    ' do not overwrite the Key because this setting is only to add new values
                    If intRecord > 0 Then
                        Write2Log(EventLogEntryType.Information, "I-2-025", "RegManConsole-WriteRegistryValue()", "Bypassing registry setting #" & intRecord & ".", True)
                    End If
                    objRegKey.Close()
                    Exit Sub
                End If
                objRegKey.SetValue(strName, objValue, objRegVal)
                If intRecord > 0 Then
                    Write2Log(EventLogEntryType.Information, "I-2-026", "RegManConsole-WriteRegistryValue()", "Editing registry setting #" & intRecord & ".", True)
                End If
                objRegKey.Close()
            Case Is = "HKU", "HKEY_USERS"
                ' write to HKEY_USERS
                ' get the SubKey HKEY_USERS
                objRegKey = Microsoft.Win32.Registry.Users.OpenSubKey(strChildKey, True)
                If objRegKey Is Nothing Then
                    If Not blnAdd Then
                        ' do not create the Key because this setting is only to edit existing values
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-027", "RegManConsole-WriteRegistryValue()", "Registry setting #" & intRecord & " does not exist.", True)
                        End If
                        Exit Sub
                    Else
                        ' create the Key
                        Microsoft.Win32.Registry.Users.CreateSubKey(strChildKey)
                        ' Create Key for the specified location
                        objRegKey = Microsoft.Win32.Registry.Users.OpenSubKey(strChildKey, True)
                        objRegKey.SetValue(strName, objValue, objRegVal)
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-028", "RegManConsole-WriteRegistryValue()", "Adding registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    End If
                End If
                If objRegKey.GetValue(strName) Is Nothing Then
                    If Not blnAdd Then
                        ' do not create the Key because this setting is only to edit existing values
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-029", "RegManConsole-WriteRegistryValue()", "Registry setting #" & intRecord & " does not exist.", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    Else
                        ' Create the Key
                        objRegKey.SetValue(strName, objValue, objRegVal)
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-030", "RegManConsole-WriteRegistryValue()", "Adding registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    End If
                End If
                If Not blnEdit Then
                    ' do not overwrite the Key because this setting is only to add new values
                    If intRecord > 0 Then
                        Write2Log(EventLogEntryType.Information, "I-2-031", "RegManConsole-WriteRegistryValue()", "Bypassing registry setting #" & intRecord & ".", True)
                    End If
                    objRegKey.Close()
                    Exit Sub
                End If
                objRegKey.SetValue(strName, objValue, objRegVal)
                If intRecord > 0 Then
                    Write2Log(EventLogEntryType.Information, "I-2-032", "RegManConsole-WriteRegistryValue()", "Editing registry setting #" & intRecord & ".", True)
                End If
                objRegKey.Close()
            Case Is = "HKCC", "HKEY_CURRENT_CONFIG"
                ' write to HKEY_CURRENT_CONFIG
                ' get the SubKey HKEY_CURRENT_CONFIG
                objRegKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(strChildKey, True)
                If objRegKey Is Nothing Then
                    If Not blnAdd Then
                        ' do not create the Key because this setting is only to edit existing values
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-033", "RegManConsole-WriteRegistryValue()", "Registry setting #" & intRecord & " does not exist.", True)
                        End If
                        Exit Sub
                    Else
                        ' create the Key
                        Microsoft.Win32.Registry.CurrentConfig.CreateSubKey(strChildKey)
                        ' Create Key for the specified location
                        objRegKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(strChildKey, True)
                        objRegKey.SetValue(strName, objValue, objRegVal)
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-034", "RegManConsole-WriteRegistryValue()", "Adding registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    End If
                End If
                If objRegKey.GetValue(strName) Is Nothing Then
                    If Not blnAdd Then
                        ' do not create the Key because this setting is only to edit existing values
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-035", "RegManConsole-WriteRegistryValue()", "Registry setting #" & intRecord & " does not exist.", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    Else
                        ' Create the Key
                        objRegKey.SetValue(strName, objValue, objRegVal)
                        If intRecord > 0 Then
                            Write2Log(EventLogEntryType.Information, "I-2-036", "RegManConsole-WriteRegistryValue()", "Adding registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                        Exit Sub
                    End If
                End If
                If Not blnEdit Then
                    ' do not overwrite the Key because this setting is only to add new values
                    If intRecord > 0 Then
                        Write2Log(EventLogEntryType.Information, "I-2-037", "RegManConsole-WriteRegistryValue()", "Bypassing registry setting #" & intRecord & ".", True)
                    End If
                    objRegKey.Close()
                    Exit Sub
                End If
                objRegKey.SetValue(strName, objValue, objRegVal)
                If intRecord > 0 Then
                    Write2Log(EventLogEntryType.Information, "I-2-038", "RegManConsole-WriteRegistryValue()", "Editing registry setting #" & intRecord & ".", True)
                End If
                objRegKey.Close()
            Case Else
                If intRecord > 0 Then
                    Write2Log(EventLogEntryType.Information, "I-2-039", "RegManConsole-WriteRegistryValue()", "Bypassing registry setting #" & intRecord & ".", True)
                End If
                Exit Sub
        End Select
    End Sub

    Public Function ReadRegistryValue(ByVal strParentKey As String, ByVal strKey As String, ByVal strName As String) As String

        '  Profile Types      Root Keys
        'HKCR HKEY_CLASSES_ROOT (Location of the File Extension Associations)
        'HKCU        HKEY_CURRENT_USER (Location of the users current settings)
        'HKLM        HKEY_LOCAL_MACHINE (Location of System Settings)
        'HKU HKEY_USERS (Location of Default User Settings)
        'HKCC        HKEY_CURRENT_CONFIG (Location of the currently used hardware settings)

        Dim objRegKey As Microsoft.Win32.RegistryKey = Nothing
        Dim strRegVal As String


        ' open registry key
        Select Case strParentKey
            Case Is = "HKCR", "HKEY_CLASSES_ROOT"
                ' read from HKEY_CLASSES_ROOT
                objRegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(strKey)
            Case Is = "HKCU", "HKEY_CURRENT_USER"
                ' read from HKEY_CURRENT_USER
                objRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strKey)
            Case Is = "HKLM", "HKEY_LOCAL_MACHINE"
                ' read from HKEY_LOCAL_MACHINE
                objRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strKey)
            Case Is = "HKU", "HKEY_USERS"
                ' read from HKEY_USERS
                objRegKey = Microsoft.Win32.Registry.Users.OpenSubKey(strKey)
            Case Is = "HKCC", "HKEY_CURRENT_CONFIG"
                ' read from HKEY_CURRENT_CONFIG
                objRegKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(strKey)
        End Select

        'Get the value
        Try
            'Open subkey
            strRegVal = objRegKey.GetValue(strName)
            objRegKey.Close()
        Catch ex As Exception
            strRegVal = Nothing
        End Try

        Return strRegVal

    End Function

    Public Function IsKeyCreated(ByVal astrKey() As String, ByVal j As Integer) As Boolean

        ' Returns true if key exists, false otherwise
        '                                    "HKCR,HKEY_CLASSES_ROOT,\
        '                                    "HKCU,HKEY_CURRENT_USER,\
        '                                    "HKLM,HKEY_LOCAL_MACHINE,\
        '                                    "HKU,HKEY_USERS,\
        '                                    "HKCC,HKEY_CURRENT_CONFIG,\

        ' define local variables
        Dim i As Integer
        Dim sbKeyPath As New System.Text.StringBuilder
        Dim objRegKey As Microsoft.Win32.RegistryKey

        ' get the key path
        For i = 1 To j
            sbKeyPath.Append(astrKey(i))
            If i < j Then
                sbKeyPath.Append("\")
            End If
        Next i

        Select Case astrKey(0)
            Case Is = "HKCR"
                objRegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sbKeyPath.ToString, True)
                'Check to see if key exists
                If objRegKey Is Nothing Then
                    Return False
                Else
                    objRegKey.Close()
                    Return True
                End If
            Case Is = "HKCU"
                objRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sbKeyPath.ToString, True)
                'Check to see if key exists
                If objRegKey Is Nothing Then
                    Return False
                Else
                    objRegKey.Close()
                    Return True
                End If
            Case Is = "HKLM"
                objRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sbKeyPath.ToString, True)
                'Check to see if key exists
                If objRegKey Is Nothing Then
                    Return False
                Else
                    objRegKey.Close()
                    Return True
                End If
            Case Is = "HKU"
                objRegKey = Microsoft.Win32.Registry.Users.OpenSubKey(sbKeyPath.ToString, True)
                'Check to see if key exists
                If objRegKey Is Nothing Then
                    Return False
                Else
                    objRegKey.Close()
                    Return True
                End If
            Case Is = "HKCC"
                objRegKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(sbKeyPath.ToString, True)
                'Check to see if key exists
                If objRegKey Is Nothing Then
                    Return False
                Else
                    objRegKey.Close()
                    Return True
                End If
            Case Else
                Exit Function
        End Select
    End Function

    Public Sub CreateKey(ByVal astrKey() As String, ByVal j As Integer)

        '                                    "HKCR,HKEY_CLASSES_ROOT,\
        '                                    "HKCU,HKEY_CURRENT_USER,\
        '                                    "HKLM,HKEY_LOCAL_MACHINE,\
        '                                    "HKU,HKEY_USERS,\
        '                                    "HKCC,HKEY_CURRENT_CONFIG,\


        ' define local variables
        Dim i As Integer
        Dim sbKeyPath As New System.Text.StringBuilder
        Dim objRegKey As Microsoft.Win32.RegistryKey


        ' get the key path
        For i = 1 To j - 1
            sbKeyPath.Append(astrKey(i))
            If i < j - 1 Then
                sbKeyPath.Append("\")
            End If
        Next i

        Select Case astrKey(0)
            Case Is = "HKCR"
                objRegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sbKeyPath.ToString, True)
                objRegKey.CreateSubKey(astrKey(j))
                objRegKey.Close()
            Case Is = "HKCU"
                objRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sbKeyPath.ToString, True)
                objRegKey.CreateSubKey(astrKey(j))
                objRegKey.Close()
            Case Is = "HKLM"
                objRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sbKeyPath.ToString, True)
                objRegKey.CreateSubKey(astrKey(j))
                objRegKey.Close()
            Case Is = "HKU"
                objRegKey = Microsoft.Win32.Registry.Users.OpenSubKey(sbKeyPath.ToString, True)
                objRegKey.CreateSubKey(astrKey(j))
                objRegKey.Close()
            Case Is = "HKCC"
                objRegKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(sbKeyPath.ToString, True)
                objRegKey.CreateSubKey(astrKey(j))
                objRegKey.Close()
            Case Else
                Exit Sub
        End Select

    End Sub

    Public Sub DeleteRegistryKey(ByVal strParentKey As String, ByVal strChildKey As String, ByVal strName As String, ByVal intRecord As Integer)

        '                                    "HKCR,HKEY_CLASSES_ROOT,\
        '                                    "HKCU,HKEY_CURRENT_USER,\
        '                                    "HKLM,HKEY_LOCAL_MACHINE,\
        '                                    "HKU,HKEY_USERS,\
        '                                    "HKCC,HKEY_CURRENT_CONFIG,\

        ' An empty name deletes the whole key (with its subkeys); otherwise only the named value is deleted from the key.

        ' defin local variables
        Dim objRegKey As Microsoft.Win32.RegistryKey


        Select Case strParentKey
            Case Is = "HKCR", "HKEY_CLASSES_ROOT"
                If strName = Nothing Then
                    Dim strKeys() As String = strChildKey.Split("\")
                    Dim strKeyName As String = Nothing
                    ' Get last value of the backslash delimited array; if empty then use next value up
                    If strKeys(strKeys.Length - 1) <> Nothing Then
                        strKeyName = strKeys(strKeys.Length - 1)
                    Else
                        strKeyName = strKeys(strKeys.Length - 2)
                    End If
                    Try
                        'Open subkey
                        objRegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(Left(strChildKey, InStrRev(strChildKey.TrimEnd("\"c), "\")), True)
                        If objRegKey Is Nothing Then
                            ' setting does not exist
                            Write2Log(EventLogEntryType.Information, "I-2-041", "RegManConsole-DeleteRegistryKey()", "Registry setting #" & intRecord & " does Not exist.", True)
                        Else
                            objRegKey.DeleteSubKeyTree(strKeyName)
                            Write2Log(EventLogEntryType.Information, "I-2-040", "RegManConsole-DeleteRegistryKey()", "Deleting registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        'Open subkey
                        objRegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(strChildKey, True)
                        If objRegKey Is Nothing Then
                            ' setting does not exist
                            Write2Log(EventLogEntryType.Information, "I-2-043", "RegManConsole-DeleteRegistryKey()", "Registry setting #" & intRecord & " does Not exist.", True)
                        Else
                            objRegKey.DeleteValue(strName)
                            Write2Log(EventLogEntryType.Information, "I-2-042", "RegManConsole-DeleteRegistryKey()", "Deleting registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                    Catch ex As Exception
                    End Try
                End If
            Case Is = "HKCU", "HKEY_CURRENT_USER"
                If strName = Nothing Then
                    Dim strKeys() As String = strChildKey.Split("\")
                    Dim strKeyName As String = Nothing
                    ' Get last value of the backslash delimited array; if empty then use next value up
                    If strKeys(strKeys.Length - 1) <> Nothing Then
                        strKeyName = strKeys(strKeys.Length - 1)
                    Else
                        strKeyName = strKeys(strKeys.Length - 2)
                    End If
                    Try
                        'Open subkey
                        objRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Left(strChildKey, InStrRev(strChildKey.TrimEnd("\"c), "\")), True)
                        If objRegKey Is Nothing Then
                            ' setting does not exist
                            Write2Log(EventLogEntryType.Information, "I-2-045", "RegManConsole-DeleteRegistryKey()", "Registry setting #" & intRecord & " does Not exist.", True)
                        Else
                            objRegKey.DeleteSubKeyTree(strKeyName)
                            Write2Log(EventLogEntryType.Information, "I-2-044", "RegManConsole-DeleteRegistryKey()", "Deleting registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        'Open subkey
                        objRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strChildKey, True)
                        If objRegKey Is Nothing Then
                            ' setting does not exist
                            Write2Log(EventLogEntryType.Information, "I-2-047", "RegManConsole-DeleteRegistryKey()", "Registry setting #" & intRecord & " does Not exist.", True)
                        Else
                            objRegKey.DeleteValue(strName)
                            Write2Log(EventLogEntryType.Information, "I-2-046", "RegManConsole-DeleteRegistryKey()", "Deleting registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                    Catch ex As Exception
                    End Try
                End If

            Case Is = "HKLM", "HKEY_LOCAL_MACHINE"
                If strName = Nothing Then
                    Dim strKeys() As String = strChildKey.Split("\")
                    Dim strKeyName As String = Nothing
                    ' Get last value of the backslash delimited array; if empty then use next value up
                    If strKeys(strKeys.Length - 1) <> Nothing Then
                        strKeyName = strKeys(strKeys.Length - 1)
                    Else
                        strKeyName = strKeys(strKeys.Length - 2)
                    End If
                    Try
                        'Open subkey
                        objRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Left(strChildKey, InStrRev(strChildKey.TrimEnd("\"c), "\")), True)
                        If objRegKey Is Nothing Then
                            ' setting does not exist
                            Write2Log(EventLogEntryType.Information, "I-2-049", "RegManConsole-DeleteRegistryKey()", "Registry setting #" & intRecord & " does Not exist.", True)
                        Else
                            objRegKey.DeleteSubKeyTree(strKeyName)
                            Write2Log(EventLogEntryType.Information, "I-2-048", "RegManConsole-DeleteRegistryKey()", "Deleting registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        'Open subkey
                        objRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strChildKey, True)
                        If objRegKey Is Nothing Then
                            ' setting does not exist
                            Write2Log(EventLogEntryType.Information, "I-2-051", "RegManConsole-DeleteRegistryKey()", "Registry setting #" & intRecord & " does Not exist.", True)
                        Else
                            objRegKey.DeleteValue(strName)
                            Write2Log(EventLogEntryType.Information, "I-2-050", "RegManConsole-DeleteRegistryKey()", "Deleting registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                    Catch ex As Exception
                    End Try
                End If

            Case Is = "HKU", "HKEY_USERS"
                If strName = Nothing Then
                    Dim strKeys() As String = strChildKey.Split("\")
                    Dim strKeyName As String = Nothing
                    ' Get last value of the backslash delimited array; if empty then use next value up
                    If strKeys(strKeys.Length - 1) <> Nothing Then
                        strKeyName = strKeys(strKeys.Length - 1)
                    Else
                        strKeyName = strKeys(strKeys.Length - 2)
                    End If
                    Try
                        'Open subkey
                        objRegKey = Microsoft.Win32.Registry.Users.OpenSubKey(Left(strChildKey, InStrRev(strChildKey.TrimEnd("\"c), "\")), True)
                        If objRegKey Is Nothing Then
                            ' setting does not exist
                            Write2Log(EventLogEntryType.Information, "I-2-053", "RegManConsole-DeleteRegistryKey()", "Registry setting #" & intRecord & " does Not exist.", True)
                        Else
                            objRegKey.DeleteSubKeyTree(strKeyName)
                            Write2Log(EventLogEntryType.Information, "I-2-052", "RegManConsole-DeleteRegistryKey()", "Deleting registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        'Open subkey
                        objRegKey = Microsoft.Win32.Registry.Users.OpenSubKey(strChildKey, True)
                        If objRegKey Is Nothing Then
                            ' setting does not exist
                            Write2Log(EventLogEntryType.Information, "I-2-055", "RegManConsole-DeleteRegistryKey()", "Registry setting #" & intRecord & " does Not exist.", True)
                        Else
                            objRegKey.DeleteValue(strName)
                            Write2Log(EventLogEntryType.Information, "I-2-054", "RegManConsole-DeleteRegistryKey()", "Deleting registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                    Catch ex As Exception
                    End Try
                End If

            Case Is = "HKCC", "HKEY_CURRENT_CONFIG"
                If strName = Nothing Then
                    Dim strKeys() As String = strChildKey.Split("\")
                    Dim strKeyName As String = Nothing
                    ' Get last value of the backslash delimited array; if empty then use next value up
                    If strKeys(strKeys.Length - 1) <> Nothing Then
                        strKeyName = strKeys(strKeys.Length - 1)
                    Else
                        strKeyName = strKeys(strKeys.Length - 2)
                    End If
                    Try
                        'Open subkey
                        objRegKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(Left(strChildKey, InStrRev(strChildKey.TrimEnd("\"c), "\")), True)
                        If objRegKey Is Nothing Then
                            ' setting does not exist
                            Write2Log(EventLogEntryType.Information, "I-2-057", "RegManConsole-DeleteRegistryKey()", "Registry setting #" & intRecord & " does Not exist.", True)
                        Else
                            objRegKey.DeleteSubKeyTree(strKeyName)
                            Write2Log(EventLogEntryType.Information, "I-2-056", "RegManConsole-DeleteRegistryKey()", "Deleting registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        'Open subkey
                        objRegKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(strChildKey, True)
                        If objRegKey Is Nothing Then
                            ' setting does not exist
                            Write2Log(EventLogEntryType.Information, "I-2-059", "RegManConsole-DeleteRegistryKey()", "Registry setting #" & intRecord & " does Not exist.", True)
                        Else
                            objRegKey.DeleteValue(strName)
                            Write2Log(EventLogEntryType.Information, "I-2-058", "RegManConsole-DeleteRegistryKey()", "Deleting registry setting #" & intRecord & ".", True)
                        End If
                        objRegKey.Close()
                    Catch ex As Exception
                    End Try
                End If

            Case Else
                Write2Log(EventLogEntryType.Information, "I-2-060", "RegManConsole-DeleteRegistryKey()", "Bypassing registry setting #" & intRecord & ".", True)
                Exit Sub
        End Select
    End Sub

    Public Function GetPWFiles(ByVal strFile As String) As System.Text.StringBuilder

        ' open the files list converting the xml file into a searchable "document"
        Dim objXmlReader As XmlReader = XmlReader.Create(strFile, New XmlReaderSettings)
        Dim objXmlDoc As XPath.XPathDocument
        Dim objXPathNav As XPath.XPathNavigator
        Dim objXPathNodeIter As XPath.XPathNodeIterator

        ' create the resource list table
        Dim objResList As New System.Data.DataTable
        Dim objDataset As New System.Data.DataSet

        ' create the local table
        Dim objColOrder As New DataColumn("Order", Type.GetType("System.Int32"))
        objResList.Columns.Add(objColOrder)
        Dim objColPath As New DataColumn("FilePath", Type.GetType("System.String"))
        objResList.Columns.Add(objColPath)

        ' seed the xml file
        Try
            objXmlDoc = New XPath.XPathDocument(objXmlReader)
            objXPathNav = objXmlDoc.CreateNavigator()
            objXPathNodeIter = objXPathNav.Select("/ResourceListDocuments/Document")
            ' get each resource item and read into table
            Do While objXPathNodeIter.MoveNext()
                ' read only the registry settings types
                If objXPathNodeIter.Current.SelectSingleNode("./Local/@Type").Value = "RegmanXML" Then

                    Dim objRowFill As DataRow = objResList.NewRow
                    objRowFill("Order") = objXPathNodeIter.Current.SelectSingleNode("./Local/@Order").Value
                    objRowFill("FilePath") = (objXPathNodeIter.Current.SelectSingleNode("./Local/@FileSourceLocation").Value) + (objXPathNodeIter.Current.SelectSingleNode("./Local/@FileName").Value)
                    objResList.Rows.Add(objRowFill)

                End If
            Loop
        Catch excError As Exception
            Write2Log(EventLogEntryType.Error, "E-2-006", "RegManConsole-GetPWFiles()", excError.Message, False)
        End Try
        objXmlReader.Close()
        objDataset.Tables.Add(objResList)

        ' Put everything in the correct order
        Dim strPWFiles As New System.Text.StringBuilder
        Dim objTableView As DataView = objDataset.Tables(0).DefaultView

        ' Sort based on Order number.  
        objTableView.Sort = "Order " & "ASC"

        For Each objDataRowView As DataRowView In objTableView
            ' Set up the list of files that need to be processed
            strPWFiles.Append(objDataRowView(1).ToString + "|")
        Next

        If strPWFiles.Length > 0 Then strPWFiles.Remove(strPWFiles.Length - 1, 1)

        Return strPWFiles

    End Function


End Module
