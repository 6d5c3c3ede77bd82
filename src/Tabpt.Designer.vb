<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class Tabpt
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
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.InsBlk = New System.Windows.Forms.ToolStripButton()
        Me.LinPt = New System.Windows.Forms.ToolStripButton()
        Me.DelBlks = New System.Windows.Forms.ToolStripButton()
        Me.DelLines = New System.Windows.Forms.ToolStripButton()
        Me.gss = New System.Windows.Forms.DataGridView()
        Me.Punto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.X = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Y = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Z = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Clave = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Handle_Renamed = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.gss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsBlk, Me.LinPt, Me.DelBlks, Me.DelLines})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(640, 25)
        Me.ToolStrip1.TabIndex = 0
        '
        'InsBlk
        '
        Me.InsBlk.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.InsBlk.Name = "InsBlk"
        Me.InsBlk.Text = "Símbolos"
        Me.InsBlk.ToolTipText = "Insertar símbolo en puntos"
        '
        'LinPt
        '
        Me.LinPt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LinPt.Name = "LinPt"
        Me.LinPt.Text = "Líneas"
        Me.LinPt.ToolTipText = "Unir puntos con líneas"
        '
        'DelBlks
        '
        Me.DelBlks.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.DelBlks.Name = "DelBlks"
        Me.DelBlks.Text = "Borrar símbolos"
        Me.DelBlks.ToolTipText = "Borrar los últimos símbolos insertados"
        '
        'DelLines
        '
        Me.DelLines.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.DelLines.Name = "DelLines"
        Me.DelLines.Text = "Borrar líneas"
        Me.DelLines.ToolTipText = "Borrar las últimas líneas dibujadas"
        '
        'gss
        '
        Me.gss.AllowUserToAddRows = False
        Me.gss.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Punto, Me.X, Me.Y, Me.Z, Me.Clave, Me.Descripcion, Me.Handle_Renamed})
        Me.gss.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gss.Location = New System.Drawing.Point(0, 25)
        Me.gss.MultiSelect = True
        Me.gss.Name = "gss"
        Me.gss.RowHeadersWidth = 60
        Me.gss.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gss.Size = New System.Drawing.Size(640, 320)
        Me.gss.TabIndex = 1
        '
        'Punto
        '
        Me.Punto.HeaderText = "Punto"
        Me.Punto.Name = "Punto"
        '
        'X
        '
        Me.X.HeaderText = "X"
        Me.X.Name = "X"
        '
        'Y
        '
        Me.Y.HeaderText = "Y"
        Me.Y.Name = "Y"
        '
        'Z
        '
        Me.Z.HeaderText = "Z"
        Me.Z.Name = "Z"
        '
        'Clave
        '
        Me.Clave.HeaderText = "Clave"
        Me.Clave.Name = "Clave"
        '
        'Descripcion
        '
        Me.Descripcion.HeaderText = "Descripción"
        Me.Descripcion.Name = "Descripcion"
        '
        'Handle_Renamed
        '
        Me.Handle_Renamed.HeaderText = "Handle"
        Me.Handle_Renamed.Name = "Handle"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 345)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(640, 15)
        Me.ProgressBar1.TabIndex = 2
        '
        'Tabpt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 360)
        Me.Controls.Add(Me.gss)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "Tabpt"
        Me.ShowInTaskbar = False
        Me.Text = "Editor de puntos"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.gss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Public WithEvents InsBlk As System.Windows.Forms.ToolStripButton
    Public WithEvents LinPt As System.Windows.Forms.ToolStripButton
    Public WithEvents DelBlks As System.Windows.Forms.ToolStripButton
    Public WithEvents DelLines As System.Windows.Forms.ToolStripButton
    Public WithEvents gss As System.Windows.Forms.DataGridView
    Public WithEvents Punto As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents X As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents Y As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents Z As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents Clave As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents Descripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents Handle_Renamed As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
End Class
