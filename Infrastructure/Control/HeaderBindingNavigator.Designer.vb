Namespace Control

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class HeaderBindingNavigator
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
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
            Me.lblNavigator = New System.Windows.Forms.Label
            Me.cboNavigator = New System.Windows.Forms.ComboBox
            Me.SuspendLayout()
            '
            'lblNavigator
            '
            Me.lblNavigator.AutoSize = True
            Me.lblNavigator.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblNavigator.ForeColor = System.Drawing.Color.MediumBlue
            Me.lblNavigator.Location = New System.Drawing.Point(3, 6)
            Me.lblNavigator.Name = "lblNavigator"
            Me.lblNavigator.Size = New System.Drawing.Size(0, 13)
            Me.lblNavigator.TabIndex = 0
            Me.lblNavigator.UseMnemonic = False
            '
            'cboNavigator
            '
            Me.cboNavigator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboNavigator.FormattingEnabled = True
            Me.cboNavigator.Location = New System.Drawing.Point(90, 2)
            Me.cboNavigator.Name = "cboNavigator"
            Me.cboNavigator.Size = New System.Drawing.Size(250, 21)
            Me.cboNavigator.TabIndex = 1
            '
            'HeaderBindingNavigator
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.cboNavigator)
            Me.Controls.Add(Me.lblNavigator)
            Me.Name = "HeaderBindingNavigator"
            Me.Size = New System.Drawing.Size(800, 26)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents lblNavigator As System.Windows.Forms.Label
        Public WithEvents cboNavigator As System.Windows.Forms.ComboBox
    End Class

End Namespace
