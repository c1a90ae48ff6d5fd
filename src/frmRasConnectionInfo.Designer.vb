<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRasConnectionInfo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtVBCode = New System.Windows.Forms.TextBox
        Me.txtCSCode = New System.Windows.Forms.TextBox
        Me.btnLoadReport = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtVBCode
        '
        Me.txtVBCode.Location = New System.Drawing.Point(6, 75)
        Me.txtVBCode.Multiline = True
        Me.txtVBCode.Name = "txtVBCode"
        Me.txtVBCode.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtVBCode.Size = New System.Drawing.Size(481, 468)
        Me.txtVBCode.TabIndex = 0
        '
        'txtCSCode
        '
        Me.txtCSCode.Location = New System.Drawing.Point(503, 75)
        Me.txtCSCode.Multiline = True
        Me.txtCSCode.Name = "txtCSCode"
        Me.txtCSCode.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtCSCode.Size = New System.Drawing.Size(481, 468)
        Me.txtCSCode.TabIndex = 1
        '
        'btnLoadReport
        '
        Me.btnLoadReport.Location = New System.Drawing.Point(12, 16)
        Me.btnLoadReport.Name = "btnLoadReport"
        Me.btnLoadReport.Size = New System.Drawing.Size(152, 23)
        Me.btnLoadReport.TabIndex = 2
        Me.btnLoadReport.Text = "Load Report to Scan"
        Me.btnLoadReport.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Palatino Linotype", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 22)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "VB Code:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Palatino Linotype", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(509, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 22)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "C# Code:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(170, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(366, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Select the report you want to scan. Copy the VB or C# code to your project. "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(170, 23)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(316, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Edit the code where needed (such as passwords or file locations)."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(170, 39)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(180, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Run the project and view the results."
        '
        'frmRasConnectionInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(989, 553)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnLoadReport)
        Me.Controls.Add(Me.txtCSCode)
        Me.Controls.Add(Me.txtVBCode)
        Me.Name = "frmRasConnectionInfo"
        Me.Text = "Create RAS Connection Info Code"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtVBCode As System.Windows.Forms.TextBox
    Friend WithEvents txtCSCode As System.Windows.Forms.TextBox
    Friend WithEvents btnLoadReport As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label

End Class
