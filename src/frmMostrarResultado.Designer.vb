<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMostrarResultado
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
        Me.lblResultadoProceso = New System.Windows.Forms.Label
        Me.pctbPreview = New System.Windows.Forms.PictureBox
        Me.btnAceptar = New System.Windows.Forms.Button
        CType(Me.pctbPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblResultadoProceso
        '
        Me.lblResultadoProceso.AutoSize = True
        Me.lblResultadoProceso.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResultadoProceso.Location = New System.Drawing.Point(12, 9)
        Me.lblResultadoProceso.Name = "lblResultadoProceso"
        Me.lblResultadoProceso.Size = New System.Drawing.Size(132, 15)
        Me.lblResultadoProceso.TabIndex = 0
        Me.lblResultadoProceso.Text = "Resultado del proceso: "
        '
        'pctbPreview
        '
        Me.pctbPreview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pctbPreview.Location = New System.Drawing.Point(15, 27)
        Me.pctbPreview.Name = "pctbPreview"
        Me.pctbPreview.Size = New System.Drawing.Size(546, 693)
        Me.pctbPreview.TabIndex = 1
        Me.pctbPreview.TabStop = False
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Location = New System.Drawing.Point(15, 719)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(547, 49)
        Me.btnAceptar.TabIndex = 2
        Me.btnAceptar.Text = "A C E P T A R"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'frmMostrarResultado
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(580, 772)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.pctbPreview)
        Me.Controls.Add(Me.lblResultadoProceso)
        Me.Name = "frmMostrarResultado"
        Me.Text = "frmMostrarResultado"
        CType(Me.pctbPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblResultadoProceso As System.Windows.Forms.Label
    Friend WithEvents pctbPreview As System.Windows.Forms.PictureBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
End Class
