<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UCTOFTP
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
        Me.infoDownload = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'infoDownload
        '
        Me.infoDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.infoDownload.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.infoDownload.Location = New System.Drawing.Point(12, 24)
        Me.infoDownload.Name = "infoDownload"
        Me.infoDownload.Size = New System.Drawing.Size(445, 29)
        Me.infoDownload.TabIndex = 0
        Me.infoDownload.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UCTOFTP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(469, 88)
        Me.ControlBox = False
        Me.Controls.Add(Me.infoDownload)
        Me.Name = "UCTOFTP"
        Me.Text = "PŘÍPRAVA AKTUALIZACE PROGRAMU ÚČTO"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents infoDownload As Label
End Class
