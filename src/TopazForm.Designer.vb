<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TopazForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TopazForm))
        Me.SigPlusNET1 = New Topaz.SigPlusNET()
        Me.SuspendLayout()
        '
        'SigPlusNET1
        '
        Me.SigPlusNET1.Location = New System.Drawing.Point(11, 8)
        Me.SigPlusNET1.Name = "SigPlusNET1"
        Me.SigPlusNET1.Size = New System.Drawing.Size(537, 268)
        Me.SigPlusNET1.TabIndex = 1
        Me.SigPlusNET1.Text = "SigPlusNET1"
        '
        'TopazForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 284)
        Me.Controls.Add(Me.SigPlusNET1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "TopazForm"
        Me.Text = "Captura de Firma"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SigPlusNET1 As Topaz.SigPlusNET
End Class
