Partial Class HelpEncoder
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents TextBoxHelp As System.Windows.Forms.RichTextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(HelpEncoder))
        Me.TextBoxHelp = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'TextBoxHelp
        '
        Me.TextBoxHelp.AutoWordSelection = True
        Me.TextBoxHelp.BackColor = System.Drawing.SystemColors.HighlightText
        Me.TextBoxHelp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxHelp.BulletIndent = 4
        Me.TextBoxHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxHelp.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxHelp.Name = "TextBoxHelp"
        Me.TextBoxHelp.ReadOnly = True
        Me.TextBoxHelp.Size = New System.Drawing.Size(632, 414)
        Me.TextBoxHelp.TabIndex = 0
        Me.TextBoxHelp.Text = ""
        '
        'HelpEncoder
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(632, 414)
        Me.Controls.Add(Me.TextBoxHelp)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "HelpEncoder"
        Me.Text = "Parameter Help"
        Me.ResumeLayout(False)

    End Sub

End Class
