<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSeleccionarOjo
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
        Me.lblPregunta = New System.Windows.Forms.Label
        Me.btnDerecho = New System.Windows.Forms.Button
        Me.btnIzquierdo = New System.Windows.Forms.Button
        Me.PctBoxPreview = New System.Windows.Forms.PictureBox
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.btnGuardarImagen = New System.Windows.Forms.Button
        Me.btnMas = New System.Windows.Forms.Button
        Me.btnMenos = New System.Windows.Forms.Button
        Me.lblCantidad = New System.Windows.Forms.Label
        Me.chkVisualizarResultado = New System.Windows.Forms.CheckBox
        Me.btnRotar = New System.Windows.Forms.Button
        Me.btnForzarRombos = New System.Windows.Forms.Button
        Me.btnBorrarRombos = New System.Windows.Forms.Button
        CType(Me.PctBoxPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPregunta
        '
        Me.lblPregunta.AutoSize = True
        Me.lblPregunta.Font = New System.Drawing.Font("Times New Roman", 26.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPregunta.Location = New System.Drawing.Point(24, 9)
        Me.lblPregunta.Name = "lblPregunta"
        Me.lblPregunta.Size = New System.Drawing.Size(508, 40)
        Me.lblPregunta.TabIndex = 0
        Me.lblPregunta.Text = "¿A qué ojo corresponde la imagen?"
        '
        'btnDerecho
        '
        Me.btnDerecho.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDerecho.Location = New System.Drawing.Point(12, 52)
        Me.btnDerecho.Name = "btnDerecho"
        Me.btnDerecho.Size = New System.Drawing.Size(263, 38)
        Me.btnDerecho.TabIndex = 1
        Me.btnDerecho.Text = "Derecho"
        Me.btnDerecho.UseVisualStyleBackColor = True
        '
        'btnIzquierdo
        '
        Me.btnIzquierdo.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIzquierdo.Location = New System.Drawing.Point(281, 52)
        Me.btnIzquierdo.Name = "btnIzquierdo"
        Me.btnIzquierdo.Size = New System.Drawing.Size(263, 38)
        Me.btnIzquierdo.TabIndex = 2
        Me.btnIzquierdo.Text = "Izquierdo"
        Me.btnIzquierdo.UseVisualStyleBackColor = True
        '
        'PctBoxPreview
        '
        Me.PctBoxPreview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PctBoxPreview.Location = New System.Drawing.Point(12, 96)
        Me.PctBoxPreview.Name = "PctBoxPreview"
        Me.PctBoxPreview.Size = New System.Drawing.Size(532, 568)
        Me.PctBoxPreview.TabIndex = 3
        Me.PctBoxPreview.TabStop = False
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "jpg"
        '
        'btnGuardarImagen
        '
        Me.btnGuardarImagen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGuardarImagen.Location = New System.Drawing.Point(299, 703)
        Me.btnGuardarImagen.Name = "btnGuardarImagen"
        Me.btnGuardarImagen.Size = New System.Drawing.Size(244, 30)
        Me.btnGuardarImagen.TabIndex = 4
        Me.btnGuardarImagen.Text = "Guardar Imagen"
        Me.btnGuardarImagen.UseVisualStyleBackColor = True
        '
        'btnMas
        '
        Me.btnMas.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMas.Location = New System.Drawing.Point(299, 670)
        Me.btnMas.Name = "btnMas"
        Me.btnMas.Size = New System.Drawing.Size(44, 27)
        Me.btnMas.TabIndex = 5
        Me.btnMas.Text = ">>"
        Me.btnMas.UseVisualStyleBackColor = True
        '
        'btnMenos
        '
        Me.btnMenos.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMenos.Location = New System.Drawing.Point(189, 670)
        Me.btnMenos.Name = "btnMenos"
        Me.btnMenos.Size = New System.Drawing.Size(44, 27)
        Me.btnMenos.TabIndex = 6
        Me.btnMenos.Text = "<<"
        Me.btnMenos.UseVisualStyleBackColor = True
        '
        'lblCantidad
        '
        Me.lblCantidad.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCantidad.AutoSize = True
        Me.lblCantidad.Location = New System.Drawing.Point(239, 677)
        Me.lblCantidad.Name = "lblCantidad"
        Me.lblCantidad.Size = New System.Drawing.Size(54, 13)
        Me.lblCantidad.TabIndex = 7
        Me.lblCantidad.Text = "001 / 001"
        '
        'chkVisualizarResultado
        '
        Me.chkVisualizarResultado.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkVisualizarResultado.AutoSize = True
        Me.chkVisualizarResultado.Location = New System.Drawing.Point(12, 676)
        Me.chkVisualizarResultado.Name = "chkVisualizarResultado"
        Me.chkVisualizarResultado.Size = New System.Drawing.Size(174, 17)
        Me.chkVisualizarResultado.TabIndex = 8
        Me.chkVisualizarResultado.Text = "Visualizar resultado del proceso"
        Me.chkVisualizarResultado.UseVisualStyleBackColor = True
        '
        'btnRotar
        '
        Me.btnRotar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRotar.Location = New System.Drawing.Point(349, 670)
        Me.btnRotar.Name = "btnRotar"
        Me.btnRotar.Size = New System.Drawing.Size(194, 27)
        Me.btnRotar.TabIndex = 9
        Me.btnRotar.Text = "Rotar Imagen"
        Me.btnRotar.UseVisualStyleBackColor = True
        '
        'btnForzarRombos
        '
        Me.btnForzarRombos.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnForzarRombos.Location = New System.Drawing.Point(12, 699)
        Me.btnForzarRombos.Name = "btnForzarRombos"
        Me.btnForzarRombos.Size = New System.Drawing.Size(103, 30)
        Me.btnForzarRombos.TabIndex = 10
        Me.btnForzarRombos.Text = "Forzar Rombos"
        Me.btnForzarRombos.UseVisualStyleBackColor = True
        '
        'btnBorrarRombos
        '
        Me.btnBorrarRombos.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnBorrarRombos.Location = New System.Drawing.Point(128, 699)
        Me.btnBorrarRombos.Name = "btnBorrarRombos"
        Me.btnBorrarRombos.Size = New System.Drawing.Size(105, 30)
        Me.btnBorrarRombos.TabIndex = 11
        Me.btnBorrarRombos.Text = "Borrar Rombos"
        Me.btnBorrarRombos.UseVisualStyleBackColor = True
        '
        'frmSeleccionarOjo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(557, 733)
        Me.Controls.Add(Me.btnBorrarRombos)
        Me.Controls.Add(Me.btnForzarRombos)
        Me.Controls.Add(Me.btnRotar)
        Me.Controls.Add(Me.chkVisualizarResultado)
        Me.Controls.Add(Me.lblCantidad)
        Me.Controls.Add(Me.btnMenos)
        Me.Controls.Add(Me.btnMas)
        Me.Controls.Add(Me.btnGuardarImagen)
        Me.Controls.Add(Me.PctBoxPreview)
        Me.Controls.Add(Me.btnIzquierdo)
        Me.Controls.Add(Me.btnDerecho)
        Me.Controls.Add(Me.lblPregunta)
        Me.MinimumSize = New System.Drawing.Size(565, 171)
        Me.Name = "frmSeleccionarOjo"
        Me.Text = "frmSeleccionarOjo"
        CType(Me.PctBoxPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPregunta As System.Windows.Forms.Label
    Friend WithEvents btnDerecho As System.Windows.Forms.Button
    Friend WithEvents btnIzquierdo As System.Windows.Forms.Button
    Friend WithEvents PctBoxPreview As System.Windows.Forms.PictureBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnGuardarImagen As System.Windows.Forms.Button
    Friend WithEvents btnMas As System.Windows.Forms.Button
    Friend WithEvents btnMenos As System.Windows.Forms.Button
    Friend WithEvents lblCantidad As System.Windows.Forms.Label
    Friend WithEvents chkVisualizarResultado As System.Windows.Forms.CheckBox
    Friend WithEvents btnRotar As System.Windows.Forms.Button
    Friend WithEvents btnForzarRombos As System.Windows.Forms.Button
    Friend WithEvents btnBorrarRombos As System.Windows.Forms.Button

End Class
