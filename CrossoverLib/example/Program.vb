' Example: CrossoverExample <resource list> [compare only: true|false] [ignore invalid containers: true|false] [mirror exception ...]
Module Program
    Function Main(ByVal Args() As String) As Integer
        Dim Delta As New CrossoverLib.ResourceDelta(Args(0), "")
        Dim Results As New CrossoverLib.ComparisonResults
        Dim Exceptions As New List(Of String)
        ' Every argument from the fourth on is a mirror exception. With three or fewer arguments
        ' the loop body never runs and the list stays empty.
        For Index As Integer = 3 To Args.Length - 1
            Exceptions.Add(Args(Index))
        Next
        If Args.Length > 2 Then Delta.IgnoreInvalidCompressedFiles = CBool(Args(2))
        ' CompareOnly is True only when a second argument exists and CBool reads it as True.
        ' MirrorSubFolders is always passed as False here.
        Dim ReturnValue As String = Delta.Compare(Results, Args.Length > 1 AndAlso CBool(Args(1)), False, Exceptions)
        Console.WriteLine(ReturnValue)
        For Each ResultSet As KeyValuePair(Of CrossoverLib.FileStatusType, SortedList(Of String, CrossoverLib.PersistedFileInfo)) In Results
            For Each Path As String In ResultSet.Value.Keys
                Console.WriteLine(ResultSet.Key.ToString & ": " & Path)
            Next
        Next
        Dim Messages As List(Of String) = Nothing
        Results.GetMessages(Messages)
        For Each Message As String In Messages
            Console.WriteLine(Message)
        Next
        ' The exit code is 0 only for the exact text "Pass". Any failure or warning text gives 1.
        Return If(ReturnValue = "Pass", 0, 1)
    End Function
End Module
