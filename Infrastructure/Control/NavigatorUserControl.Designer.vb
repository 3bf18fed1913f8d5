Namespace Control

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class NavigatorUserControl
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
            Me.flpButtons = New System.Windows.Forms.FlowLayoutPanel
            Me.btnPrevious = New System.Windows.Forms.Button
            Me.btnNext = New System.Windows.Forms.Button
            Me.btnAdd = New System.Windows.Forms.Button
            Me.btnEdit = New System.Windows.Forms.Button
            Me.btnDelete = New System.Windows.Forms.Button
            Me.flpButtons.SuspendLayout()
            Me.SuspendLayout()
            '
            'flpButtons
            '
            Me.flpButtons.Controls.Add(Me.btnPrevious)
            Me.flpButtons.Controls.Add(Me.btnNext)
            Me.flpButtons.Controls.Add(Me.btnAdd)
            Me.flpButtons.Controls.Add(Me.btnEdit)
            Me.flpButtons.Controls.Add(Me.btnDelete)
            Me.flpButtons.Dock = System.Windows.Forms.DockStyle.Fill
            Me.flpButtons.Location = New System.Drawing.Point(0, 0)
            Me.flpButtons.Name = "flpButtons"
            Me.flpButtons.Size = New System.Drawing.Size(800, 29)
            Me.flpButtons.TabIndex = 0
            '
            'btnPrevious
            '
            Me.btnPrevious.Name = "btnPrevious"
            Me.btnPrevious.Size = New System.Drawing.Size(75, 23)
            Me.btnPrevious.TabIndex = 0
            Me.btnPrevious.Text = "< Previous"
            Me.btnPrevious.UseMnemonic = False
            Me.btnPrevious.UseVisualStyleBackColor = True
            '
            'btnNext
            '
            Me.btnNext.Name = "btnNext"
            Me.btnNext.Size = New System.Drawing.Size(75, 23)
            Me.btnNext.TabIndex = 1
            Me.btnNext.Text = "Next >"
            Me.btnNext.UseMnemonic = False
            Me.btnNext.UseVisualStyleBackColor = True
            '
            'btnAdd
            '
            Me.btnAdd.Name = "btnAdd"
            Me.btnAdd.Size = New System.Drawing.Size(75, 23)
            Me.btnAdd.TabIndex = 2
            Me.btnAdd.Text = "Add"
            Me.btnAdd.UseVisualStyleBackColor = True
            '
            'btnEdit
            '
            Me.btnEdit.Name = "btnEdit"
            Me.btnEdit.Size = New System.Drawing.Size(75, 23)
            Me.btnEdit.TabIndex = 3
            Me.btnEdit.Text = "Edit"
            Me.btnEdit.UseVisualStyleBackColor = True
            '
            'btnDelete
            '
            Me.btnDelete.Name = "btnDelete"
            Me.btnDelete.Size = New System.Drawing.Size(75, 23)
            Me.btnDelete.TabIndex = 4
            Me.btnDelete.Text = "Delete"
            Me.btnDelete.UseVisualStyleBackColor = True
            '
            'NavigatorUserControl
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.flpButtons)
            Me.Name = "NavigatorUserControl"
            Me.Size = New System.Drawing.Size(800, 29)
            Me.flpButtons.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents flpButtons As System.Windows.Forms.FlowLayoutPanel
        Public WithEvents btnPrevious As System.Windows.Forms.Button
        Public WithEvents btnNext As System.Windows.Forms.Button
        Public WithEvents btnAdd As System.Windows.Forms.Button
        Public WithEvents btnEdit As System.Windows.Forms.Button
        Public WithEvents btnDelete As System.Windows.Forms.Button
    End Class

End Namespace
