<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form6
    Inherits JK_Bibliotekax_4.Form_Pusta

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
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form6))
        Me.DGV_DOK = New System.Windows.Forms.DataGridView()
        Me.DGV_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Kod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Nazwa1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button_OK = New System.Windows.Forms.Button()
        CType(Me.DGV_DOK, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(176, 176)
        '
        'DGV_DOK
        '
        Me.DGV_DOK.AllowUserToAddRows = False
        Me.DGV_DOK.AllowUserToDeleteRows = False
        Me.DGV_DOK.AllowUserToResizeColumns = False
        Me.DGV_DOK.AllowUserToResizeRows = False
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.LightYellow
        Me.DGV_DOK.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        Me.DGV_DOK.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_DOK.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.DGV_DOK.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DGV_DOK.BackgroundColor = System.Drawing.Color.White
        Me.DGV_DOK.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.LightBlue
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_DOK.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DGV_DOK.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_DOK.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_ID, Me.DGV_Kod, Me.DGV_Nazwa1})
        Me.DGV_DOK.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV_DOK.Location = New System.Drawing.Point(12, 39)
        Me.DGV_DOK.MultiSelect = False
        Me.DGV_DOK.Name = "DGV_DOK"
        Me.DGV_DOK.ReadOnly = True
        Me.DGV_DOK.RowHeadersVisible = False
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.Color.Black
        Me.DGV_DOK.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.DGV_DOK.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_DOK.Size = New System.Drawing.Size(813, 304)
        Me.DGV_DOK.TabIndex = 21
        '
        'DGV_ID
        '
        Me.DGV_ID.DataPropertyName = "Knt_KntID"
        Me.DGV_ID.HeaderText = "DGV_ID"
        Me.DGV_ID.Name = "DGV_ID"
        Me.DGV_ID.ReadOnly = True
        Me.DGV_ID.Visible = False
        Me.DGV_ID.Width = 53
        '
        'DGV_Kod
        '
        Me.DGV_Kod.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Kod.DataPropertyName = "Knt_Kod"
        Me.DGV_Kod.HeaderText = "Kontrahent"
        Me.DGV_Kod.Name = "DGV_Kod"
        Me.DGV_Kod.ReadOnly = True
        Me.DGV_Kod.Width = 84
        '
        'DGV_Nazwa1
        '
        Me.DGV_Nazwa1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DGV_Nazwa1.DataPropertyName = "Knt_Nazwa1"
        Me.DGV_Nazwa1.HeaderText = "Nazwa"
        Me.DGV_Nazwa1.Name = "DGV_Nazwa1"
        Me.DGV_Nazwa1.ReadOnly = True
        '
        'Button_OK
        '
        Me.Button_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_OK.BackgroundImage = CType(resources.GetObject("Button_OK.BackgroundImage"), System.Drawing.Image)
        Me.Button_OK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_OK.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_OK.Image = CType(resources.GetObject("Button_OK.Image"), System.Drawing.Image)
        Me.Button_OK.Location = New System.Drawing.Point(650, 354)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(175, 42)
        Me.Button_OK.TabIndex = 22
        Me.Button_OK.Text = "Wybierz Kontrahenta"
        Me.Button_OK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'Form6
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(837, 408)
        Me.Controls.Add(Me.DGV_DOK)
        Me.Controls.Add(Me.Button_OK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(843, 414)
        Me.Name = "Form6"
        Me.Text = "Lista dokumentów ZD"
        Me.Controls.SetChildIndex(Me.Button_OK, 0)
        Me.Controls.SetChildIndex(Me.DGV_DOK, 0)
        CType(Me.DGV_DOK, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DGV_DOK As DataGridView
    Friend WithEvents Button_OK As Button
    Friend WithEvents DGV_ID As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Kod As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Nazwa1 As DataGridViewTextBoxColumn
End Class
