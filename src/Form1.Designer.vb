<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cmbo1 = New System.Windows.Forms.ComboBox()
        Me.Menu1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.X2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X5ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToClipboadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbo1
        '
        Me.cmbo1.FormattingEnabled = True
        Me.cmbo1.Items.AddRange(New Object() {"2", "3", "4", "5"})
        Me.cmbo1.Location = New System.Drawing.Point(1, -1)
        Me.cmbo1.Name = "cmbo1"
        Me.cmbo1.Size = New System.Drawing.Size(40, 23)
        Me.cmbo1.TabIndex = 0
        Me.cmbo1.Visible = False
        '
        'Menu1
        '
        Me.Menu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.X2ToolStripMenuItem, Me.X3ToolStripMenuItem, Me.X4ToolStripMenuItem, Me.X5ToolStripMenuItem, Me.CopyToClipboadToolStripMenuItem, Me.SaveAsToolStripMenuItem})
        Me.Menu1.Name = "Menu1"
        Me.Menu1.Size = New System.Drawing.Size(168, 136)
        '
        'X2ToolStripMenuItem
        '
        Me.X2ToolStripMenuItem.Name = "X2ToolStripMenuItem"
        Me.X2ToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.X2ToolStripMenuItem.Text = "x 2"
        '
        'X3ToolStripMenuItem
        '
        Me.X3ToolStripMenuItem.Name = "X3ToolStripMenuItem"
        Me.X3ToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.X3ToolStripMenuItem.Text = "x 3"
        '
        'X4ToolStripMenuItem
        '
        Me.X4ToolStripMenuItem.Name = "X4ToolStripMenuItem"
        Me.X4ToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.X4ToolStripMenuItem.Text = "x 4"
        '
        'X5ToolStripMenuItem
        '
        Me.X5ToolStripMenuItem.Name = "X5ToolStripMenuItem"
        Me.X5ToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.X5ToolStripMenuItem.Text = "x 5"
        '
        'CopyToClipboadToolStripMenuItem
        '
        Me.CopyToClipboadToolStripMenuItem.Name = "CopyToClipboadToolStripMenuItem"
        Me.CopyToClipboadToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.CopyToClipboadToolStripMenuItem.Text = "Copy to Clipboad"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save As..."
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(311, 285)
        Me.Controls.Add(Me.cmbo1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "DALREVO Magnifier"
        Me.TopMost = True
        Me.Menu1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Timer1 As Timer
    Friend WithEvents cmbo1 As ComboBox
    Friend WithEvents Menu1 As ContextMenuStrip
    Friend WithEvents X2ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents X3ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents X4ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents X5ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyToClipboadToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As ToolStripMenuItem
End Class
