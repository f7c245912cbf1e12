<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClrGuess
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ClrGuess))
        Me.OutputBox = New System.Windows.Forms.TextBox()
        Me.lblMunsell = New System.Windows.Forms.Label()
        Me.lblDepth = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblRGBApproximation = New System.Windows.Forms.Label()
        Me.btnSetW = New System.Windows.Forms.Button()
        Me.btnSetB = New System.Windows.Forms.Button()
        Me.lblRedCalW = New System.Windows.Forms.Label()
        Me.lblGreenCalW = New System.Windows.Forms.Label()
        Me.lblBlueCalW = New System.Windows.Forms.Label()
        Me.lblClearCalW = New System.Windows.Forms.Label()
        Me.lblRedCalB = New System.Windows.Forms.Label()
        Me.lblGreenCalB = New System.Windows.Forms.Label()
        Me.lblBlueCalB = New System.Windows.Forms.Label()
        Me.lblClearCalB = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'OutputBox
        '
        Me.OutputBox.Location = New System.Drawing.Point(12, 195)
        Me.OutputBox.MaxLength = 300000
        Me.OutputBox.Multiline = True
        Me.OutputBox.Name = "OutputBox"
        Me.OutputBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.OutputBox.Size = New System.Drawing.Size(398, 477)
        Me.OutputBox.TabIndex = 3
        '
        'lblMunsell
        '
        Me.lblMunsell.AutoSize = True
        Me.lblMunsell.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMunsell.Location = New System.Drawing.Point(12, 52)
        Me.lblMunsell.Name = "lblMunsell"
        Me.lblMunsell.Size = New System.Drawing.Size(141, 16)
        Me.lblMunsell.TabIndex = 5
        Me.lblMunsell.Text = "MUNSELL CODE: N/A"
        '
        'lblDepth
        '
        Me.lblDepth.AutoSize = True
        Me.lblDepth.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDepth.Location = New System.Drawing.Point(13, 19)
        Me.lblDepth.Name = "lblDepth"
        Me.lblDepth.Size = New System.Drawing.Size(84, 16)
        Me.lblDepth.TabIndex = 6
        Me.lblDepth.Text = "DEPTH: N/A"
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'lblRGBApproximation
        '
        Me.lblRGBApproximation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblRGBApproximation.Location = New System.Drawing.Point(288, 19)
        Me.lblRGBApproximation.Name = "lblRGBApproximation"
        Me.lblRGBApproximation.Size = New System.Drawing.Size(123, 71)
        Me.lblRGBApproximation.TabIndex = 7
        Me.lblRGBApproximation.Text = "RGB Approximation"
        Me.lblRGBApproximation.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblRGBApproximation.Visible = False
        '
        'btnSetW
        '
        Me.btnSetW.Location = New System.Drawing.Point(70, 102)
        Me.btnSetW.Name = "btnSetW"
        Me.btnSetW.Size = New System.Drawing.Size(83, 34)
        Me.btnSetW.TabIndex = 8
        Me.btnSetW.Text = "SET WHITE (N-9.5)"
        Me.btnSetW.UseVisualStyleBackColor = True
        '
        'btnSetB
        '
        Me.btnSetB.Location = New System.Drawing.Point(231, 102)
        Me.btnSetB.Name = "btnSetB"
        Me.btnSetB.Size = New System.Drawing.Size(84, 34)
        Me.btnSetB.TabIndex = 9
        Me.btnSetB.Text = "SET BLACK (N-2.5)"
        Me.btnSetB.UseVisualStyleBackColor = True
        '
        'lblRedCalW
        '
        Me.lblRedCalW.AutoSize = True
        Me.lblRedCalW.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRedCalW.Location = New System.Drawing.Point(67, 139)
        Me.lblRedCalW.Name = "lblRedCalW"
        Me.lblRedCalW.Size = New System.Drawing.Size(105, 14)
        Me.lblRedCalW.TabIndex = 10
        Me.lblRedCalW.Text = "  Red Cal: N/A"
        '
        'lblGreenCalW
        '
        Me.lblGreenCalW.AutoSize = True
        Me.lblGreenCalW.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGreenCalW.Location = New System.Drawing.Point(67, 152)
        Me.lblGreenCalW.Name = "lblGreenCalW"
        Me.lblGreenCalW.Size = New System.Drawing.Size(105, 14)
        Me.lblGreenCalW.TabIndex = 11
        Me.lblGreenCalW.Text = " Blue Cal: N/A"
        '
        'lblBlueCalW
        '
        Me.lblBlueCalW.AutoSize = True
        Me.lblBlueCalW.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBlueCalW.Location = New System.Drawing.Point(67, 165)
        Me.lblBlueCalW.Name = "lblBlueCalW"
        Me.lblBlueCalW.Size = New System.Drawing.Size(105, 14)
        Me.lblBlueCalW.TabIndex = 12
        Me.lblBlueCalW.Text = "Green Cal: N/A"
        '
        'lblClearCalW
        '
        Me.lblClearCalW.AutoSize = True
        Me.lblClearCalW.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClearCalW.Location = New System.Drawing.Point(67, 178)
        Me.lblClearCalW.Name = "lblClearCalW"
        Me.lblClearCalW.Size = New System.Drawing.Size(105, 14)
        Me.lblClearCalW.TabIndex = 13
        Me.lblClearCalW.Text = "Clear Cal: N/A"
        '
        'lblRedCalB
        '
        Me.lblRedCalB.AutoSize = True
        Me.lblRedCalB.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRedCalB.Location = New System.Drawing.Point(228, 139)
        Me.lblRedCalB.Name = "lblRedCalB"
        Me.lblRedCalB.Size = New System.Drawing.Size(105, 14)
        Me.lblRedCalB.TabIndex = 14
        Me.lblRedCalB.Text = "  Red Cal: N/A"
        '
        'lblGreenCalB
        '
        Me.lblGreenCalB.AutoSize = True
        Me.lblGreenCalB.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGreenCalB.Location = New System.Drawing.Point(228, 152)
        Me.lblGreenCalB.Name = "lblGreenCalB"
        Me.lblGreenCalB.Size = New System.Drawing.Size(105, 14)
        Me.lblGreenCalB.TabIndex = 15
        Me.lblGreenCalB.Text = " Blue Cal: N/A"
        '
        'lblBlueCalB
        '
        Me.lblBlueCalB.AutoSize = True
        Me.lblBlueCalB.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBlueCalB.Location = New System.Drawing.Point(228, 165)
        Me.lblBlueCalB.Name = "lblBlueCalB"
        Me.lblBlueCalB.Size = New System.Drawing.Size(105, 14)
        Me.lblBlueCalB.TabIndex = 16
        Me.lblBlueCalB.Text = "Green Cal: N/A"
        '
        'lblClearCalB
        '
        Me.lblClearCalB.AutoSize = True
        Me.lblClearCalB.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClearCalB.Location = New System.Drawing.Point(228, 178)
        Me.lblClearCalB.Name = "lblClearCalB"
        Me.lblClearCalB.Size = New System.Drawing.Size(105, 14)
        Me.lblClearCalB.TabIndex = 17
        Me.lblClearCalB.Text = "Clear Cal: N/A"
        '
        'ClrGuess
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(423, 684)
        Me.Controls.Add(Me.lblClearCalB)
        Me.Controls.Add(Me.lblBlueCalB)
        Me.Controls.Add(Me.lblGreenCalB)
        Me.Controls.Add(Me.lblRedCalB)
        Me.Controls.Add(Me.lblClearCalW)
        Me.Controls.Add(Me.lblBlueCalW)
        Me.Controls.Add(Me.lblGreenCalW)
        Me.Controls.Add(Me.lblRedCalW)
        Me.Controls.Add(Me.btnSetB)
        Me.Controls.Add(Me.btnSetW)
        Me.Controls.Add(Me.lblRGBApproximation)
        Me.Controls.Add(Me.lblDepth)
        Me.Controls.Add(Me.lblMunsell)
        Me.Controls.Add(Me.OutputBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "ClrGuess"
        Me.Text = "Munsell Data"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OutputBox As System.Windows.Forms.TextBox
    Friend WithEvents lblMunsell As System.Windows.Forms.Label
    Friend WithEvents lblDepth As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblRGBApproximation As System.Windows.Forms.Label
    Friend WithEvents btnSetW As System.Windows.Forms.Button
    Friend WithEvents btnSetB As System.Windows.Forms.Button
    Friend WithEvents lblRedCalW As System.Windows.Forms.Label
    Friend WithEvents lblGreenCalW As System.Windows.Forms.Label
    Friend WithEvents lblBlueCalW As System.Windows.Forms.Label
    Friend WithEvents lblClearCalW As System.Windows.Forms.Label
    Friend WithEvents lblRedCalB As System.Windows.Forms.Label
    Friend WithEvents lblGreenCalB As System.Windows.Forms.Label
    Friend WithEvents lblBlueCalB As System.Windows.Forms.Label
    Friend WithEvents lblClearCalB As System.Windows.Forms.Label

End Class
