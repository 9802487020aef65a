<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RF_LicenzaForm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RF_LicenzaForm))
        Me.VistoCheckBox = New System.Windows.Forms.CheckBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuperiorePanel = New System.Windows.Forms.Panel
        Me.ReleaseLabel = New System.Windows.Forms.Label
        Me.ClienteLabel = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.InferiorePanel = New System.Windows.Forms.Panel
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.SuperiorePanel.SuspendLayout()
        Me.InferiorePanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'VistoCheckBox
        '
        Me.VistoCheckBox.AutoSize = True
        Me.VistoCheckBox.Location = New System.Drawing.Point(12, 8)
        Me.VistoCheckBox.Name = "VistoCheckBox"
        Me.VistoCheckBox.Size = New System.Drawing.Size(211, 17)
        Me.VistoCheckBox.TabIndex = 3
        Me.VistoCheckBox.Text = "Non visualizzare più questo messaggio."
        Me.VistoCheckBox.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(342, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 23)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Continua..."
        Me.Button1.UseVisualStyleBackColor = True
        '
        'SuperiorePanel
        '
        Me.SuperiorePanel.BackColor = System.Drawing.Color.White
        Me.SuperiorePanel.Controls.Add(Me.ReleaseLabel)
        Me.SuperiorePanel.Controls.Add(Me.ClienteLabel)
        Me.SuperiorePanel.Controls.Add(Me.Label3)
        Me.SuperiorePanel.Controls.Add(Me.Label2)
        Me.SuperiorePanel.Location = New System.Drawing.Point(0, 1)
        Me.SuperiorePanel.Name = "SuperiorePanel"
        Me.SuperiorePanel.Size = New System.Drawing.Size(454, 23)
        Me.SuperiorePanel.TabIndex = 5
        '
        'ReleaseLabel
        '
        Me.ReleaseLabel.AutoSize = True
        Me.ReleaseLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReleaseLabel.Location = New System.Drawing.Point(349, 5)
        Me.ReleaseLabel.Name = "ReleaseLabel"
        Me.ReleaseLabel.Size = New System.Drawing.Size(19, 13)
        Me.ReleaseLabel.TabIndex = 3
        Me.ReleaseLabel.Tag = "True"
        Me.ReleaseLabel.Text = "..."
        '
        'ClienteLabel
        '
        Me.ClienteLabel.AutoSize = True
        Me.ClienteLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ClienteLabel.Location = New System.Drawing.Point(150, 5)
        Me.ClienteLabel.Name = "ClienteLabel"
        Me.ClienteLabel.Size = New System.Drawing.Size(19, 13)
        Me.ClienteLabel.TabIndex = 2
        Me.ClienteLabel.Tag = "True"
        Me.ClienteLabel.Text = "..."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(302, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Check:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(67, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Codice cliente:"
        '
        'InferiorePanel
        '
        Me.InferiorePanel.BackColor = System.Drawing.Color.White
        Me.InferiorePanel.Controls.Add(Me.VistoCheckBox)
        Me.InferiorePanel.Controls.Add(Me.Button1)
        Me.InferiorePanel.Location = New System.Drawing.Point(0, 227)
        Me.InferiorePanel.Name = "InferiorePanel"
        Me.InferiorePanel.Size = New System.Drawing.Size(454, 30)
        Me.InferiorePanel.TabIndex = 6
        '
        'ListView1
        '
        Me.ListView1.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.ListView1.Alignment = System.Windows.Forms.ListViewAlignment.SnapToGrid
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView1.HotTracking = True
        Me.ListView1.HoverSelection = True
        Me.ListView1.Location = New System.Drawing.Point(99, 27)
        Me.ListView1.Margin = New System.Windows.Forms.Padding(0)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(352, 100)
        Me.ListView1.SmallImageList = Me.ImageList1
        Me.ListView1.TabIndex = 7
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = ""
        Me.ColumnHeader1.Width = 28
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = ""
        Me.ColumnHeader2.Width = 300
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "certificato.png")
        Me.ImageList1.Images.SetKeyName(1, "sea.ico")
        Me.ImageList1.Images.SetKeyName(2, "logo2.ico")
        Me.ImageList1.Images.SetKeyName(3, "preloader.gif")
        Me.ImageList1.Images.SetKeyName(4, "Calendar-16.png")
        Me.ImageList1.Images.SetKeyName(5, "Get-Info-icon.png")
        Me.ImageList1.Images.SetKeyName(6, "gnome-monitor.png")
        Me.ImageList1.Images.SetKeyName(7, "cancella.png")
        Me.ImageList1.Images.SetKeyName(8, "download.png")
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(0, 27)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(96, 100)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BackColor = System.Drawing.Color.Azure
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RichTextBox1.Location = New System.Drawing.Point(0, 127)
        Me.RichTextBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(451, 97)
        Me.RichTextBox1.TabIndex = 8
        Me.RichTextBox1.Text = ""
        '
        'RF_LicenzaForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(454, 256)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.InferiorePanel)
        Me.Controls.Add(Me.SuperiorePanel)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.ListView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "RF_LicenzaForm"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "..."
        Me.SuperiorePanel.ResumeLayout(False)
        Me.SuperiorePanel.PerformLayout()
        Me.InferiorePanel.ResumeLayout(False)
        Me.InferiorePanel.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents VistoCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents SuperiorePanel As System.Windows.Forms.Panel
    Friend WithEvents ReleaseLabel As System.Windows.Forms.Label
    Friend WithEvents ClienteLabel As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents InferiorePanel As System.Windows.Forms.Panel
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
End Class
