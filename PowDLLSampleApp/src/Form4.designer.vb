<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form4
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
        Me.txtEdxA = New System.Windows.Forms.TextBox
        Me.txtEdxB = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnEdxOK = New System.Windows.Forms.Button
        Me.btnEdxCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(2, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(262, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Insert the factors that turn channels into energy (EDX)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(139, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Energy = channel * A + B"
        '
        'txtEdxA
        '
        Me.txtEdxA.Location = New System.Drawing.Point(34, 54)
        Me.txtEdxA.Name = "txtEdxA"
        Me.txtEdxA.Size = New System.Drawing.Size(120, 20)
        Me.txtEdxA.TabIndex = 2
        '
        'txtEdxB
        '
        Me.txtEdxB.Location = New System.Drawing.Point(34, 89)
        Me.txtEdxB.Name = "txtEdxB"
        Me.txtEdxB.Size = New System.Drawing.Size(120, 20)
        Me.txtEdxB.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "A"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 92)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(14, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "B"
        '
        'btnEdxOK
        '
        Me.btnEdxOK.Location = New System.Drawing.Point(185, 48)
        Me.btnEdxOK.Name = "btnEdxOK"
        Me.btnEdxOK.Size = New System.Drawing.Size(128, 30)
        Me.btnEdxOK.TabIndex = 6
        Me.btnEdxOK.Text = "OK"
        Me.btnEdxOK.UseVisualStyleBackColor = True
        '
        'btnEdxCancel
        '
        Me.btnEdxCancel.Location = New System.Drawing.Point(185, 83)
        Me.btnEdxCancel.Name = "btnEdxCancel"
        Me.btnEdxCancel.Size = New System.Drawing.Size(128, 30)
        Me.btnEdxCancel.TabIndex = 7
        Me.btnEdxCancel.Text = "Cancel"
        Me.btnEdxCancel.UseVisualStyleBackColor = True
        '
        'Form4
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(337, 128)
        Me.Controls.Add(Me.btnEdxCancel)
        Me.Controls.Add(Me.btnEdxOK)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtEdxB)
        Me.Controls.Add(Me.txtEdxA)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form4"
        Me.ShowInTaskbar = False
        Me.Text = "EDXRD Module"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtEdxA As System.Windows.Forms.TextBox
    Friend WithEvents txtEdxB As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnEdxOK As System.Windows.Forms.Button
    Friend WithEvents btnEdxCancel As System.Windows.Forms.Button
End Class
