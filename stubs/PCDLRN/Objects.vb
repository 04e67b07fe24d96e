' Stand-in for the PCDLRN measuring program (not the real program): the objects that its events hand on.
Public Class PartProgram
    Public ReadOnly Property ActiveMachine As Machine

    Friend Sub New(MachineName As String)
        ActiveMachine = New Machine With {.Name = MachineName}
    End Sub
End Class

Public Class Machine
    Public Property Name As String
End Class

Public Class Command
    Public ReadOnly Property IsLoadProbe As Boolean
    Public ReadOnly Property Marked As Boolean
    Public ReadOnly Property LoadProbeCommand As LoadProbeCommand

    ' Words: the command, then for LOADPROBE its probe file, and "unmarked" for an unmarked command.
    Friend Sub New(Words() As String)
        IsLoadProbe = Words(0) = "LOADPROBE"
        Marked = Not Words.Contains("unmarked")
        If IsLoadProbe Then LoadProbeCommand = New LoadProbeCommand With {.FileName = Words(1)}
    End Sub
End Class

Public Class LoadProbeCommand
    Public Property FileName As String
End Class

Public Enum DialogTypes
    SelectProbeFileDialog
    OtherDialog
End Enum

Public Class DmisDialog
    Public ReadOnly Property Type As DialogTypes

    Friend Sub New(TypeName As String)
        Type = [Enum].Parse(GetType(DialogTypes), TypeName)
    End Sub
End Class
