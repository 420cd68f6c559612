<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLongOperation
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLongOperation))
        Me.imlSign = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrSign = New System.Windows.Forms.Timer(Me.components)
        Me.pbSign = New System.Windows.Forms.PictureBox
        Me.lblDescription = New System.Windows.Forms.Label
        CType(Me.pbSign, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'imlSign
        '
        Me.imlSign.ImageStream = CType(resources.GetObject("imlSign.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlSign.TransparentColor = System.Drawing.Color.Transparent
        Me.imlSign.Images.SetKeyName(0, "Rotate1.ico")
        Me.imlSign.Images.SetKeyName(1, "Rotate2.ico")
        Me.imlSign.Images.SetKeyName(2, "Rotate3.ico")
        Me.imlSign.Images.SetKeyName(3, "Rotate4.ico")
        Me.imlSign.Images.SetKeyName(4, "Rotate5.ico")
        Me.imlSign.Images.SetKeyName(5, "Rotate6.ico")
        Me.imlSign.Images.SetKeyName(6, "Rotate7.ico")
        Me.imlSign.Images.SetKeyName(7, "Rotate8.ico")
        '
        'tmrSign
        '
        Me.tmrSign.Enabled = True
        '
        'pbSign
        '
        Me.pbSign.Location = New System.Drawing.Point(12, 12)
        Me.pbSign.Name = "pbSign"
        Me.pbSign.Size = New System.Drawing.Size(30, 30)
        Me.pbSign.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbSign.TabIndex = 1
        Me.pbSign.TabStop = False
        Me.pbSign.UseWaitCursor = True
        '
        'lblDescription
        '
        Me.lblDescription.Font = New System.Drawing.Font("Arial Narrow", 14.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.lblDescription.Location = New System.Drawing.Point(48, 18)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(386, 23)
        Me.lblDescription.TabIndex = 2
        Me.lblDescription.Text = "Выполняется операция, подождите..."
        Me.lblDescription.UseWaitCursor = True
        '
        'frmLongOperation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(442, 51)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.pbSign)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLongOperation"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TopMost = True
        Me.UseWaitCursor = True
        CType(Me.pbSign, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents imlSign As System.Windows.Forms.ImageList
    Friend WithEvents tmrSign As System.Windows.Forms.Timer
    Friend WithEvents pbSign As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
End Class
