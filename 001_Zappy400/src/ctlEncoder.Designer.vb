Option Explicit On
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ctlEncoder
#Region " Windows Form Designer generated code "
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
    Friend WithEvents btnRestoreDefault As System.Windows.Forms.Button
    Friend WithEvents statbar As System.Windows.Forms.Panel
    Friend WithEvents LblDownload As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnRestoreDefault = New System.Windows.Forms.Button()
        Me.statbar = New System.Windows.Forms.Panel()
        Me.LblDownload = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnRestoreDefault
        '
        Me.btnRestoreDefault.Location = New System.Drawing.Point(40, 24)
        Me.btnRestoreDefault.Name = "btnRestoreDefault"
        Me.btnRestoreDefault.Size = New System.Drawing.Size(176, 32)
        Me.btnRestoreDefault.TabIndex = 2
        Me.btnRestoreDefault.Text = "Restore Default Values"
        '
        'statbar
        '
        Me.statbar.BackColor = System.Drawing.Color.Red
        Me.statbar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.statbar.Location = New System.Drawing.Point(40, 64)
        Me.statbar.Name = "statbar"
        Me.statbar.Size = New System.Drawing.Size(704, 8)
        Me.statbar.TabIndex = 4
        '
        'LblDownload
        '
        Me.LblDownload.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDownload.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LblDownload.Location = New System.Drawing.Point(480, 16)
        Me.LblDownload.Name = "LblDownload"
        Me.LblDownload.Size = New System.Drawing.Size(184, 40)
        Me.LblDownload.TabIndex = 5
        Me.LblDownload.Text = "Download new Value when ready!"
        Me.LblDownload.Visible = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.AddExtension = False
        Me.OpenFileDialog1.DefaultExt = "par"
        Me.OpenFileDialog1.Title = "MR310 Paramter Saving"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.AddExtension = False
        Me.SaveFileDialog1.Title = "MR310 Parameter Saving"
        '
        'btnHelp
        '
        Me.btnHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHelp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnHelp.Location = New System.Drawing.Point(736, 9)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(40, 42)
        Me.btnHelp.TabIndex = 16
        Me.btnHelp.Text = "?"
        '
        'ctlEncoder
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.LblDownload)
        Me.Controls.Add(Me.statbar)
        Me.Controls.Add(Me.btnRestoreDefault)
        Me.Name = "ctlEncoder"
        Me.Size = New System.Drawing.Size(807, 460)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
