Partial Class frmSLmain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSLmain))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lblCatID = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtCatName = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtCatNum = New System.Windows.Forms.TextBox()
        Me.btnCatSave = New System.Windows.Forms.Button()
        Me.cboMnfrCat = New System.Windows.Forms.ComboBox()
        Me.grpMnfrItems = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.lblBrandAssign = New System.Windows.Forms.Label()
        Me.btnBrandAssign = New System.Windows.Forms.Button()
        Me.txtBrandAssign = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.btnNewBrand = New System.Windows.Forms.Button()
        Me.txtNewBrand = New System.Windows.Forms.TextBox()
        Me.btnMnfrSimilar = New System.Windows.Forms.Button()
        Me.dgMnfrItems = New System.Windows.Forms.DataGridView()
        Me.grpMnfrBrand = New System.Windows.Forms.GroupBox()
        Me.dgBrands = New System.Windows.Forms.DataGridView()
        Me.grpMnfr = New System.Windows.Forms.GroupBox()
        Me.dgMnfrs = New System.Windows.Forms.DataGridView()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.grpItems = New System.Windows.Forms.GroupBox()
        Me.cboBrand = New System.Windows.Forms.ComboBox()
        Me.cboMnfr = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtLP = New System.Windows.Forms.TextBox()
        Me.txtNC = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtU1Oz = New System.Windows.Forms.TextBox()
        Me.txtPSize = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtSBU = New System.Windows.Forms.TextBox()
        Me.txtSSU = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.chkU4SS = New System.Windows.Forms.CheckBox()
        Me.chkU3SS = New System.Windows.Forms.CheckBox()
        Me.chkU2SS = New System.Windows.Forms.CheckBox()
        Me.chkU1SS = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtU4QM = New System.Windows.Forms.TextBox()
        Me.txtU3QM = New System.Windows.Forms.TextBox()
        Me.txtU2QM = New System.Windows.Forms.TextBox()
        Me.txtU1QM = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtU4UM = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtU3UM = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtU2UM = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtU1UM = New System.Windows.Forms.TextBox()
        Me.lblClassOID = New System.Windows.Forms.Label()
        Me.txtClsName = New System.Windows.Forms.TextBox()
        Me.txtClsNum = New System.Windows.Forms.TextBox()
        Me.dgItems = New System.Windows.Forms.DataGridView()
        Me.grpClasses = New System.Windows.Forms.GroupBox()
        Me.dgClasses = New System.Windows.Forms.DataGridView()
        Me.grpCategories = New System.Windows.Forms.GroupBox()
        Me.dgCats = New System.Windows.Forms.DataGridView()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnSelectAll = New System.Windows.Forms.Button()
        Me.btnClearAll = New System.Windows.Forms.Button()
        Me.chkExcludeZeros = New System.Windows.Forms.CheckBox()
        Me.cboNegQty = New System.Windows.Forms.ComboBox()
        Me.cboBatchType = New System.Windows.Forms.ComboBox()
        Me.cboSnap = New System.Windows.Forms.ComboBox()
        Me.clbSnap = New System.Windows.Forms.CheckedListBox()
        Me.btnCreateSnaps = New System.Windows.Forms.Button()
        Me.dgSnap = New System.Windows.Forms.DataGridView()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.dgImport = New System.Windows.Forms.DataGridView()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.btnCreateItems = New System.Windows.Forms.Button()
        Me.btnCreateItem = New System.Windows.Forms.Button()
        Me.cboClass = New System.Windows.Forms.ComboBox()
        Me.cboCategory = New System.Windows.Forms.ComboBox()
        Me.dgNewItems = New System.Windows.Forms.DataGridView()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.cboExcelFiles = New System.Windows.Forms.ComboBox()
        Me.btnCreateQOHBatch = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtImportPath = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtDatabaseName = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.txtDBServerName = New System.Windows.Forms.TextBox()
        Me.btnRefreshLog = New System.Windows.Forms.Button()
        Me.btnClearLog = New System.Windows.Forms.Button()
        Me.rtbLog = New System.Windows.Forms.RichTextBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.btnUpdateNCLP = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.grpMnfrItems.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.dgMnfrItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpMnfrBrand.SuspendLayout()
        CType(Me.dgBrands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpMnfr.SuspendLayout()
        CType(Me.dgMnfrs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.grpItems.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpClasses.SuspendLayout()
        CType(Me.dgClasses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCategories.SuspendLayout()
        CType(Me.dgCats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        CType(Me.dgSnap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        CType(Me.dgImport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox8.SuspendLayout()
        CType(Me.dgNewItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 9)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1260, 696)
        Me.TabControl1.TabIndex = 24
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.GroupBox3)
        Me.TabPage4.Controls.Add(Me.grpMnfrItems)
        Me.TabPage4.Controls.Add(Me.grpMnfrBrand)
        Me.TabPage4.Controls.Add(Me.grpMnfr)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(1252, 670)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Manufacturers"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lblCatID)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.txtCatName)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.txtCatNum)
        Me.GroupBox3.Controls.Add(Me.btnCatSave)
        Me.GroupBox3.Controls.Add(Me.cboMnfrCat)
        Me.GroupBox3.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(350, 119)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Categories"
        '
        'lblCatID
        '
        Me.lblCatID.AutoSize = True
        Me.lblCatID.Location = New System.Drawing.Point(6, 95)
        Me.lblCatID.Name = "lblCatID"
        Me.lblCatID.Size = New System.Drawing.Size(69, 13)
        Me.lblCatID.TabIndex = 9
        Me.lblCatID.Text = "Category ID: "
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(78, 46)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(35, 13)
        Me.Label16.TabIndex = 8
        Me.Label16.Text = "Name"
        '
        'txtCatName
        '
        Me.txtCatName.Location = New System.Drawing.Point(81, 64)
        Me.txtCatName.Name = "txtCatName"
        Me.txtCatName.Size = New System.Drawing.Size(263, 20)
        Me.txtCatName.TabIndex = 7
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 46)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(44, 13)
        Me.Label15.TabIndex = 6
        Me.Label15.Text = "Number"
        '
        'txtCatNum
        '
        Me.txtCatNum.Location = New System.Drawing.Point(9, 64)
        Me.txtCatNum.Name = "txtCatNum"
        Me.txtCatNum.Size = New System.Drawing.Size(66, 20)
        Me.txtCatNum.TabIndex = 5
        '
        'btnCatSave
        '
        Me.btnCatSave.Location = New System.Drawing.Point(269, 90)
        Me.btnCatSave.Name = "btnCatSave"
        Me.btnCatSave.Size = New System.Drawing.Size(75, 23)
        Me.btnCatSave.TabIndex = 4
        Me.btnCatSave.Text = "Update"
        Me.btnCatSave.UseVisualStyleBackColor = True
        '
        'cboMnfrCat
        '
        Me.cboMnfrCat.FormattingEnabled = True
        Me.cboMnfrCat.Location = New System.Drawing.Point(9, 22)
        Me.cboMnfrCat.Name = "cboMnfrCat"
        Me.cboMnfrCat.Size = New System.Drawing.Size(335, 21)
        Me.cboMnfrCat.TabIndex = 3
        '
        'grpMnfrItems
        '
        Me.grpMnfrItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpMnfrItems.Controls.Add(Me.GroupBox5)
        Me.grpMnfrItems.Controls.Add(Me.GroupBox4)
        Me.grpMnfrItems.Controls.Add(Me.btnMnfrSimilar)
        Me.grpMnfrItems.Controls.Add(Me.dgMnfrItems)
        Me.grpMnfrItems.Location = New System.Drawing.Point(657, 19)
        Me.grpMnfrItems.Name = "grpMnfrItems"
        Me.grpMnfrItems.Size = New System.Drawing.Size(586, 636)
        Me.grpMnfrItems.TabIndex = 5
        Me.grpMnfrItems.TabStop = False
        Me.grpMnfrItems.Text = "Items in Brand"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.lblBrandAssign)
        Me.GroupBox5.Controls.Add(Me.btnBrandAssign)
        Me.GroupBox5.Controls.Add(Me.txtBrandAssign)
        Me.GroupBox5.Location = New System.Drawing.Point(324, 61)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(256, 86)
        Me.GroupBox5.TabIndex = 7
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Assign Items"
        '
        'lblBrandAssign
        '
        Me.lblBrandAssign.AutoSize = True
        Me.lblBrandAssign.Location = New System.Drawing.Point(15, 55)
        Me.lblBrandAssign.Name = "lblBrandAssign"
        Me.lblBrandAssign.Size = New System.Drawing.Size(52, 13)
        Me.lblBrandAssign.TabIndex = 12
        Me.lblBrandAssign.Text = "Item OID:"
        '
        'btnBrandAssign
        '
        Me.btnBrandAssign.Location = New System.Drawing.Point(175, 50)
        Me.btnBrandAssign.Name = "btnBrandAssign"
        Me.btnBrandAssign.Size = New System.Drawing.Size(75, 23)
        Me.btnBrandAssign.TabIndex = 11
        Me.btnBrandAssign.Text = "Assign"
        Me.btnBrandAssign.UseVisualStyleBackColor = True
        '
        'txtBrandAssign
        '
        Me.txtBrandAssign.Location = New System.Drawing.Point(18, 24)
        Me.txtBrandAssign.Name = "txtBrandAssign"
        Me.txtBrandAssign.Size = New System.Drawing.Size(232, 20)
        Me.txtBrandAssign.TabIndex = 10
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.btnNewBrand)
        Me.GroupBox4.Controls.Add(Me.txtNewBrand)
        Me.GroupBox4.Location = New System.Drawing.Point(22, 61)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(296, 86)
        Me.GroupBox4.TabIndex = 6
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "New Brand"
        '
        'btnNewBrand
        '
        Me.btnNewBrand.Location = New System.Drawing.Point(206, 50)
        Me.btnNewBrand.Name = "btnNewBrand"
        Me.btnNewBrand.Size = New System.Drawing.Size(75, 23)
        Me.btnNewBrand.TabIndex = 9
        Me.btnNewBrand.Text = "Create"
        Me.btnNewBrand.UseVisualStyleBackColor = True
        '
        'txtNewBrand
        '
        Me.txtNewBrand.Location = New System.Drawing.Point(18, 24)
        Me.txtNewBrand.Name = "txtNewBrand"
        Me.txtNewBrand.Size = New System.Drawing.Size(263, 20)
        Me.txtNewBrand.TabIndex = 8
        '
        'btnMnfrSimilar
        '
        Me.btnMnfrSimilar.Location = New System.Drawing.Point(22, 32)
        Me.btnMnfrSimilar.Name = "btnMnfrSimilar"
        Me.btnMnfrSimilar.Size = New System.Drawing.Size(75, 23)
        Me.btnMnfrSimilar.TabIndex = 5
        Me.btnMnfrSimilar.Text = "Similar Items"
        Me.btnMnfrSimilar.UseVisualStyleBackColor = True
        '
        'dgMnfrItems
        '
        Me.dgMnfrItems.AllowUserToAddRows = False
        Me.dgMnfrItems.AllowUserToDeleteRows = False
        Me.dgMnfrItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgMnfrItems.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgMnfrItems.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgMnfrItems.Location = New System.Drawing.Point(6, 153)
        Me.dgMnfrItems.Name = "dgMnfrItems"
        Me.dgMnfrItems.ReadOnly = True
        Me.dgMnfrItems.Size = New System.Drawing.Size(574, 477)
        Me.dgMnfrItems.TabIndex = 4
        '
        'grpMnfrBrand
        '
        Me.grpMnfrBrand.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grpMnfrBrand.Controls.Add(Me.dgBrands)
        Me.grpMnfrBrand.Location = New System.Drawing.Point(359, 19)
        Me.grpMnfrBrand.Name = "grpMnfrBrand"
        Me.grpMnfrBrand.Size = New System.Drawing.Size(292, 636)
        Me.grpMnfrBrand.TabIndex = 4
        Me.grpMnfrBrand.TabStop = False
        Me.grpMnfrBrand.Text = "Brands"
        '
        'dgBrands
        '
        Me.dgBrands.AllowUserToAddRows = False
        Me.dgBrands.AllowUserToDeleteRows = False
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Black
        Me.dgBrands.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.dgBrands.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgBrands.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgBrands.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgBrands.Location = New System.Drawing.Point(6, 19)
        Me.dgBrands.Name = "dgBrands"
        Me.dgBrands.ReadOnly = True
        Me.dgBrands.Size = New System.Drawing.Size(280, 611)
        Me.dgBrands.TabIndex = 2
        '
        'grpMnfr
        '
        Me.grpMnfr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grpMnfr.Controls.Add(Me.dgMnfrs)
        Me.grpMnfr.Location = New System.Drawing.Point(3, 141)
        Me.grpMnfr.Name = "grpMnfr"
        Me.grpMnfr.Size = New System.Drawing.Size(350, 514)
        Me.grpMnfr.TabIndex = 3
        Me.grpMnfr.TabStop = False
        Me.grpMnfr.Text = "Manufacturers"
        '
        'dgMnfrs
        '
        Me.dgMnfrs.AllowUserToAddRows = False
        Me.dgMnfrs.AllowUserToDeleteRows = False
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.dgMnfrs.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle5
        Me.dgMnfrs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgMnfrs.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgMnfrs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgMnfrs.Location = New System.Drawing.Point(9, 19)
        Me.dgMnfrs.Name = "dgMnfrs"
        Me.dgMnfrs.ReadOnly = True
        Me.dgMnfrs.Size = New System.Drawing.Size(335, 489)
        Me.dgMnfrs.TabIndex = 2
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.grpItems)
        Me.TabPage3.Controls.Add(Me.grpClasses)
        Me.TabPage3.Controls.Add(Me.grpCategories)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(1252, 670)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Categories"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'grpItems
        '
        Me.grpItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpItems.Controls.Add(Me.cboBrand)
        Me.grpItems.Controls.Add(Me.cboMnfr)
        Me.grpItems.Controls.Add(Me.Label14)
        Me.grpItems.Controls.Add(Me.GroupBox2)
        Me.grpItems.Controls.Add(Me.GroupBox1)
        Me.grpItems.Controls.Add(Me.txtSBU)
        Me.grpItems.Controls.Add(Me.txtSSU)
        Me.grpItems.Controls.Add(Me.Label11)
        Me.grpItems.Controls.Add(Me.Label10)
        Me.grpItems.Controls.Add(Me.chkU4SS)
        Me.grpItems.Controls.Add(Me.chkU3SS)
        Me.grpItems.Controls.Add(Me.chkU2SS)
        Me.grpItems.Controls.Add(Me.chkU1SS)
        Me.grpItems.Controls.Add(Me.Label7)
        Me.grpItems.Controls.Add(Me.Label6)
        Me.grpItems.Controls.Add(Me.Label5)
        Me.grpItems.Controls.Add(Me.txtU4QM)
        Me.grpItems.Controls.Add(Me.txtU3QM)
        Me.grpItems.Controls.Add(Me.txtU2QM)
        Me.grpItems.Controls.Add(Me.txtU1QM)
        Me.grpItems.Controls.Add(Me.Label4)
        Me.grpItems.Controls.Add(Me.txtU4UM)
        Me.grpItems.Controls.Add(Me.Label3)
        Me.grpItems.Controls.Add(Me.txtU3UM)
        Me.grpItems.Controls.Add(Me.Label2)
        Me.grpItems.Controls.Add(Me.txtU2UM)
        Me.grpItems.Controls.Add(Me.Label1)
        Me.grpItems.Controls.Add(Me.txtU1UM)
        Me.grpItems.Controls.Add(Me.lblClassOID)
        Me.grpItems.Controls.Add(Me.txtClsName)
        Me.grpItems.Controls.Add(Me.txtClsNum)
        Me.grpItems.Controls.Add(Me.dgItems)
        Me.grpItems.Location = New System.Drawing.Point(563, 19)
        Me.grpItems.Name = "grpItems"
        Me.grpItems.Size = New System.Drawing.Size(680, 636)
        Me.grpItems.TabIndex = 4
        Me.grpItems.TabStop = False
        Me.grpItems.Text = "Items in Class : "
        '
        'cboBrand
        '
        Me.cboBrand.FormattingEnabled = True
        Me.cboBrand.Location = New System.Drawing.Point(17, 98)
        Me.cboBrand.Name = "cboBrand"
        Me.cboBrand.Size = New System.Drawing.Size(181, 21)
        Me.cboBrand.TabIndex = 44
        '
        'cboMnfr
        '
        Me.cboMnfr.FormattingEnabled = True
        Me.cboMnfr.Location = New System.Drawing.Point(17, 71)
        Me.cboMnfr.Name = "cboMnfr"
        Me.cboMnfr.Size = New System.Drawing.Size(181, 21)
        Me.cboMnfr.TabIndex = 43
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(14, 22)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(29, 13)
        Me.Label14.TabIndex = 42
        Me.Label14.Text = "Num"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtLP)
        Me.GroupBox2.Controls.Add(Me.txtNC)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Location = New System.Drawing.Point(19, 341)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(179, 76)
        Me.GroupBox2.TabIndex = 41
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Standard Cost and Price"
        '
        'txtLP
        '
        Me.txtLP.Location = New System.Drawing.Point(82, 45)
        Me.txtLP.Name = "txtLP"
        Me.txtLP.Size = New System.Drawing.Size(42, 20)
        Me.txtLP.TabIndex = 44
        '
        'txtNC
        '
        Me.txtNC.Location = New System.Drawing.Point(82, 19)
        Me.txtNC.Name = "txtNC"
        Me.txtNC.Size = New System.Drawing.Size(42, 20)
        Me.txtNC.TabIndex = 43
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(7, 48)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(50, 13)
        Me.Label12.TabIndex = 42
        Me.Label12.Text = "List Price"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(7, 22)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(48, 13)
        Me.Label13.TabIndex = 41
        Me.Label13.Text = "Net Cost"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtU1Oz)
        Me.GroupBox1.Controls.Add(Me.txtPSize)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Location = New System.Drawing.Point(19, 431)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(179, 84)
        Me.GroupBox1.TabIndex = 36
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Unit 1 (Retail Size)"
        '
        'txtU1Oz
        '
        Me.txtU1Oz.Location = New System.Drawing.Point(79, 48)
        Me.txtU1Oz.Name = "txtU1Oz"
        Me.txtU1Oz.Size = New System.Drawing.Size(42, 20)
        Me.txtU1Oz.TabIndex = 29
        '
        'txtPSize
        '
        Me.txtPSize.Location = New System.Drawing.Point(79, 22)
        Me.txtPSize.Name = "txtPSize"
        Me.txtPSize.Size = New System.Drawing.Size(42, 20)
        Me.txtPSize.TabIndex = 22
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(15, 25)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(36, 13)
        Me.Label8.TabIndex = 28
        Me.Label8.Text = "Sticks"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(15, 51)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(44, 13)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "Ounces"
        '
        'txtSBU
        '
        Me.txtSBU.Location = New System.Drawing.Point(96, 315)
        Me.txtSBU.Name = "txtSBU"
        Me.txtSBU.Size = New System.Drawing.Size(42, 20)
        Me.txtSBU.TabIndex = 35
        '
        'txtSSU
        '
        Me.txtSSU.Location = New System.Drawing.Point(96, 289)
        Me.txtSSU.Name = "txtSSU"
        Me.txtSSU.Size = New System.Drawing.Size(42, 20)
        Me.txtSSU.TabIndex = 34
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(21, 318)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(61, 13)
        Me.Label11.TabIndex = 33
        Me.Label11.Text = "Buying Unit"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(21, 292)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(60, 13)
        Me.Label10.TabIndex = 32
        Me.Label10.Text = "Selling Unit"
        '
        'chkU4SS
        '
        Me.chkU4SS.AutoSize = True
        Me.chkU4SS.Location = New System.Drawing.Point(154, 267)
        Me.chkU4SS.Name = "chkU4SS"
        Me.chkU4SS.Size = New System.Drawing.Size(15, 14)
        Me.chkU4SS.TabIndex = 27
        Me.chkU4SS.UseVisualStyleBackColor = True
        '
        'chkU3SS
        '
        Me.chkU3SS.AutoSize = True
        Me.chkU3SS.Location = New System.Drawing.Point(154, 241)
        Me.chkU3SS.Name = "chkU3SS"
        Me.chkU3SS.Size = New System.Drawing.Size(15, 14)
        Me.chkU3SS.TabIndex = 26
        Me.chkU3SS.UseVisualStyleBackColor = True
        '
        'chkU2SS
        '
        Me.chkU2SS.AutoSize = True
        Me.chkU2SS.Location = New System.Drawing.Point(154, 213)
        Me.chkU2SS.Name = "chkU2SS"
        Me.chkU2SS.Size = New System.Drawing.Size(15, 14)
        Me.chkU2SS.TabIndex = 25
        Me.chkU2SS.UseVisualStyleBackColor = True
        '
        'chkU1SS
        '
        Me.chkU1SS.AutoSize = True
        Me.chkU1SS.Location = New System.Drawing.Point(154, 187)
        Me.chkU1SS.Name = "chkU1SS"
        Me.chkU1SS.Size = New System.Drawing.Size(15, 14)
        Me.chkU1SS.TabIndex = 24
        Me.chkU1SS.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(141, 169)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(44, 13)
        Me.Label7.TabIndex = 23
        Me.Label7.Text = "Sellable"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(104, 169)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(24, 13)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "QM"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(58, 169)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(24, 13)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "UM"
        '
        'txtU4QM
        '
        Me.txtU4QM.Location = New System.Drawing.Point(96, 263)
        Me.txtU4QM.Name = "txtU4QM"
        Me.txtU4QM.Size = New System.Drawing.Size(42, 20)
        Me.txtU4QM.TabIndex = 19
        '
        'txtU3QM
        '
        Me.txtU3QM.Location = New System.Drawing.Point(96, 237)
        Me.txtU3QM.Name = "txtU3QM"
        Me.txtU3QM.Size = New System.Drawing.Size(42, 20)
        Me.txtU3QM.TabIndex = 18
        '
        'txtU2QM
        '
        Me.txtU2QM.Location = New System.Drawing.Point(96, 211)
        Me.txtU2QM.Name = "txtU2QM"
        Me.txtU2QM.Size = New System.Drawing.Size(42, 20)
        Me.txtU2QM.TabIndex = 17
        '
        'txtU1QM
        '
        Me.txtU1QM.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtU1QM.Enabled = False
        Me.txtU1QM.Location = New System.Drawing.Point(96, 185)
        Me.txtU1QM.Name = "txtU1QM"
        Me.txtU1QM.Size = New System.Drawing.Size(42, 20)
        Me.txtU1QM.TabIndex = 16
        Me.txtU1QM.Text = "1"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(21, 266)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(21, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "U4"
        '
        'txtU4UM
        '
        Me.txtU4UM.Location = New System.Drawing.Point(48, 263)
        Me.txtU4UM.Name = "txtU4UM"
        Me.txtU4UM.Size = New System.Drawing.Size(42, 20)
        Me.txtU4UM.TabIndex = 14
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(21, 240)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(21, 13)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "U3"
        '
        'txtU3UM
        '
        Me.txtU3UM.Location = New System.Drawing.Point(48, 237)
        Me.txtU3UM.Name = "txtU3UM"
        Me.txtU3UM.Size = New System.Drawing.Size(42, 20)
        Me.txtU3UM.TabIndex = 12
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(21, 214)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "U2"
        '
        'txtU2UM
        '
        Me.txtU2UM.Location = New System.Drawing.Point(48, 211)
        Me.txtU2UM.Name = "txtU2UM"
        Me.txtU2UM.Size = New System.Drawing.Size(42, 20)
        Me.txtU2UM.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 188)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(21, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "U1"
        '
        'txtU1UM
        '
        Me.txtU1UM.Location = New System.Drawing.Point(48, 185)
        Me.txtU1UM.Name = "txtU1UM"
        Me.txtU1UM.Size = New System.Drawing.Size(42, 20)
        Me.txtU1UM.TabIndex = 8
        '
        'lblClassOID
        '
        Me.lblClassOID.Location = New System.Drawing.Point(131, 19)
        Me.lblClassOID.Name = "lblClassOID"
        Me.lblClassOID.Size = New System.Drawing.Size(65, 20)
        Me.lblClassOID.TabIndex = 7
        Me.lblClassOID.Text = "ID: "
        Me.lblClassOID.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtClsName
        '
        Me.txtClsName.Location = New System.Drawing.Point(17, 45)
        Me.txtClsName.Name = "txtClsName"
        Me.txtClsName.Size = New System.Drawing.Size(181, 20)
        Me.txtClsName.TabIndex = 6
        '
        'txtClsNum
        '
        Me.txtClsNum.Location = New System.Drawing.Point(48, 19)
        Me.txtClsNum.Name = "txtClsNum"
        Me.txtClsNum.Size = New System.Drawing.Size(73, 20)
        Me.txtClsNum.TabIndex = 5
        '
        'dgItems
        '
        Me.dgItems.AllowUserToAddRows = False
        Me.dgItems.AllowUserToDeleteRows = False
        Me.dgItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgItems.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgItems.Location = New System.Drawing.Point(215, 19)
        Me.dgItems.Name = "dgItems"
        Me.dgItems.ReadOnly = True
        Me.dgItems.Size = New System.Drawing.Size(459, 611)
        Me.dgItems.TabIndex = 3
        '
        'grpClasses
        '
        Me.grpClasses.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grpClasses.Controls.Add(Me.dgClasses)
        Me.grpClasses.Location = New System.Drawing.Point(265, 19)
        Me.grpClasses.Name = "grpClasses"
        Me.grpClasses.Size = New System.Drawing.Size(292, 636)
        Me.grpClasses.TabIndex = 3
        Me.grpClasses.TabStop = False
        Me.grpClasses.Text = "Classes"
        '
        'dgClasses
        '
        Me.dgClasses.AllowUserToAddRows = False
        Me.dgClasses.AllowUserToDeleteRows = False
        Me.dgClasses.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgClasses.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgClasses.Location = New System.Drawing.Point(6, 19)
        Me.dgClasses.Name = "dgClasses"
        Me.dgClasses.ReadOnly = True
        Me.dgClasses.Size = New System.Drawing.Size(280, 611)
        Me.dgClasses.TabIndex = 2
        '
        'grpCategories
        '
        Me.grpCategories.Controls.Add(Me.dgCats)
        Me.grpCategories.Location = New System.Drawing.Point(3, 19)
        Me.grpCategories.Name = "grpCategories"
        Me.grpCategories.Size = New System.Drawing.Size(257, 636)
        Me.grpCategories.TabIndex = 2
        Me.grpCategories.TabStop = False
        Me.grpCategories.Text = "Categories"
        '
        'dgCats
        '
        Me.dgCats.AllowUserToAddRows = False
        Me.dgCats.AllowUserToDeleteRows = False
        Me.dgCats.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dgCats.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgCats.Location = New System.Drawing.Point(9, 19)
        Me.dgCats.Name = "dgCats"
        Me.dgCats.ReadOnly = True
        Me.dgCats.Size = New System.Drawing.Size(240, 611)
        Me.dgCats.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnSelectAll)
        Me.TabPage1.Controls.Add(Me.btnClearAll)
        Me.TabPage1.Controls.Add(Me.chkExcludeZeros)
        Me.TabPage1.Controls.Add(Me.cboNegQty)
        Me.TabPage1.Controls.Add(Me.cboBatchType)
        Me.TabPage1.Controls.Add(Me.cboSnap)
        Me.TabPage1.Controls.Add(Me.clbSnap)
        Me.TabPage1.Controls.Add(Me.btnCreateSnaps)
        Me.TabPage1.Controls.Add(Me.dgSnap)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1252, 670)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Snapshot"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Location = New System.Drawing.Point(143, 473)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(75, 23)
        Me.btnSelectAll.TabIndex = 32
        Me.btnSelectAll.Text = "Select All"
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'btnClearAll
        '
        Me.btnClearAll.Location = New System.Drawing.Point(13, 473)
        Me.btnClearAll.Name = "btnClearAll"
        Me.btnClearAll.Size = New System.Drawing.Size(75, 23)
        Me.btnClearAll.TabIndex = 31
        Me.btnClearAll.Text = "Clear All"
        Me.btnClearAll.UseVisualStyleBackColor = True
        '
        'chkExcludeZeros
        '
        Me.chkExcludeZeros.AutoSize = True
        Me.chkExcludeZeros.Location = New System.Drawing.Point(736, 17)
        Me.chkExcludeZeros.Name = "chkExcludeZeros"
        Me.chkExcludeZeros.Size = New System.Drawing.Size(94, 17)
        Me.chkExcludeZeros.TabIndex = 30
        Me.chkExcludeZeros.Text = "Exclude Zeros"
        Me.chkExcludeZeros.UseVisualStyleBackColor = True
        '
        'cboNegQty
        '
        Me.cboNegQty.FormattingEnabled = True
        Me.cboNegQty.Location = New System.Drawing.Point(579, 15)
        Me.cboNegQty.Name = "cboNegQty"
        Me.cboNegQty.Size = New System.Drawing.Size(139, 21)
        Me.cboNegQty.TabIndex = 29
        '
        'cboBatchType
        '
        Me.cboBatchType.FormattingEnabled = True
        Me.cboBatchType.Location = New System.Drawing.Point(296, 15)
        Me.cboBatchType.Name = "cboBatchType"
        Me.cboBatchType.Size = New System.Drawing.Size(277, 21)
        Me.cboBatchType.TabIndex = 28
        '
        'cboSnap
        '
        Me.cboSnap.FormattingEnabled = True
        Me.cboSnap.Location = New System.Drawing.Point(13, 15)
        Me.cboSnap.Name = "cboSnap"
        Me.cboSnap.Size = New System.Drawing.Size(277, 21)
        Me.cboSnap.TabIndex = 27
        '
        'clbSnap
        '
        Me.clbSnap.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.clbSnap.FormattingEnabled = True
        Me.clbSnap.Location = New System.Drawing.Point(13, 42)
        Me.clbSnap.Name = "clbSnap"
        Me.clbSnap.Size = New System.Drawing.Size(205, 409)
        Me.clbSnap.TabIndex = 26
        '
        'btnCreateSnaps
        '
        Me.btnCreateSnaps.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateSnaps.Location = New System.Drawing.Point(973, 13)
        Me.btnCreateSnaps.Name = "btnCreateSnaps"
        Me.btnCreateSnaps.Size = New System.Drawing.Size(146, 23)
        Me.btnCreateSnaps.TabIndex = 25
        Me.btnCreateSnaps.Text = "Create Inv Batches"
        Me.btnCreateSnaps.UseVisualStyleBackColor = True
        '
        'dgSnap
        '
        Me.dgSnap.AllowUserToAddRows = False
        Me.dgSnap.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgSnap.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgSnap.Location = New System.Drawing.Point(224, 42)
        Me.dgSnap.Name = "dgSnap"
        Me.dgSnap.Size = New System.Drawing.Size(895, 454)
        Me.dgSnap.TabIndex = 24
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.btnUpdateNCLP)
        Me.TabPage5.Controls.Add(Me.GroupBox9)
        Me.TabPage5.Controls.Add(Me.GroupBox8)
        Me.TabPage5.Controls.Add(Me.GroupBox6)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(1252, 670)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Import QOH"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'GroupBox9
        '
        Me.GroupBox9.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox9.Controls.Add(Me.dgImport)
        Me.GroupBox9.Location = New System.Drawing.Point(13, 99)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(1230, 287)
        Me.GroupBox9.TabIndex = 5
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Update Existing Items"
        '
        'dgImport
        '
        Me.dgImport.AllowUserToAddRows = False
        Me.dgImport.AllowUserToDeleteRows = False
        Me.dgImport.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgImport.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgImport.Location = New System.Drawing.Point(9, 19)
        Me.dgImport.Name = "dgImport"
        Me.dgImport.ReadOnly = True
        Me.dgImport.Size = New System.Drawing.Size(1215, 262)
        Me.dgImport.TabIndex = 0
        '
        'GroupBox8
        '
        Me.GroupBox8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox8.Controls.Add(Me.btnCreateItems)
        Me.GroupBox8.Controls.Add(Me.btnCreateItem)
        Me.GroupBox8.Controls.Add(Me.cboClass)
        Me.GroupBox8.Controls.Add(Me.cboCategory)
        Me.GroupBox8.Controls.Add(Me.dgNewItems)
        Me.GroupBox8.Location = New System.Drawing.Point(13, 392)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(1230, 269)
        Me.GroupBox8.TabIndex = 4
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Create New Items"
        '
        'btnCreateItems
        '
        Me.btnCreateItems.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateItems.Location = New System.Drawing.Point(1149, 19)
        Me.btnCreateItems.Name = "btnCreateItems"
        Me.btnCreateItems.Size = New System.Drawing.Size(75, 23)
        Me.btnCreateItems.TabIndex = 9
        Me.btnCreateItems.Text = "Create Items"
        Me.btnCreateItems.UseVisualStyleBackColor = True
        '
        'btnCreateItem
        '
        Me.btnCreateItem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateItem.Location = New System.Drawing.Point(597, 19)
        Me.btnCreateItem.Name = "btnCreateItem"
        Me.btnCreateItem.Size = New System.Drawing.Size(75, 23)
        Me.btnCreateItem.TabIndex = 8
        Me.btnCreateItem.Text = "Create Item"
        Me.btnCreateItem.UseVisualStyleBackColor = True
        '
        'cboClass
        '
        Me.cboClass.FormattingEnabled = True
        Me.cboClass.Location = New System.Drawing.Point(295, 19)
        Me.cboClass.Name = "cboClass"
        Me.cboClass.Size = New System.Drawing.Size(283, 21)
        Me.cboClass.TabIndex = 5
        '
        'cboCategory
        '
        Me.cboCategory.FormattingEnabled = True
        Me.cboCategory.Location = New System.Drawing.Point(6, 19)
        Me.cboCategory.Name = "cboCategory"
        Me.cboCategory.Size = New System.Drawing.Size(283, 21)
        Me.cboCategory.TabIndex = 4
        '
        'dgNewItems
        '
        Me.dgNewItems.AllowUserToAddRows = False
        Me.dgNewItems.AllowUserToDeleteRows = False
        Me.dgNewItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgNewItems.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgNewItems.Location = New System.Drawing.Point(6, 48)
        Me.dgNewItems.Name = "dgNewItems"
        Me.dgNewItems.Size = New System.Drawing.Size(1218, 210)
        Me.dgNewItems.TabIndex = 3
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.cboExcelFiles)
        Me.GroupBox6.Controls.Add(Me.btnCreateQOHBatch)
        Me.GroupBox6.Controls.Add(Me.Label18)
        Me.GroupBox6.Controls.Add(Me.btnImport)
        Me.GroupBox6.Controls.Add(Me.Label17)
        Me.GroupBox6.Controls.Add(Me.txtImportPath)
        Me.GroupBox6.Location = New System.Drawing.Point(13, 12)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(482, 81)
        Me.GroupBox6.TabIndex = 2
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Import to Grid"
        '
        'cboExcelFiles
        '
        Me.cboExcelFiles.FormattingEnabled = True
        Me.cboExcelFiles.Location = New System.Drawing.Point(73, 49)
        Me.cboExcelFiles.Name = "cboExcelFiles"
        Me.cboExcelFiles.Size = New System.Drawing.Size(156, 21)
        Me.cboExcelFiles.TabIndex = 21
        '
        'btnCreateQOHBatch
        '
        Me.btnCreateQOHBatch.Location = New System.Drawing.Point(388, 45)
        Me.btnCreateQOHBatch.Name = "btnCreateQOHBatch"
        Me.btnCreateQOHBatch.Size = New System.Drawing.Size(75, 23)
        Me.btnCreateQOHBatch.TabIndex = 18
        Me.btnCreateQOHBatch.Text = "Create Batch"
        Me.btnCreateQOHBatch.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 54)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(23, 13)
        Me.Label18.TabIndex = 3
        Me.Label18.Text = "File"
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(307, 45)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(75, 23)
        Me.btnImport.TabIndex = 1
        Me.btnImport.Text = "Load"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 22)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(29, 13)
        Me.Label17.TabIndex = 1
        Me.Label17.Text = "Path"
        '
        'txtImportPath
        '
        Me.txtImportPath.BackColor = System.Drawing.Color.Silver
        Me.txtImportPath.Enabled = False
        Me.txtImportPath.Location = New System.Drawing.Point(73, 19)
        Me.txtImportPath.Name = "txtImportPath"
        Me.txtImportPath.Size = New System.Drawing.Size(390, 20)
        Me.txtImportPath.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox7)
        Me.TabPage2.Controls.Add(Me.btnRefreshLog)
        Me.TabPage2.Controls.Add(Me.btnClearLog)
        Me.TabPage2.Controls.Add(Me.rtbLog)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1252, 670)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Log"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.btnSave)
        Me.GroupBox7.Controls.Add(Me.Label26)
        Me.GroupBox7.Controls.Add(Me.txtDatabaseName)
        Me.GroupBox7.Controls.Add(Me.Label27)
        Me.GroupBox7.Controls.Add(Me.txtDBServerName)
        Me.GroupBox7.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(255, 480)
        Me.GroupBox7.TabIndex = 5
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Settings"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(174, 128)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 11
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(13, 74)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(84, 13)
        Me.Label26.TabIndex = 9
        Me.Label26.Text = "Database Name"
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.Location = New System.Drawing.Point(16, 90)
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.Size = New System.Drawing.Size(233, 20)
        Me.txtDatabaseName.TabIndex = 8
        Me.txtDatabaseName.Text = "Ellavex"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(13, 29)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(118, 13)
        Me.Label27.TabIndex = 7
        Me.Label27.Text = "Database Server Name"
        '
        'txtDBServerName
        '
        Me.txtDBServerName.Location = New System.Drawing.Point(16, 45)
        Me.txtDBServerName.Name = "txtDBServerName"
        Me.txtDBServerName.Size = New System.Drawing.Size(233, 20)
        Me.txtDBServerName.TabIndex = 6
        Me.txtDBServerName.Text = "[Server]\SQLExpress"
        '
        'btnRefreshLog
        '
        Me.btnRefreshLog.Location = New System.Drawing.Point(1168, 20)
        Me.btnRefreshLog.Name = "btnRefreshLog"
        Me.btnRefreshLog.Size = New System.Drawing.Size(75, 23)
        Me.btnRefreshLog.TabIndex = 2
        Me.btnRefreshLog.Text = "Refresh Log"
        Me.btnRefreshLog.UseVisualStyleBackColor = True
        '
        'btnClearLog
        '
        Me.btnClearLog.Location = New System.Drawing.Point(267, 20)
        Me.btnClearLog.Name = "btnClearLog"
        Me.btnClearLog.Size = New System.Drawing.Size(75, 23)
        Me.btnClearLog.TabIndex = 1
        Me.btnClearLog.Text = "Clear Log"
        Me.btnClearLog.UseVisualStyleBackColor = True
        '
        'rtbLog
        '
        Me.rtbLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbLog.Location = New System.Drawing.Point(267, 49)
        Me.rtbLog.Name = "rtbLog"
        Me.rtbLog.Size = New System.Drawing.Size(976, 437)
        Me.rtbLog.TabIndex = 0
        Me.rtbLog.Text = ""
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(1116, 720)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 25
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'btnUpdateNCLP
        '
        Me.btnUpdateNCLP.Location = New System.Drawing.Point(516, 57)
        Me.btnUpdateNCLP.Name = "btnUpdateNCLP"
        Me.btnUpdateNCLP.Size = New System.Drawing.Size(96, 23)
        Me.btnUpdateNCLP.TabIndex = 6
        Me.btnUpdateNCLP.Text = "Update NC/LP"
        Me.btnUpdateNCLP.UseVisualStyleBackColor = True
        '
        'frmSLmain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1284, 761)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSLmain"
        Me.Text = "SupplyLogic Inventory"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.grpMnfrItems.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.dgMnfrItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpMnfrBrand.ResumeLayout(False)
        CType(Me.dgBrands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpMnfr.ResumeLayout(False)
        CType(Me.dgMnfrs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.grpItems.ResumeLayout(False)
        Me.grpItems.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.dgItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpClasses.ResumeLayout(False)
        CType(Me.dgClasses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCategories.ResumeLayout(False)
        CType(Me.dgCats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.dgSnap, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        CType(Me.dgImport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox8.ResumeLayout(False)
        CType(Me.dgNewItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
