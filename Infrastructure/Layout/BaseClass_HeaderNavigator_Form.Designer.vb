Namespace Layout

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class BaseClass_HeaderNavigator_Form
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
            Me.pnlHeader = New System.Windows.Forms.Panel
            Me.bngPrimary = New TALMEBEX.Infrastructure.Control.HeaderBindingNavigator
            Me.baseNavigatorUserControl = New TALMEBEX.Infrastructure.Control.NavigatorUserControl
            Me.lblmodifiedDate = New System.Windows.Forms.Label
            Me.lblModifiedUser = New System.Windows.Forms.Label
            Me.txtFocus = New System.Windows.Forms.TextBox
            Me.pnlHeader.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlHeader
            '
            Me.pnlHeader.Controls.Add(Me.bngPrimary)
            Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
            Me.pnlHeader.Name = "pnlHeader"
            Me.pnlHeader.Size = New System.Drawing.Size(800, 99)
            Me.pnlHeader.TabIndex = 0
            '
            'bngPrimary
            '
            Me.bngPrimary.Dock = System.Windows.Forms.DockStyle.Top
            Me.bngPrimary.Location = New System.Drawing.Point(0, 0)
            Me.bngPrimary.Name = "bngPrimary"
            Me.bngPrimary.Size = New System.Drawing.Size(800, 26)
            Me.bngPrimary.TabIndex = 0
            '
            'baseNavigatorUserControl
            '
            Me.baseNavigatorUserControl.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.baseNavigatorUserControl.Location = New System.Drawing.Point(0, 471)
            Me.baseNavigatorUserControl.Name = "baseNavigatorUserControl"
            Me.baseNavigatorUserControl.Size = New System.Drawing.Size(800, 29)
            Me.baseNavigatorUserControl.TabIndex = 1
            '
            'lblmodifiedDate
            '
            Me.lblmodifiedDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.lblmodifiedDate.Location = New System.Drawing.Point(3, 452)
            Me.lblmodifiedDate.Name = "lblmodifiedDate"
            Me.lblmodifiedDate.Size = New System.Drawing.Size(180, 16)
            Me.lblmodifiedDate.TabIndex = 2
            '
            'lblModifiedUser
            '
            Me.lblModifiedUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.lblModifiedUser.Location = New System.Drawing.Point(189, 452)
            Me.lblModifiedUser.Name = "lblModifiedUser"
            Me.lblModifiedUser.Size = New System.Drawing.Size(180, 16)
            Me.lblModifiedUser.TabIndex = 3
            '
            'txtFocus
            '
            Me.txtFocus.Location = New System.Drawing.Point(-100, -100)
            Me.txtFocus.Name = "txtFocus"
            Me.txtFocus.Size = New System.Drawing.Size(10, 20)
            Me.txtFocus.TabIndex = 4
            Me.txtFocus.TabStop = False
            '
            'BaseClass_HeaderNavigator_Form
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(800, 500)
            Me.Controls.Add(Me.txtFocus)
            Me.Controls.Add(Me.lblModifiedUser)
            Me.Controls.Add(Me.lblmodifiedDate)
            Me.Controls.Add(Me.baseNavigatorUserControl)
            Me.Controls.Add(Me.pnlHeader)
            Me.Name = "BaseClass_HeaderNavigator_Form"
            Me.pnlHeader.ResumeLayout(False)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Protected WithEvents pnlHeader As System.Windows.Forms.Panel
        Protected WithEvents bngPrimary As TALMEBEX.Infrastructure.Control.HeaderBindingNavigator
        Protected WithEvents baseNavigatorUserControl As TALMEBEX.Infrastructure.Control.NavigatorUserControl
        Protected WithEvents lblmodifiedDate As System.Windows.Forms.Label
        Protected WithEvents lblModifiedUser As System.Windows.Forms.Label
        Protected WithEvents txtFocus As System.Windows.Forms.TextBox
    End Class

End Namespace
