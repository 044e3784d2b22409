<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BestScore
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
        Me.lsvTable = New System.Windows.Forms.ListView
        Me.cNo = New System.Windows.Forms.ColumnHeader
        Me.cLines = New System.Windows.Forms.ColumnHeader
        Me.cName = New System.Windows.Forms.ColumnHeader
        Me.cTime = New System.Windows.Forms.ColumnHeader
        Me.btnClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lsvTable
        '
        Me.lsvTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lsvTable.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.cNo, Me.cLines, Me.cName, Me.cTime})
        Me.lsvTable.Location = New System.Drawing.Point(12, 12)
        Me.lsvTable.Name = "lsvTable"
        Me.lsvTable.Size = New System.Drawing.Size(401, 229)
        Me.lsvTable.TabIndex = 0
        Me.lsvTable.UseCompatibleStateImageBehavior = False
        Me.lsvTable.View = System.Windows.Forms.View.Details
        '
        'cNo
        '
        Me.cNo.Text = "#"
        Me.cNo.Width = 40
        '
        'cLines
        '
        Me.cLines.Text = "Riadky"
        Me.cLines.Width = 70
        '
        'cName
        '
        Me.cName.Text = "Meno"
        Me.cName.Width = 180
        '
        'cTime
        '
        Me.cTime.Text = "Dátum"
        Me.cTime.Width = 100
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnClose.Location = New System.Drawing.Point(313, 254)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 23)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Zavrieť"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'BestScore
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(425, 289)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lsvTable)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BestScore"
        Me.ShowInTaskbar = False
        Me.Text = "Najlepšie skóre"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lsvTable As System.Windows.Forms.ListView
    Friend WithEvents cLines As System.Windows.Forms.ColumnHeader
    Friend WithEvents cName As System.Windows.Forms.ColumnHeader
    Friend WithEvents cTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents cNo As System.Windows.Forms.ColumnHeader
End Class
