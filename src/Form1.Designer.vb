<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblLastUsedProbe = New System.Windows.Forms.Label()
        Me.lblProbeName = New System.Windows.Forms.Label()
        Me.TimerLoadProbe = New System.Windows.Forms.Timer(Me.components)
        Me.TimerProcessActive = New System.Windows.Forms.Timer(Me.components)
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.TimerPcdmisClosed = New System.Windows.Forms.Timer(Me.components)
        Me.TimerBackColor = New System.Windows.Forms.Timer(Me.components)
        Me.TimerProbeSelectionDialog = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'lblLastUsedProbe
        '
        Me.lblLastUsedProbe.AutoSize = True
        Me.lblLastUsedProbe.Location = New System.Drawing.Point(29, 24)
        Me.lblLastUsedProbe.Name = "lblLastUsedProbe"
        Me.lblLastUsedProbe.Size = New System.Drawing.Size(113, 20)
        Me.lblLastUsedProbe.TabIndex = 0
        Me.lblLastUsedProbe.Text = "Last used Probe"
        '
        'lblProbeName
        '
        Me.lblProbeName.AutoSize = True
        Me.lblProbeName.Location = New System.Drawing.Point(175, 24)
        Me.lblProbeName.Name = "lblProbeName"
        Me.lblProbeName.Size = New System.Drawing.Size(113, 20)
        Me.lblProbeName.TabIndex = 1
        Me.lblProbeName.Text = "Unknown Probe"
        '
        'TimerLoadProbe
        '
        '
        'TimerProcessActive
        '
        Me.TimerProcessActive.Interval = 1000
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.BackColor = System.Drawing.Color.Red
        Me.lblStatus.Location = New System.Drawing.Point(513, 24)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(21, 20)
        Me.lblStatus.TabIndex = 2
        Me.lblStatus.Text = "   "
        '
        'TimerPcdmisClosed
        '
        Me.TimerPcdmisClosed.Interval = 1000
        '
        'TimerBackColor
        '
        Me.TimerBackColor.Interval = 5000
        '
        'TimerProbeSelectionDialog
        '
        Me.TimerProbeSelectionDialog.Interval = 1000
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(546, 67)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblProbeName)
        Me.Controls.Add(Me.lblLastUsedProbe)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblLastUsedProbe As Label
    Friend WithEvents lblProbeName As Label
    Friend WithEvents TimerLoadProbe As Timer
    Friend WithEvents TimerProcessActive As Timer
    Friend WithEvents lblStatus As Label
    Friend WithEvents TimerPcdmisClosed As Timer
    Friend WithEvents TimerBackColor As Timer
    Friend WithEvents TimerProbeSelectionDialog As Timer
End Class
