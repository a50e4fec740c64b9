<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVerifCerti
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
        Me.txtCertificados = New System.Windows.Forms.TextBox()
        Me.SuspendLayout
        '
        'txtCertificados
        '
        Me.txtCertificados.Location = New System.Drawing.Point(12, 12)
        Me.txtCertificados.Multiline = true
        Me.txtCertificados.Name = "txtCertificados"
        Me.txtCertificados.Size = New System.Drawing.Size(351, 191)
        Me.txtCertificados.TabIndex = 0
        '
        'frmVerifCerti
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(375, 215)
        Me.Controls.Add(Me.txtCertificados)
        Me.Name = "frmVerifCerti"
        Me.Text = "Verificación de certificados instalados"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents txtCertificados As System.Windows.Forms.TextBox
End Class
