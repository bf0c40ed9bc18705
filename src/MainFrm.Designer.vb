<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainFrm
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
		Me.tbMain = New System.Windows.Forms.TextBox
		Me.SuspendLayout()
		'
		'tbMain
		'
		Me.tbMain.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tbMain.Location = New System.Drawing.Point(0, 0)
		Me.tbMain.Multiline = True
		Me.tbMain.Name = "tbMain"
		Me.tbMain.Size = New System.Drawing.Size(584, 561)
		Me.tbMain.TabIndex = 0
		'
		'MainFrm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(584, 561)
		Me.Controls.Add(Me.tbMain)
		Me.Name = "MainFrm"
		Me.Text = "Bookmark Generate"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents tbMain As System.Windows.Forms.TextBox

End Class
