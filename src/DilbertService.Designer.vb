<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DilbertService
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
     Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DilbertPictureBox = New System.Windows.Forms.PictureBox()
        Me.RetrieveButton = New System.Windows.Forms.Button()
        CType(Me.DilbertPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DilbertPictureBox
        '
        Me.DilbertPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.DilbertPictureBox.Name = "DilbertPictureBox"
        Me.DilbertPictureBox.Size = New System.Drawing.Size(600, 215)
        Me.DilbertPictureBox.TabIndex = 0
        Me.DilbertPictureBox.TabStop = False
        '
        'RetrieveButton
        '
        Me.RetrieveButton.Location = New System.Drawing.Point(4, 222)
        Me.RetrieveButton.Name = "RetrieveButton"
        Me.RetrieveButton.Size = New System.Drawing.Size(109, 23)
        Me.RetrieveButton.TabIndex = 1
        Me.RetrieveButton.Text = "Retrieve Cartoon"
        Me.RetrieveButton.UseVisualStyleBackColor = True
        '
        'DilbertService
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.RetrieveButton)
        Me.Controls.Add(Me.DilbertPictureBox)
        Me.Name = "DilbertService"
        Me.Size = New System.Drawing.Size(603, 254)
        CType(Me.DilbertPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DilbertPictureBox As PictureBox
    Friend WithEvents RetrieveButton As Button
End Class
