<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnGeneraPagos = New System.Windows.Forms.Button()
        Me.btnGeneraHonorarios = New System.Windows.Forms.Button()
        Me.btnGeneraCFDI33 = New System.Windows.Forms.Button()
        Me.btnCancelaCFDI = New System.Windows.Forms.Button()
        Me.btnGetStatusCFDI = New System.Windows.Forms.Button()
        Me.btnGeneraCartaPorte = New System.Windows.Forms.Button()
        Me.btnGeneraCartaPorte20 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnGeneraPagos
        '
        Me.btnGeneraPagos.Location = New System.Drawing.Point(56, 70)
        Me.btnGeneraPagos.Name = "btnGeneraPagos"
        Me.btnGeneraPagos.Size = New System.Drawing.Size(176, 23)
        Me.btnGeneraPagos.TabIndex = 8
        Me.btnGeneraPagos.Text = "Complemento Pagos10"
        Me.btnGeneraPagos.UseVisualStyleBackColor = True
        '
        'btnGeneraHonorarios
        '
        Me.btnGeneraHonorarios.Location = New System.Drawing.Point(56, 41)
        Me.btnGeneraHonorarios.Name = "btnGeneraHonorarios"
        Me.btnGeneraHonorarios.Size = New System.Drawing.Size(176, 23)
        Me.btnGeneraHonorarios.TabIndex = 7
        Me.btnGeneraHonorarios.Text = "Complemento Nomina12"
        Me.btnGeneraHonorarios.UseVisualStyleBackColor = True
        '
        'btnGeneraCFDI33
        '
        Me.btnGeneraCFDI33.Location = New System.Drawing.Point(56, 12)
        Me.btnGeneraCFDI33.Name = "btnGeneraCFDI33"
        Me.btnGeneraCFDI33.Size = New System.Drawing.Size(176, 23)
        Me.btnGeneraCFDI33.TabIndex = 6
        Me.btnGeneraCFDI33.Text = "Genera CFDI 3.3"
        Me.btnGeneraCFDI33.UseVisualStyleBackColor = True
        '
        'btnCancelaCFDI
        '
        Me.btnCancelaCFDI.Location = New System.Drawing.Point(56, 157)
        Me.btnCancelaCFDI.Name = "btnCancelaCFDI"
        Me.btnCancelaCFDI.Size = New System.Drawing.Size(176, 23)
        Me.btnCancelaCFDI.TabIndex = 9
        Me.btnCancelaCFDI.Text = "CancelaCFDI"
        Me.btnCancelaCFDI.UseVisualStyleBackColor = True
        '
        'btnGetStatusCFDI
        '
        Me.btnGetStatusCFDI.Location = New System.Drawing.Point(56, 186)
        Me.btnGetStatusCFDI.Name = "btnGetStatusCFDI"
        Me.btnGetStatusCFDI.Size = New System.Drawing.Size(176, 23)
        Me.btnGetStatusCFDI.TabIndex = 10
        Me.btnGetStatusCFDI.Text = "GetStatusCFDI"
        Me.btnGetStatusCFDI.UseVisualStyleBackColor = True
        '
        'btnGeneraCartaPorte
        '
        Me.btnGeneraCartaPorte.Enabled = False
        Me.btnGeneraCartaPorte.Location = New System.Drawing.Point(56, 99)
        Me.btnGeneraCartaPorte.Name = "btnGeneraCartaPorte"
        Me.btnGeneraCartaPorte.Size = New System.Drawing.Size(176, 23)
        Me.btnGeneraCartaPorte.TabIndex = 11
        Me.btnGeneraCartaPorte.Text = "Complemento CartaPorte10"
        Me.btnGeneraCartaPorte.UseVisualStyleBackColor = True
        '
        'btnGeneraCartaPorte20
        '
        Me.btnGeneraCartaPorte20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGeneraCartaPorte20.Location = New System.Drawing.Point(56, 128)
        Me.btnGeneraCartaPorte20.Name = "btnGeneraCartaPorte20"
        Me.btnGeneraCartaPorte20.Size = New System.Drawing.Size(176, 23)
        Me.btnGeneraCartaPorte20.TabIndex = 12
        Me.btnGeneraCartaPorte20.Text = "Complemento CartaPorte20"
        Me.btnGeneraCartaPorte20.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(295, 226)
        Me.Controls.Add(Me.btnGeneraCartaPorte20)
        Me.Controls.Add(Me.btnGeneraCartaPorte)
        Me.Controls.Add(Me.btnGetStatusCFDI)
        Me.Controls.Add(Me.btnCancelaCFDI)
        Me.Controls.Add(Me.btnGeneraPagos)
        Me.Controls.Add(Me.btnGeneraHonorarios)
        Me.Controls.Add(Me.btnGeneraCFDI33)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(311, 265)
        Me.MinimumSize = New System.Drawing.Size(311, 236)
        Me.Name = "Form1"
        Me.Text = "CFDI33 - VB.NET"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents btnGeneraPagos As System.Windows.Forms.Button
    Private WithEvents btnGeneraHonorarios As System.Windows.Forms.Button
    Private WithEvents btnGeneraCFDI33 As System.Windows.Forms.Button
    Private WithEvents btnCancelaCFDI As System.Windows.Forms.Button
    Private WithEvents btnGetStatusCFDI As System.Windows.Forms.Button
    Private WithEvents btnGeneraCartaPorte As System.Windows.Forms.Button
    Private WithEvents btnGeneraCartaPorte20 As System.Windows.Forms.Button

End Class
