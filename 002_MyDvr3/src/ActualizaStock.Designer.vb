<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ActualizaStock
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblCalculando = New System.Windows.Forms.Label
        Me.Prog = New System.Windows.Forms.ProgressBar
        Me.Info = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblCalculando
        '
        Me.lblCalculando.AutoSize = True
        Me.lblCalculando.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCalculando.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblCalculando.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCalculando.ForeColor = System.Drawing.Color.SandyBrown
        Me.lblCalculando.Location = New System.Drawing.Point(8, 9)
        Me.lblCalculando.Name = "lblCalculando"
        Me.lblCalculando.Size = New System.Drawing.Size(205, 18)
        Me.lblCalculando.TabIndex = 0
        Me.lblCalculando.Text = "Calculando existencias"
        '
        'Prog
        '
        Me.Prog.Location = New System.Drawing.Point(15, 43)
        Me.Prog.Minimum = 1
        Me.Prog.Name = "Prog"
        Me.Prog.Size = New System.Drawing.Size(188, 30)
        Me.Prog.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.Prog.TabIndex = 1
        Me.Prog.Value = 1
        Me.Prog.Visible = False
        '
        'Info
        '
        Me.Info.AutoSize = True
        Me.Info.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Info.ForeColor = System.Drawing.Color.Teal
        Me.Info.Location = New System.Drawing.Point(20, 76)
        Me.Info.Name = "Info"
        Me.Info.Size = New System.Drawing.Size(177, 16)
        Me.Info.TabIndex = 2
        Me.Info.Text = "Información control stock"
        Me.Info.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ActualizaStock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(225, 101)
        Me.Controls.Add(Me.Info)
        Me.Controls.Add(Me.Prog)
        Me.Controls.Add(Me.lblCalculando)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "ActualizaStock"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ActualizaStock"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCalculando As System.Windows.Forms.Label
    Friend WithEvents Prog As System.Windows.Forms.ProgressBar
    Friend WithEvents Info As System.Windows.Forms.Label
End Class
