<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form5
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtNexX = New System.Windows.Forms.TextBox
        Me.txtNexY = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnNexOK = New System.Windows.Forms.Button
        Me.btnNexCancel = New System.Windows.Forms.Button
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(2, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(322, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Insert the correct HDF datafields for X (angle) and Y data (intensity)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(301, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Default is ""x_axis"" and ""nxdata"" (G4-1 PYRRHIAS, LLB, CEA)"
        '
        'txtNexX
        '
        Me.txtNexX.Location = New System.Drawing.Point(34, 54)
        Me.txtNexX.Name = "txtNexX"
        Me.txtNexX.Size = New System.Drawing.Size(120, 20)
        Me.txtNexX.TabIndex = 2
        Me.txtNexX.Text = "x_axis"
        '
        'txtNexY
        '
        Me.txtNexY.Location = New System.Drawing.Point(34, 89)
        Me.txtNexY.Name = "txtNexY"
        Me.txtNexY.Size = New System.Drawing.Size(120, 20)
        Me.txtNexY.TabIndex = 3
        Me.txtNexY.Text = "nxdata"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "X"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 92)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(14, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Y"
        '
        'btnNexOK
        '
        Me.btnNexOK.Location = New System.Drawing.Point(185, 48)
        Me.btnNexOK.Name = "btnNexOK"
        Me.btnNexOK.Size = New System.Drawing.Size(128, 30)
        Me.btnNexOK.TabIndex = 6
        Me.btnNexOK.Text = "OK"
        Me.btnNexOK.UseVisualStyleBackColor = True
        '
        'btnNexCancel
        '
        Me.btnNexCancel.Location = New System.Drawing.Point(185, 83)
        Me.btnNexCancel.Name = "btnNexCancel"
        Me.btnNexCancel.Size = New System.Drawing.Size(128, 30)
        Me.btnNexCancel.TabIndex = 7
        Me.btnNexCancel.Text = "Cancel"
        Me.btnNexCancel.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(31, 126)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(266, 13)
        Me.LinkLabel1.TabIndex = 8
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Copyright Notice and License Terms for HDF Software "
        '
        'Form5
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(337, 148)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.btnNexCancel)
        Me.Controls.Add(Me.btnNexOK)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtNexY)
        Me.Controls.Add(Me.txtNexX)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form5"
        Me.ShowInTaskbar = False
        Me.Text = "NEX Module"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNexX As System.Windows.Forms.TextBox
    Friend WithEvents txtNexY As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnNexOK As System.Windows.Forms.Button
    Friend WithEvents btnNexCancel As System.Windows.Forms.Button
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
End Class
