<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Ventana
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Ventana))
        Me.AxMaqZip1 = New AxValdaNex.AxMaqZip
        CType(Me.AxMaqZip1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AxMaqZip1
        '
        Me.AxMaqZip1.Enabled = True
        Me.AxMaqZip1.Location = New System.Drawing.Point(56, 59)
        Me.AxMaqZip1.Name = "AxMaqZip1"
        Me.AxMaqZip1.OcxState = CType(resources.GetObject("AxMaqZip1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxMaqZip1.Size = New System.Drawing.Size(40, 40)
        Me.AxMaqZip1.TabIndex = 0
        '
        'Ventana
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Controls.Add(Me.AxMaqZip1)
        Me.Name = "Ventana"
        Me.Text = "Ventana"
        CType(Me.AxMaqZip1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents AxMaqZip1 As AxValdaNex.AxMaqZip
End Class
