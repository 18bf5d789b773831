Partial Class VISAExample

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.List1 = New System.Windows.Forms.ListBox
        Me.GetReadings = New System.Windows.Forms.Button
        Me.EndProg = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.ioType = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'List1
        '
        Me.List1.Location = New System.Drawing.Point(40, 128)
        Me.List1.Name = "List1"
        Me.List1.Size = New System.Drawing.Size(240, 147)
        Me.List1.TabIndex = 4
        '
        'GetReadings
        '
        Me.GetReadings.Location = New System.Drawing.Point(100, 80)
        Me.GetReadings.Name = "GetReadings"
        Me.GetReadings.Size = New System.Drawing.Size(120, 32)
        Me.GetReadings.TabIndex = 0
        Me.GetReadings.Text = "Make Measurements"
        '
        'EndProg
        '
        Me.EndProg.Location = New System.Drawing.Point(100, 288)
        Me.EndProg.Name = "EndProg"
        Me.EndProg.Size = New System.Drawing.Size(120, 32)
        Me.EndProg.TabIndex = 1
        Me.EndProg.Text = "Exit"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(88, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(144, 24)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Enter/select GPIB Address (GPIB0::3, etc.)"
        '
        'ioType
        '
        Me.ioType.Location = New System.Drawing.Point(132, 48)
        Me.ioType.Name = "ioType"
        Me.ioType.Size = New System.Drawing.Size(56, 20)
        Me.ioType.TabIndex = 3
        Me.ioType.Text = "GPIB0::3"
        '
        'VISAExample
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(320, 333)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ioType, Me.Label1, Me.EndProg, Me.GetReadings, Me.List1})
        Me.Name = "VISAExample"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VISA Example"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ioType As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents EndProg As System.Windows.Forms.Button
    Friend WithEvents GetReadings As System.Windows.Forms.Button
    Friend WithEvents List1 As System.Windows.Forms.ListBox
End Class
