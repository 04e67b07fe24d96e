' Stand-in for the PCDLRN measuring program (not the real program): its automation object.
' A thread of its own reads the host's journal and raises each new line as an event; registry
' lines set what GetRegistryString returns, also those written before this object was made.
Public Class Application

    Public Property Visible As Boolean
    Public ReadOnly Property ApplicationEvents As New ApplicationObjectEvents
    Private ReadOnly Registry As New Dictionary(Of String, String)

    Public Sub New()
        Dim Reader As New Thread(AddressOf ReadJournal) With {.IsBackground = True}
        Reader.Start(ReadLines().Length - 1)
    End Sub

    Public Function WaitUntilReady(Timeout As Integer) As Boolean
        Dim Deadline As Date = Now.AddSeconds(Timeout)
        Do Until File.Exists(JournalPath) OrElse Now > Deadline
            Thread.Sleep(100)
        Loop
        Return File.Exists(JournalPath)
    End Function

    Public Function GetRegistryString(Section As String, Entry As String, DefaultValue As String) As String
        Dim Value As String = Nothing
        SyncLock Registry
            If Registry.TryGetValue(Section & "\" & Entry, Value) Then Return Value
        End SyncLock
        Return DefaultValue
    End Function

    Private Shared Function ReadLines() As String()
        If Not File.Exists(JournalPath) Then Return {""}
        Using Journal As New StreamReader(New FileStream(JournalPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete))
            Return Journal.ReadToEnd().Split(ChrW(10))
        End Using
    End Function

    ' Lines before FirstNew were there when this object was made: of those only registry lines count.
    Private Sub ReadJournal(FirstNew As Object)
        Dim Done As Integer = 0
        Do
            ' The last piece is an unfinished line, or empty; a shorter journal is a new host's.
            Dim Lines() As String = ReadLines()
            If Lines.Length - 1 < Done Then Done = 0 : FirstNew = 0
            For Index As Integer = Done To Lines.Length - 2
                Dim Words() As String = Lines(Index).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                If Words.Length = 4 AndAlso Words(0) = "registry" Then
                    SyncLock Registry
                        Registry(Words(1) & "\" & Words(2)) = Words(3)
                    End SyncLock
                ElseIf Words.Length > 0 AndAlso Index >= FirstNew Then
                    ApplicationEvents.Raise(Words)
                End If
            Next
            Done = Lines.Length - 1
            Thread.Sleep(50)
        Loop
    End Sub

End Class

Public Class ApplicationObjectEvents

    Public Event OnObjectExecuted(PartProg As PartProgram, Cmmd As Command)
    Public Event OnEndExecution(PartProg As PartProgram, TerminationType As Integer)
    Public Event OnDialogOpen(Dialog As DmisDialog)
    Public Event OnDialogClose(Dialog As DmisDialog)
    Public Event OnClosingApplication(UserExit As Boolean, LockObjectCount As Integer)

    ' A malformed line, or a handler's error, is dropped, as the real program drops a sink's error.
    Friend Sub Raise(Words() As String)
        Try
            Select Case Words(0)
                Case "executed"
                    RaiseEvent OnObjectExecuted(New PartProgram(Words(1)), New Command(Words.Skip(2).ToArray()))
                Case "end"
                    RaiseEvent OnEndExecution(New PartProgram(Words(1)), CInt(Words(2)))
                Case "dialogopen"
                    RaiseEvent OnDialogOpen(New DmisDialog(Words(1)))
                Case "dialogclose"
                    RaiseEvent OnDialogClose(New DmisDialog(Words(1)))
                Case "closing"
                    RaiseEvent OnClosingApplication(True, 0)
            End Select
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub

End Class
