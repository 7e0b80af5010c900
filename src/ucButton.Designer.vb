<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucButton
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglch.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pic = New System.Windows.Forms.PictureBox()
        Me.ContextMenuStripOptions = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ResetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ValueToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ValToolStripMenuItem = New System.Windows.Forms.ToolStripTextBox()
        Me.MinimumToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MinToolStripMenuItem = New System.Windows.Forms.ToolStripTextBox()
        Me.MaximumToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MaxToolStripMenuItem = New System.Windows.Forms.ToolStripTextBox()
        Me.TimerBlink = New System.Windows.Forms.Timer(Me.components)
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStripOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'pic
        '
        Me.pic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pic.Location = New System.Drawing.Point(0, 0)
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(104, 38)
        Me.pic.TabIndex = 0
        Me.pic.TabStop = False
        '
        'ContextMenuStripOptions
        '
        Me.ContextMenuStripOptions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ResetToolStripMenuItem, Me.ValueToolStripMenuItem, Me.MinimumToolStripMenuItem, Me.MaximumToolStripMenuItem})
        Me.ContextMenuStripOptions.Name = "ContextMenuStrip1"
        Me.ContextMenuStripOptions.Size = New System.Drawing.Size(119, 92)
        '
        'ResetToolStripMenuItem
        '
        Me.ResetToolStripMenuItem.Name = "ResetToolStripMenuItem"
        Me.ResetToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.ResetToolStripMenuItem.Text = "Reset"
        '
        'ValueToolStripMenuItem
        '
        Me.ValueToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ValToolStripMenuItem})
        Me.ValueToolStripMenuItem.Name = "ValueToolStripMenuItem"
        Me.ValueToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.ValueToolStripMenuItem.Text = "Value"
        '
        'ValToolStripMenuItem
        '
        Me.ValToolStripMenuItem.Name = "ValToolStripMenuItem"
        Me.ValToolStripMenuItem.Size = New System.Drawing.Size(152, 21)
        Me.ValToolStripMenuItem.Text = "This"
        '
        'MinimumToolStripMenuItem
        '
        Me.MinimumToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MinToolStripMenuItem})
        Me.MinimumToolStripMenuItem.Name = "MinimumToolStripMenuItem"
        Me.MinimumToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.MinimumToolStripMenuItem.Text = "Minimum"
        '
        'MinToolStripMenuItem
        '
        Me.MinToolStripMenuItem.Name = "MinToolStripMenuItem"
        Me.MinToolStripMenuItem.Size = New System.Drawing.Size(152, 21)
        Me.MinToolStripMenuItem.Text = "Min"
        '
        'MaximumToolStripMenuItem
        '
        Me.MaximumToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MaxToolStripMenuItem})
        Me.MaximumToolStripMenuItem.Name = "MaximumToolStripMenuItem"
        Me.MaximumToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.MaximumToolStripMenuItem.Text = "Maximum"
        '
        'MaxToolStripMenuItem
        '
        Me.MaxToolStripMenuItem.Name = "MaxToolStripMenuItem"
        Me.MaxToolStripMenuItem.Size = New System.Drawing.Size(152, 21)
        Me.MaxToolStripMenuItem.Text = "Max"
        '
        'ucButton
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pic)
        Me.Name = "ucButton"
        Me.Size = New System.Drawing.Size(104, 38)
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStripOptions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pic As System.Windows.Forms.PictureBox
    Friend WithEvents TimerBlink As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStripOptions As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ResetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ValueToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ValToolStripMenuItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents MaximumToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MaxToolStripMenuItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents MinimumToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MinToolStripMenuItem As System.Windows.Forms.ToolStripTextBox
End Class
