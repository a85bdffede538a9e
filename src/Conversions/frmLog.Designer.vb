Namespace Conversions

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class frmLog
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
            Me.dgvLog = New System.Windows.Forms.DataGridView()
            CType(Me.dgvLog, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'dgvLog
            '
            Me.dgvLog.AllowUserToAddRows = False
            Me.dgvLog.AllowUserToDeleteRows = False
            Me.dgvLog.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
            Me.dgvLog.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
            Me.dgvLog.Dock = System.Windows.Forms.DockStyle.Fill
            Me.dgvLog.Location = New System.Drawing.Point(0, 0)
            Me.dgvLog.Name = "dgvLog"
            Me.dgvLog.ReadOnly = True
            Me.dgvLog.Size = New System.Drawing.Size(884, 461)
            Me.dgvLog.TabIndex = 0
            '
            'frmLog
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(884, 461)
            Me.Controls.Add(Me.dgvLog)
            Me.Name = "frmLog"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Conversion log"
            CType(Me.dgvLog, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents dgvLog As System.Windows.Forms.DataGridView

    End Class

End Namespace
