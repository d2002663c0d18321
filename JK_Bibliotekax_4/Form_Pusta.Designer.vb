<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Pusta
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
        Me.SS_Gorny = New System.Windows.Forms.StatusStrip()
        Me.TSL_Opcje = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SS_Dolny = New System.Windows.Forms.StatusStrip()
        Me.TSL_Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me._Form_Opcje = New System.Windows.Forms.Panel()
        Me.B_Zapisz = New System.Windows.Forms.Button()
        Me.B_Anuluj = New System.Windows.Forms.Button()
        Me.SS_Gorny.SuspendLayout()
        Me.SS_Dolny.SuspendLayout()
        Me._Form_Opcje.SuspendLayout()
        Me.SuspendLayout()
        '
        'SS_Gorny
        '
        Me.SS_Gorny.Dock = System.Windows.Forms.DockStyle.Top
        Me.SS_Gorny.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSL_Opcje})
        Me.SS_Gorny.Name = "SS_Gorny"
        Me.SS_Gorny.TabIndex = 0
        '
        'TSL_Opcje
        '
        Me.TSL_Opcje.IsLink = True
        Me.TSL_Opcje.Name = "TSL_Opcje"
        Me.TSL_Opcje.Text = "Opcje"
        '
        'SS_Dolny
        '
        Me.SS_Dolny.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSL_Status})
        Me.SS_Dolny.Name = "SS_Dolny"
        Me.SS_Dolny.TabIndex = 1
        '
        'TSL_Status
        '
        Me.TSL_Status.Name = "TSL_Status"
        Me.TSL_Status.Text = "Status"
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.AutoScroll = True
        Me._Form_Opcje.BackColor = System.Drawing.SystemColors.Control
        Me._Form_Opcje.Controls.Add(Me.B_Zapisz)
        Me._Form_Opcje.Controls.Add(Me.B_Anuluj)
        Me._Form_Opcje.Name = "_Form_Opcje"
        Me._Form_Opcje.Size = New System.Drawing.Size(520, 250)
        Me._Form_Opcje.TabIndex = 2
        Me._Form_Opcje.Visible = False
        '
        'B_Zapisz
        '
        Me.B_Zapisz.Location = New System.Drawing.Point(3, 3)
        Me.B_Zapisz.Name = "B_Zapisz"
        Me.B_Zapisz.Size = New System.Drawing.Size(100, 23)
        Me.B_Zapisz.TabIndex = 0
        Me.B_Zapisz.Text = "Zapisz"
        '
        'B_Anuluj
        '
        Me.B_Anuluj.Location = New System.Drawing.Point(109, 3)
        Me.B_Anuluj.Name = "B_Anuluj"
        Me.B_Anuluj.Size = New System.Drawing.Size(100, 23)
        Me.B_Anuluj.TabIndex = 1
        Me.B_Anuluj.Text = "Anuluj"
        '
        'Form_Pusta
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 300)
        Me.Controls.Add(Me._Form_Opcje)
        Me.Controls.Add(Me.SS_Dolny)
        Me.Controls.Add(Me.SS_Gorny)
        Me.Name = "Form_Pusta"
        Me.SS_Gorny.ResumeLayout(False)
        Me.SS_Gorny.PerformLayout()
        Me.SS_Dolny.ResumeLayout(False)
        Me.SS_Dolny.PerformLayout()
        Me._Form_Opcje.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents SS_Gorny As System.Windows.Forms.StatusStrip
    Public WithEvents TSL_Opcje As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents SS_Dolny As System.Windows.Forms.StatusStrip
    Public WithEvents TSL_Status As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents _Form_Opcje As System.Windows.Forms.Panel
    Public WithEvents B_Zapisz As System.Windows.Forms.Button
    Public WithEvents B_Anuluj As System.Windows.Forms.Button
End Class
