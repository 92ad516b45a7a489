''' <summary>
''' A collection of comparison results
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class ComparisonResults
    Inherits SortedDictionary(Of FileStatusType, SortedList(Of String, PersistedFileInfo))

    ''' <summary>
    ''' Holds failure text from the timer methods plus any messages that callers add. GetMessages
    ''' hands out this same list object, so messages added later also appear in a list the caller
    ''' already holds.
    ''' </summary>
    Private Messages As List(Of String)
    ''' <summary>
    ''' Holds one TimeSpan per TimerType. The constructor creates all five entries at zero and Clear
    ''' resets them to zero, so lookups by these keys find an entry.
    ''' </summary>
    Private Times As SortedList(Of TimerType, TimeSpan)
    ''' <summary>
    ''' Creates the four status sets (Different, Extra, Missing, Same) up front so that Add and
    ''' GetResultSet always find a list for these keys.
    ''' </summary>
    Public Sub New()
        Add(FileStatusType.Different, New SortedList(Of String, PersistedFileInfo))
        Add(FileStatusType.Extra, New SortedList(Of String, PersistedFileInfo))
        Add(FileStatusType.Missing, New SortedList(Of String, PersistedFileInfo))
        Add(FileStatusType.Same, New SortedList(Of String, PersistedFileInfo))
        Messages = New List(Of String)
        Times = New SortedList(Of TimerType, TimeSpan)
        With Times
            .Add(TimerType.Active, New TimeSpan)
            .Add(TimerType.Failed, New TimeSpan)
            .Add(TimerType.Paused, New TimeSpan)
            .Add(TimerType.Retry, New TimeSpan)
            .Add(TimerType.TimedOutBusy, New TimeSpan)
        End With
    End Sub
    Public Function GetTimerResult(ByVal SetName As TimerType) As TimeSpan
        ' If the key is missing, the lookup throws. The Catch logs a "Fail:" message and returns a
        ' zero span rather than passing the exception on.
        Try
            Return Times(SetName)
        Catch ex As Exception
            Messages.Add("Fail: (Comparison Results) Request to get time result for set '" + SetName.ToString + "' failed")
            Return New TimeSpan(0)
        End Try
    End Function
    Public Sub SetTimerResult(ByVal SetName As TimerType, ByVal Value As TimeSpan)
        Try
            ' Assigning through the SortedList indexer adds a key that is absent, so the Catch
            ' here does not fire merely because a timer is missing.
            Times(SetName) = Value
        Catch ex As Exception
            Messages.Add("Fail: (Comparison Results) Request to set time result for set '" + SetName.ToString + "' failed")
        End Try
    End Sub
    Public Sub AddTimerResult(ByVal SetName As TimerType, ByVal value As TimeSpan)
        Try
            ' This reads the current span and then writes the sum, so a missing key throws on the
            ' read and is logged. For example, Active at 2s plus 3s becomes 5s.
            Times(SetName) += value
        Catch ex As Exception
            Messages.Add("Fail: (Comparison Results) Request to add time result for set '" + SetName.ToString + "' failed")
        End Try
    End Sub
    ''' <summary>
    ''' Gets a resulte set from the collection
    ''' </summary>
    ''' <param name="SetName">Name of the Set to get</param>
    ''' <param name="ResultList">SortedList(of string, CrossoverLib.PersistedFileInfo) holding the set</param>
    ''' <returns>A string 'Pass' on success or a message on failure</returns>
    ''' <remarks></remarks>
    Public Function GetResultSet(ByVal SetName As FileStatusType, ByRef ResultList As SortedList(Of String, PersistedFileInfo)) As String
        Dim RetVal As Boolean
        ' When the set is absent, TryGetValue leaves ResultList as Nothing. The failure message
        ' shows the enum's numeric value rather than its name.
        RetVal = TryGetValue(SetName, ResultList)
        If ResultList Is Nothing Then Return "Fail: The set '" & CStr(CInt(SetName)) & "' is missing from the collection"
        Return "Pass"
    End Function

    Public Function GetMessages(ByRef MessageList As List(Of String)) As String
        Try
            MessageList = Messages
            Return "Pass"
        Catch ex As Exception
            Return "Fail: " + ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Adds a file to a result set
    ''' </summary>
    ''' <param name="SetName">Name of the set</param>
    ''' <param name="DestFullPath">Full path on the destination of the file to be added</param>
    ''' <param name="FileData">Persisted file info object</param>
    ''' <returns>A string 'Pass' on success or a message on failure</returns>
    ''' <remarks></remarks>
    Public Overloads Function Add(ByVal SetName As FileStatusType, ByVal DestFullPath As String, ByVal FileData As PersistedFileInfo) As String
        Dim RetVal As Boolean
        Dim ReturnValue As String = ""
        Dim Results As SortedList(Of String, PersistedFileInfo) = Nothing
        Dim ExistingResult As PersistedFileInfo = Nothing
        Try
            RetVal = TryGetValue(SetName, Results)
            If Not RetVal Then Return "Fail: The set '" & CStr(CInt(SetName)) & "' is missing from the collection"
            ' A path already in the set has its data replaced, so each path appears at most once
            ' per set. A path is not removed from the other sets, so it can sit in two sets at
            ' once.
            RetVal = Results.TryGetValue(DestFullPath, ExistingResult)
            If RetVal Then
                Results(DestFullPath) = FileData
            Else
                Results.Add(DestFullPath, FileData)
            End If
            ReturnValue = "Pass"
        Catch ex As Exception
            ReturnValue = "Fail: " + ex.Message
        End Try

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Empties each set and resets every timer to zero but keeps all keys. Later Add, GetResultSet
    ''' and timer calls therefore still find their entries after a reset.
    ''' </summary>
    Public Overloads Sub Clear()
        Me(FileStatusType.Different).Clear()
        Me(FileStatusType.Extra).Clear()
        Me(FileStatusType.Missing).Clear()
        Me(FileStatusType.Same).Clear()
        Me.Messages.Clear()
        With Times
            .Item(TimerType.Active) = New TimeSpan
            .Item(TimerType.Failed) = New TimeSpan
            .Item(TimerType.Paused) = New TimeSpan
            .Item(TimerType.Retry) = New TimeSpan
            .Item(TimerType.TimedOutBusy) = New TimeSpan
        End With
    End Sub
    Private Overloads Sub Remove()

    End Sub
    Public Sub AddMessage(ByVal Message As String)
        Messages.Add(Message)
    End Sub
    Public Sub AppendMessages(ByVal MessageList As IEnumerable(Of String))
        ' AddRange throws if MessageList is Nothing. This method has no Catch, so the exception
        ' reaches the caller.
        Messages.AddRange(MessageList)
    End Sub
End Class
