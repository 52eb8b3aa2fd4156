<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SSIDisplay
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtDisplay = New System.Windows.Forms.TextBox()
        Me.txtM = New System.Windows.Forms.TextBox()
        Me.txtD = New System.Windows.Forms.TextBox()
        Me.txtP = New System.Windows.Forms.TextBox()
        Me.txtDecimal = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtUnits = New System.Windows.Forms.TextBox()
        Me.btnMax = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cbShow = New System.Windows.Forms.CheckBox()
        Me.btnZero = New System.Windows.Forms.Button()
        Me.txtRefValue = New System.Windows.Forms.TextBox()
        Me.lblRefValue = New System.Windows.Forms.Label()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.lblParams = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnSaveParams = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtDisplay
        '
        Me.txtDisplay.BackColor = System.Drawing.Color.Black
        Me.txtDisplay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDisplay.Font = New System.Drawing.Font("Helvetica", 80.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDisplay.ForeColor = System.Drawing.Color.GreenYellow
        Me.txtDisplay.Location = New System.Drawing.Point(12, 13)
        Me.txtDisplay.Name = "txtDisplay"
        Me.txtDisplay.ReadOnly = True
        Me.txtDisplay.Size = New System.Drawing.Size(476, 131)
        Me.txtDisplay.TabIndex = 5
        Me.txtDisplay.Text = "0"
        Me.txtDisplay.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtM
        '
        Me.txtM.AcceptsReturn = True
        Me.txtM.AcceptsTab = True
        Me.txtM.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtM.Location = New System.Drawing.Point(267, 167)
        Me.txtM.Name = "txtM"
        Me.txtM.Size = New System.Drawing.Size(69, 22)
        Me.txtM.TabIndex = 1
        Me.txtM.Text = "1"
        Me.txtM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtD
        '
        Me.txtD.AcceptsReturn = True
        Me.txtD.AcceptsTab = True
        Me.txtD.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtD.Location = New System.Drawing.Point(267, 188)
        Me.txtD.Name = "txtD"
        Me.txtD.Size = New System.Drawing.Size(69, 22)
        Me.txtD.TabIndex = 2
        Me.txtD.Text = "1"
        Me.txtD.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtP
        '
        Me.txtP.AcceptsReturn = True
        Me.txtP.AcceptsTab = True
        Me.txtP.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtP.Location = New System.Drawing.Point(267, 209)
        Me.txtP.Name = "txtP"
        Me.txtP.Size = New System.Drawing.Size(69, 22)
        Me.txtP.TabIndex = 3
        Me.txtP.Text = "0"
        Me.txtP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDecimal
        '
        Me.txtDecimal.AcceptsReturn = True
        Me.txtDecimal.AcceptsTab = True
        Me.txtDecimal.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDecimal.Location = New System.Drawing.Point(267, 230)
        Me.txtDecimal.Name = "txtDecimal"
        Me.txtDecimal.Size = New System.Drawing.Size(69, 22)
        Me.txtDecimal.TabIndex = 4
        Me.txtDecimal.Tag = ""
        Me.txtDecimal.Text = "0"
        Me.txtDecimal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(235, 170)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 14)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "M"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(235, 191)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(14, 14)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "D"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(235, 212)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 14)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "P"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(202, 234)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(50, 14)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Decimal"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtUnits
        '
        Me.TxtUnits.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.TxtUnits.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtUnits.Font = New System.Drawing.Font("Arial", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtUnits.Location = New System.Drawing.Point(494, 78)
        Me.TxtUnits.Name = "TxtUnits"
        Me.TxtUnits.Size = New System.Drawing.Size(111, 32)
        Me.TxtUnits.TabIndex = 8
        Me.TxtUnits.Text = "mm"
        '
        'btnMax
        '
        Me.btnMax.BackColor = System.Drawing.Color.LightGray
        Me.btnMax.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMax.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMax.Location = New System.Drawing.Point(578, 116)
        Me.btnMax.Name = "btnMax"
        Me.btnMax.Size = New System.Drawing.Size(31, 29)
        Me.btnMax.TabIndex = 7
        Me.btnMax.Text = "]["
        Me.btnMax.UseVisualStyleBackColor = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.Formula
        Me.PictureBox1.Location = New System.Drawing.Point(12, 161)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(173, 65)
        Me.PictureBox1.TabIndex = 10
        Me.PictureBox1.TabStop = False
        '
        'cbShow
        '
        Me.cbShow.AutoSize = True
        Me.cbShow.Location = New System.Drawing.Point(500, 12)
        Me.cbShow.Name = "cbShow"
        Me.cbShow.Size = New System.Drawing.Size(132, 17)
        Me.cbShow.TabIndex = 9
        Me.cbShow.Text = "Show SSI Display only"
        Me.cbShow.UseVisualStyleBackColor = True
        '
        'btnZero
        '
        Me.btnZero.BackColor = System.Drawing.Color.LightGray
        Me.btnZero.Location = New System.Drawing.Point(524, 167)
        Me.btnZero.Name = "btnZero"
        Me.btnZero.Size = New System.Drawing.Size(85, 26)
        Me.btnZero.TabIndex = 6
        Me.btnZero.Text = "REF"
        Me.btnZero.UseVisualStyleBackColor = False
        '
        'txtRefValue
        '
        Me.txtRefValue.AcceptsReturn = True
        Me.txtRefValue.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRefValue.Location = New System.Drawing.Point(430, 169)
        Me.txtRefValue.Name = "txtRefValue"
        Me.txtRefValue.Size = New System.Drawing.Size(69, 22)
        Me.txtRefValue.TabIndex = 5
        Me.txtRefValue.Text = "0"
        Me.txtRefValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblRefValue
        '
        Me.lblRefValue.AutoSize = True
        Me.lblRefValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRefValue.Location = New System.Drawing.Point(365, 174)
        Me.lblRefValue.Name = "lblRefValue"
        Me.lblRefValue.Size = New System.Drawing.Size(59, 14)
        Me.lblRefValue.TabIndex = 14
        Me.lblRefValue.Text = "Ref Value"
        Me.lblRefValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnHelp
        '
        Me.btnHelp.BackColor = System.Drawing.Color.Yellow
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnHelp.Font = New System.Drawing.Font("Arial Black", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHelp.Location = New System.Drawing.Point(368, 199)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(241, 54)
        Me.btnHelp.TabIndex = 15
        Me.btnHelp.Text = "Click here for Info!"
        Me.btnHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnHelp.UseVisualStyleBackColor = False
        '
        'lblParams
        '
        Me.lblParams.BackColor = System.Drawing.Color.Yellow
        Me.lblParams.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblParams.Location = New System.Drawing.Point(373, 206)
        Me.lblParams.Name = "lblParams"
        Me.lblParams.Size = New System.Drawing.Size(229, 20)
        Me.lblParams.TabIndex = 16
        Me.lblParams.Text = "Measurement Parameters - do not change!"
        Me.lblParams.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.BackColor = System.Drawing.Color.Black
        Me.lblStatus.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.Color.GreenYellow
        Me.lblStatus.Location = New System.Drawing.Point(13, 13)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(54, 16)
        Me.lblStatus.TabIndex = 17
        Me.lblStatus.Text = "Status: "
        '
        'btnSaveParams
        '
        Me.btnSaveParams.BackColor = System.Drawing.Color.Red
        Me.btnSaveParams.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveParams.ForeColor = System.Drawing.Color.Yellow
        Me.btnSaveParams.Location = New System.Drawing.Point(12, 234)
        Me.btnSaveParams.Name = "btnSaveParams"
        Me.btnSaveParams.Size = New System.Drawing.Size(173, 26)
        Me.btnSaveParams.TabIndex = 18
        Me.btnSaveParams.Text = "Save to Controller"
        Me.btnSaveParams.UseVisualStyleBackColor = False
        '
        'SSIDisplay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(634, 276)
        Me.Controls.Add(Me.btnSaveParams)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblParams)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.lblRefValue)
        Me.Controls.Add(Me.txtRefValue)
        Me.Controls.Add(Me.btnZero)
        Me.Controls.Add(Me.cbShow)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnMax)
        Me.Controls.Add(Me.TxtUnits)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtDecimal)
        Me.Controls.Add(Me.txtP)
        Me.Controls.Add(Me.txtD)
        Me.Controls.Add(Me.txtM)
        Me.Controls.Add(Me.txtDisplay)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.ImeMode = System.Windows.Forms.ImeMode.KatakanaHalf
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(640, 300)
        Me.MinimumSize = New System.Drawing.Size(640, 180)
        Me.Name = "SSIDisplay"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SSI - Display"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtDisplay As System.Windows.Forms.TextBox
    Friend WithEvents txtM As System.Windows.Forms.TextBox
    Friend WithEvents txtD As System.Windows.Forms.TextBox
    Friend WithEvents txtP As System.Windows.Forms.TextBox
    Friend WithEvents txtDecimal As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtUnits As System.Windows.Forms.TextBox
    Friend WithEvents btnMax As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cbShow As System.Windows.Forms.CheckBox
    Friend WithEvents btnZero As System.Windows.Forms.Button
    Friend WithEvents txtRefValue As System.Windows.Forms.TextBox
    Friend WithEvents lblRefValue As System.Windows.Forms.Label
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents lblParams As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnSaveParams As System.Windows.Forms.Button
End Class
