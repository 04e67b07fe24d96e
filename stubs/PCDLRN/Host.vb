' Stand-in for the PCDLRN measuring program (not the real program): the host process.
' It reads one event a line from standard input and appends it to a journal in the temp folder,
' which every Application that GetObject made in another process reads. The end of the input
' ends the host.
Module Host

    Friend ReadOnly JournalPath As String = Path.Combine(Path.GetTempPath(), "PCDLRN.journal")

    Sub Main()
        File.WriteAllText(JournalPath, "")
        Dim Line As String = Console.ReadLine()
        Do Until Line Is Nothing
            File.AppendAllText(JournalPath, Line & vbLf)
            Line = Console.ReadLine()
        Loop
    End Sub

End Module
