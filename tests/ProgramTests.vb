' Each test runs the built LoadProbeTracking.exe and the PCDLRN stand-in host as the README starts
' them. The tests share the stand-in's journal, so they stay in this one class and run one by one.
Public Class ProgramTests
    Implements IDisposable

    Private ReadOnly ProgramFolder As String = AppContext.BaseDirectory
    Private ReadOnly OutputFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ProgramProcess As Process
    Private HostProcess As Process

    Public Sub New()
        Directory.CreateDirectory(OutputFolder)
        File.WriteAllText(Path.Combine(ProgramFolder, "OutputFolder.ini"), OutputFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A program that shows a message box would wait for ever: it is ended here.
        For Each Running As Process In {ProgramProcess, HostProcess}
            If Running IsNot Nothing AndAlso Not Running.HasExited Then
                Running.Kill()
                Running.WaitForExit()
            End If
        Next
        Directory.Delete(OutputFolder, True)
    End Sub

    Private Sub StartProgram()
        Dim Info As New ProcessStartInfo("mono", """" & Path.Combine(ProgramFolder, "LoadProbeTracking.exe") & """") With {.UseShellExecute = False}
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        ProgramProcess = Process.Start(Info)
    End Sub

    Private Sub StartHost()
        Dim Script As String = Path.Combine(ProgramFolder, "..", "..", "..", "..", "stubs", "start-pcdlrn.sh")
        HostProcess = Process.Start(New ProcessStartInfo("sh", $"""{Script}"" ""{ProgramFolder}""") With {.UseShellExecute = False, .RedirectStandardInput = True})
    End Sub

    Private Sub Send(ParamArray Lines() As String)
        For Each Line As String In Lines
            HostProcess.StandardInput.WriteLine(Line)
        Next
        HostProcess.StandardInput.Flush()
    End Sub

    Private Shared Function WaitFor(Condition As Func(Of Boolean), Optional Seconds As Double = 10) As Boolean
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        Do Until Condition()
            If Now > Deadline Then Return False
            Thread.Sleep(50)
        Loop
        Return True
    End Function

    Private Function LastProbe() As String
        Dim FileName As String = Path.Combine(OutputFolder, "LastProbe.txt")
        Return If(File.Exists(FileName), File.ReadAllText(FileName), Nothing)
    End Function

    ' Events sent before the program connects are lost, so the pair is sent again until it lands.
    Private Sub LoadProbe(Name As String)
        Assert.True(WaitFor(Function()
                                Send("executed CMM1 LOADPROBE " & Name, "executed CMM1 MOVE")
                                Return WaitFor(Function() LastProbe() = Name, 0.5)
                            End Function, 20), "LastProbe.txt never named " & Name)
    End Sub

    <Fact>
    Public Sub FirstStartWritesOutputFolderIni()
        Dim Ini As String = Path.Combine(ProgramFolder, "OutputFolder.ini")
        File.Delete(Ini)
        StartProgram()
        Assert.True(WaitFor(Function() File.Exists(Ini) AndAlso File.ReadAllText(Ini) = "C:\Temp"))
    End Sub

    <Fact>
    Public Sub StartedBeforeTheHostStaysOpenAndConnects()
        StartProgram()
        Thread.Sleep(3000)
        Assert.False(ProgramProcess.HasExited)
        StartHost()
        LoadProbe("T1A0B0")
    End Sub

    <Fact>
    Public Sub MarkedLoadProbeOnAMachineIsRecorded()
        ' An edited OutputFolder.ini may end with a line break and spaces.
        File.AppendAllText(Path.Combine(ProgramFolder, "OutputFolder.ini"), vbCrLf & "  ")
        StartHost()
        StartProgram()
        LoadProbe("T1A0B0")
        Send("executed CMM1 LOADPROBE T2A0B0", "end CMM1 1")
        Assert.True(WaitFor(Function() LastProbe() = "T2A0B0"))
        ' Neither an aborted execution, the OFFLINE machine, nor an unmarked load-probe records.
        Send("executed CMM1 LOADPROBE ABORTED1", "end CMM1 0", "executed CMM1 MOVE",
             "executed OFFLINE LOADPROBE OFFLINE1", "executed OFFLINE MOVE",
             "executed CMM1 LOADPROBE UNMARKED1 unmarked", "executed CMM1 MOVE")
        Thread.Sleep(1000)
        Assert.Equal("T2A0B0", LastProbe())
    End Sub

    <Fact>
    Public Sub ProbeSelectionDialogRecordsTheRegistryProbe()
        StartHost()
        StartProgram()
        LoadProbe("T1A0B0")
        ' A dialog of another type changes nothing; the program waits 3 s before it reads the registry.
        Send("registry USER_Option LastProbeFile OTHER1", "dialogopen OtherDialog", "dialogclose OtherDialog")
        Thread.Sleep(4500)
        Assert.Equal("T1A0B0", LastProbe())
        Send("registry USER_Option LastProbeFile T2A90B180", "dialogopen SelectProbeFileDialog", "dialogclose SelectProbeFileDialog")
        Assert.True(WaitFor(Function() LastProbe() = "T2A90B180"))
    End Sub

    <Fact>
    Public Sub ProgramEndsWithTheHost()
        StartHost()
        StartProgram()
        LoadProbe("T1A0B0")
        HostProcess.StandardInput.Close()
        Assert.True(ProgramProcess.WaitForExit(10000))
    End Sub

End Class
