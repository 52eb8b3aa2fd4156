Partial Class uctrlInstructions
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtInstructions = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'txtInstructions
        '
        Me.txtInstructions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtInstructions.Location = New System.Drawing.Point(0, 0)
        Me.txtInstructions.Name = "txtInstructions"
        Me.txtInstructions.ReadOnly = True
        Me.txtInstructions.Size = New System.Drawing.Size(750, 512)
        Me.txtInstructions.TabIndex = 0
        Me.txtInstructions.Text = ""
        '
        'Instructions
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.txtInstructions)
        Me.Name = "Instructions"
        Me.Size = New System.Drawing.Size(750, 512)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtInstructions As System.Windows.Forms.RichTextBox
End Class
