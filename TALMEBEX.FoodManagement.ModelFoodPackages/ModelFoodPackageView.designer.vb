<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ModelFoodPackageView
    Inherits TALMEBEX.Infrastructure.Layout.BaseClass_Form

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
        Me.extBase = New TALMEBEX.Infrastructure.Control.WICExtender()
        Me.hlpHelp = New System.Windows.Forms.HelpProvider()
        Me.bsFoods = New System.Windows.Forms.BindingSource(Me.components)
        Me.cboPackage = New TALMEBEX.Infrastructure.Control.WICComboBox()
        Me.grpHeader = New System.Windows.Forms.GroupBox()
        Me.grpFood = New System.Windows.Forms.GroupBox()
        Me.dgvFoods = New System.Windows.Forms.DataGridView()
        Me.colCategory = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFoodItem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMonths = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStartFI = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colQty2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colQty1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblFilter = New System.Windows.Forms.Label()
        Me.lblPackage = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblEffective = New System.Windows.Forms.Label()
        Me.lblEnd = New System.Windows.Forms.Label()
        Me.lblFull = New System.Windows.Forms.Label()
        Me.lblPart2 = New System.Windows.Forms.Label()
        Me.lblPart1 = New System.Windows.Forms.Label()
        Me.lblSortOrder = New System.Windows.Forms.Label()
        Me.lblFormulaFull = New System.Windows.Forms.Label()
        Me.lblFormulaPart2 = New System.Windows.Forms.Label()
        Me.lblFormulaPart1 = New System.Windows.Forms.Label()
        Me.lblCategory = New System.Windows.Forms.Label()
        Me.lblFoodItem = New System.Windows.Forms.Label()
        Me.lblMonths = New System.Windows.Forms.Label()
        Me.lblStartFI = New System.Windows.Forms.Label()
        Me.lblQty = New System.Windows.Forms.Label()
        Me.lblQty2 = New System.Windows.Forms.Label()
        Me.lblQty1 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtFull = New System.Windows.Forms.TextBox()
        Me.txtPart2 = New System.Windows.Forms.TextBox()
        Me.txtPart1 = New System.Windows.Forms.TextBox()
        Me.txtSortOrder = New System.Windows.Forms.TextBox()
        Me.txtFormulaFull = New System.Windows.Forms.TextBox()
        Me.txtFormulaPart2 = New System.Windows.Forms.TextBox()
        Me.txtFormulaPart1 = New System.Windows.Forms.TextBox()
        Me.txtStartFI = New System.Windows.Forms.TextBox()
        Me.txtQty = New System.Windows.Forms.TextBox()
        Me.txtQty2 = New System.Windows.Forms.TextBox()
        Me.txtQty1 = New System.Windows.Forms.TextBox()
        Me.dtpEffective = New System.Windows.Forms.DateTimePicker()
        Me.dtpEnd = New System.Windows.Forms.DateTimePicker()
        Me.cboFilter = New System.Windows.Forms.ComboBox()
        Me.cboCategory = New System.Windows.Forms.ComboBox()
        Me.cboFoodItem = New System.Windows.Forms.ComboBox()
        Me.cboMonths = New System.Windows.Forms.ComboBox()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnVerify = New System.Windows.Forms.Button()
        Me.btnVerifyAll = New System.Windows.Forms.Button()
        Me.btnAddLine = New System.Windows.Forms.Button()
        Me.btnRemoveLine = New System.Windows.Forms.Button()
        CType(Me.bsFoods, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvFoods, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpHeader.SuspendLayout()
        Me.grpFood.SuspendLayout()
        Me.SuspendLayout()
        Me.extBase.SetRequired(Me.lblmodifiedDate, False)
        Me.extBase.SetRequired(Me.lblModifiedUser, False)
        Me.extBase.SetCanBeNegative(Me.txtFocus, False)
        Me.extBase.SetIntegerLength(Me.txtFocus, CType(0, Byte))
        Me.extBase.SetValueType(Me.txtFocus, TALMEBEX.Infrastructure.Control.AcceptedType.NONE)
        Me.lblFilter.AutoSize = True
        Me.lblFilter.Location = New System.Drawing.Point(6, 43)
        Me.lblFilter.Name = "lblFilter"
        Me.lblFilter.Text = "Show"
        Me.lblPackage.AutoSize = True
        Me.lblPackage.Location = New System.Drawing.Point(145, 43)
        Me.lblPackage.Name = "lblPackage"
        Me.lblPackage.Text = "Package"
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(8, 23)
        Me.lblName.Name = "lblName"
        Me.lblName.Text = "Name"
        Me.lblEffective.AutoSize = True
        Me.lblEffective.Location = New System.Drawing.Point(318, 23)
        Me.lblEffective.Name = "lblEffective"
        Me.lblEffective.Text = "Effective Date"
        Me.lblEnd.AutoSize = True
        Me.lblEnd.Location = New System.Drawing.Point(515, 23)
        Me.lblEnd.Name = "lblEnd"
        Me.lblEnd.Text = "End Date"
        Me.lblFull.AutoSize = True
        Me.lblFull.Location = New System.Drawing.Point(8, 51)
        Me.lblFull.Name = "lblFull"
        Me.lblFull.Text = "Full FIs"
        Me.lblPart2.AutoSize = True
        Me.lblPart2.Location = New System.Drawing.Point(135, 51)
        Me.lblPart2.Name = "lblPart2"
        Me.lblPart2.Text = "2/3 FIs"
        Me.lblPart1.AutoSize = True
        Me.lblPart1.Location = New System.Drawing.Point(262, 51)
        Me.lblPart1.Name = "lblPart1"
        Me.lblPart1.Text = "1/3 FIs"
        Me.lblSortOrder.AutoSize = True
        Me.lblSortOrder.Location = New System.Drawing.Point(410, 51)
        Me.lblSortOrder.Name = "lblSortOrder"
        Me.lblSortOrder.Text = "Sort Order"
        Me.lblFormulaFull.AutoSize = True
        Me.lblFormulaFull.Location = New System.Drawing.Point(8, 79)
        Me.lblFormulaFull.Name = "lblFormulaFull"
        Me.lblFormulaFull.Text = "Formula Full"
        Me.lblFormulaPart2.AutoSize = True
        Me.lblFormulaPart2.Location = New System.Drawing.Point(135, 79)
        Me.lblFormulaPart2.Name = "lblFormulaPart2"
        Me.lblFormulaPart2.Text = "Formula 2/3"
        Me.lblFormulaPart1.AutoSize = True
        Me.lblFormulaPart1.Location = New System.Drawing.Point(262, 79)
        Me.lblFormulaPart1.Name = "lblFormulaPart1"
        Me.lblFormulaPart1.Text = "Formula 1/3"
        Me.lblCategory.AutoSize = True
        Me.lblCategory.Location = New System.Drawing.Point(8, 21)
        Me.lblCategory.Name = "lblCategory"
        Me.lblCategory.Text = "Category"
        Me.lblFoodItem.AutoSize = True
        Me.lblFoodItem.Location = New System.Drawing.Point(240, 21)
        Me.lblFoodItem.Name = "lblFoodItem"
        Me.lblFoodItem.Text = "Food Item"
        Me.lblMonths.AutoSize = True
        Me.lblMonths.Location = New System.Drawing.Point(530, 21)
        Me.lblMonths.Name = "lblMonths"
        Me.lblMonths.Text = "Months"
        Me.lblStartFI.AutoSize = True
        Me.lblStartFI.Location = New System.Drawing.Point(8, 51)
        Me.lblStartFI.Name = "lblStartFI"
        Me.lblStartFI.Text = "Start FI"
        Me.lblQty.AutoSize = True
        Me.lblQty.Location = New System.Drawing.Point(125, 51)
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Text = "Qty"
        Me.lblQty2.AutoSize = True
        Me.lblQty2.Location = New System.Drawing.Point(235, 51)
        Me.lblQty2.Name = "lblQty2"
        Me.lblQty2.Text = "2/3 Qty"
        Me.lblQty1.AutoSize = True
        Me.lblQty1.Location = New System.Drawing.Point(360, 51)
        Me.lblQty1.Name = "lblQty1"
        Me.lblQty1.Text = "1/3 Qty"
        Me.cboFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFilter.Items.AddRange(New Object() {"Current", "Expired", "All"})
        Me.cboFilter.Location = New System.Drawing.Point(45, 40)
        Me.cboFilter.Name = "cboFilter"
        Me.cboFilter.Size = New System.Drawing.Size(90, 21)
        Me.cboFilter.TabIndex = 1
        Me.cboPackage.AllowNull = False
        Me.cboPackage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPackage.FormattingEnabled = True
        Me.cboPackage.MyActiveList = Nothing
        Me.cboPackage.MyList = Nothing
        Me.cboPackage.ReadOnly = False
        Me.cboPackage.Type = TALMEBEX.Infrastructure.Control.AcceptedType.NONE
        Me.cboPackage.Location = New System.Drawing.Point(195, 40)
        Me.cboPackage.Name = "cboPackage"
        Me.cboPackage.Size = New System.Drawing.Size(265, 21)
        Me.cboPackage.TabIndex = 2
        Me.btnNew.Text = "&New Package"
        Me.btnNew.Location = New System.Drawing.Point(470, 39)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(90, 23)
        Me.btnNew.TabIndex = 3
        Me.btnVerify.Text = "&Verify"
        Me.btnVerify.Location = New System.Drawing.Point(566, 39)
        Me.btnVerify.Name = "btnVerify"
        Me.btnVerify.Size = New System.Drawing.Size(70, 23)
        Me.btnVerify.TabIndex = 4
        Me.btnVerifyAll.Text = "Verify &All"
        Me.btnVerifyAll.Location = New System.Drawing.Point(642, 39)
        Me.btnVerifyAll.Name = "btnVerifyAll"
        Me.btnVerifyAll.Size = New System.Drawing.Size(80, 23)
        Me.btnVerifyAll.TabIndex = 5
        Me.grpHeader.Controls.Add(Me.lblName)
        Me.grpHeader.Controls.Add(Me.lblEffective)
        Me.grpHeader.Controls.Add(Me.lblEnd)
        Me.grpHeader.Controls.Add(Me.lblFull)
        Me.grpHeader.Controls.Add(Me.lblPart2)
        Me.grpHeader.Controls.Add(Me.lblPart1)
        Me.grpHeader.Controls.Add(Me.lblSortOrder)
        Me.grpHeader.Controls.Add(Me.lblFormulaFull)
        Me.grpHeader.Controls.Add(Me.lblFormulaPart2)
        Me.grpHeader.Controls.Add(Me.lblFormulaPart1)
        Me.grpHeader.Controls.Add(Me.txtName)
        Me.grpHeader.Controls.Add(Me.txtFull)
        Me.grpHeader.Controls.Add(Me.txtPart2)
        Me.grpHeader.Controls.Add(Me.txtPart1)
        Me.grpHeader.Controls.Add(Me.txtSortOrder)
        Me.grpHeader.Controls.Add(Me.txtFormulaFull)
        Me.grpHeader.Controls.Add(Me.txtFormulaPart2)
        Me.grpHeader.Controls.Add(Me.txtFormulaPart1)
        Me.grpHeader.Controls.Add(Me.dtpEffective)
        Me.grpHeader.Controls.Add(Me.dtpEnd)
        Me.grpHeader.Text = "Package"
        Me.grpHeader.Location = New System.Drawing.Point(6, 68)
        Me.grpHeader.Name = "grpHeader"
        Me.grpHeader.Size = New System.Drawing.Size(716, 104)
        Me.grpHeader.TabIndex = 6
        Me.txtName.Location = New System.Drawing.Point(85, 20)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(220, 20)
        Me.txtName.TabIndex = 7
        Me.txtFull.Location = New System.Drawing.Point(85, 48)
        Me.txtFull.Name = "txtFull"
        Me.txtFull.Size = New System.Drawing.Size(40, 20)
        Me.txtFull.TabIndex = 8
        Me.txtPart2.Location = New System.Drawing.Point(212, 48)
        Me.txtPart2.Name = "txtPart2"
        Me.txtPart2.Size = New System.Drawing.Size(40, 20)
        Me.txtPart2.TabIndex = 9
        Me.txtPart1.Location = New System.Drawing.Point(339, 48)
        Me.txtPart1.Name = "txtPart1"
        Me.txtPart1.Size = New System.Drawing.Size(40, 20)
        Me.txtPart1.TabIndex = 10
        Me.txtSortOrder.Location = New System.Drawing.Point(480, 48)
        Me.txtSortOrder.Name = "txtSortOrder"
        Me.txtSortOrder.Size = New System.Drawing.Size(40, 20)
        Me.txtSortOrder.TabIndex = 11
        Me.txtFormulaFull.Location = New System.Drawing.Point(85, 76)
        Me.txtFormulaFull.Name = "txtFormulaFull"
        Me.txtFormulaFull.Size = New System.Drawing.Size(40, 20)
        Me.txtFormulaFull.TabIndex = 12
        Me.txtFormulaPart2.Location = New System.Drawing.Point(212, 76)
        Me.txtFormulaPart2.Name = "txtFormulaPart2"
        Me.txtFormulaPart2.Size = New System.Drawing.Size(40, 20)
        Me.txtFormulaPart2.TabIndex = 13
        Me.txtFormulaPart1.Location = New System.Drawing.Point(339, 76)
        Me.txtFormulaPart1.Name = "txtFormulaPart1"
        Me.txtFormulaPart1.Size = New System.Drawing.Size(40, 20)
        Me.txtFormulaPart1.TabIndex = 14
        Me.dtpEffective.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpEffective.Location = New System.Drawing.Point(400, 20)
        Me.dtpEffective.Name = "dtpEffective"
        Me.dtpEffective.Size = New System.Drawing.Size(100, 20)
        Me.dtpEffective.TabIndex = 15
        Me.dtpEnd.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpEnd.Location = New System.Drawing.Point(570, 20)
        Me.dtpEnd.Name = "dtpEnd"
        Me.dtpEnd.Size = New System.Drawing.Size(100, 20)
        Me.dtpEnd.TabIndex = 16
        Me.dgvFoods.AllowUserToAddRows = False
        Me.dgvFoods.AllowUserToDeleteRows = False
        Me.dgvFoods.AutoGenerateColumns = False
        Me.dgvFoods.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCategory, Me.colFoodItem, Me.colMonths, Me.colStartFI, Me.colQty, Me.colQty2, Me.colQty1})
        Me.dgvFoods.MultiSelect = False
        Me.dgvFoods.ReadOnly = True
        Me.dgvFoods.RowHeadersVisible = False
        Me.dgvFoods.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvFoods.Location = New System.Drawing.Point(6, 178)
        Me.dgvFoods.Name = "dgvFoods"
        Me.dgvFoods.Size = New System.Drawing.Size(716, 170)
        Me.dgvFoods.TabIndex = 17
        Me.colCategory.DataPropertyName = "CategoryNr"
        Me.colCategory.HeaderText = "Cat"
        Me.colCategory.Name = "colCategory"
        Me.colCategory.ReadOnly = True
        Me.colCategory.Width = 40
        Me.colFoodItem.DataPropertyName = "Name"
        Me.colFoodItem.HeaderText = "Food Item"
        Me.colFoodItem.Name = "colFoodItem"
        Me.colFoodItem.ReadOnly = True
        Me.colFoodItem.Width = 250
        Me.colMonths.DataPropertyName = "OddEvenCd"
        Me.colMonths.HeaderText = "Months"
        Me.colMonths.Name = "colMonths"
        Me.colMonths.ReadOnly = True
        Me.colMonths.Width = 80
        Me.colStartFI.DataPropertyName = "StartFINr"
        Me.colStartFI.HeaderText = "Start FI"
        Me.colStartFI.Name = "colStartFI"
        Me.colStartFI.ReadOnly = True
        Me.colStartFI.Width = 60
        Me.colQty.DataPropertyName = "DisplayFullQuantity"
        Me.colQty.HeaderText = "Qty"
        Me.colQty.Name = "colQty"
        Me.colQty.ReadOnly = True
        Me.colQty.Width = 70
        Me.colQty2.DataPropertyName = "DisplayPartial2Quantity"
        Me.colQty2.HeaderText = "2/3 Qty"
        Me.colQty2.Name = "colQty2"
        Me.colQty2.ReadOnly = True
        Me.colQty2.Width = 70
        Me.colQty1.DataPropertyName = "DisplayPartial1Quantity"
        Me.colQty1.HeaderText = "1/3 Qty"
        Me.colQty1.Name = "colQty1"
        Me.colQty1.ReadOnly = True
        Me.colQty1.Width = 70
        Me.btnAddLine.Text = "Add &Line"
        Me.btnAddLine.Location = New System.Drawing.Point(6, 352)
        Me.btnAddLine.Name = "btnAddLine"
        Me.btnAddLine.Size = New System.Drawing.Size(90, 23)
        Me.btnAddLine.TabIndex = 18
        Me.btnRemoveLine.Text = "&Remove Line"
        Me.btnRemoveLine.Location = New System.Drawing.Point(102, 352)
        Me.btnRemoveLine.Name = "btnRemoveLine"
        Me.btnRemoveLine.Size = New System.Drawing.Size(90, 23)
        Me.btnRemoveLine.TabIndex = 19
        Me.grpFood.Controls.Add(Me.lblCategory)
        Me.grpFood.Controls.Add(Me.lblFoodItem)
        Me.grpFood.Controls.Add(Me.lblMonths)
        Me.grpFood.Controls.Add(Me.lblStartFI)
        Me.grpFood.Controls.Add(Me.lblQty)
        Me.grpFood.Controls.Add(Me.lblQty2)
        Me.grpFood.Controls.Add(Me.lblQty1)
        Me.grpFood.Controls.Add(Me.cboCategory)
        Me.grpFood.Controls.Add(Me.cboFoodItem)
        Me.grpFood.Controls.Add(Me.cboMonths)
        Me.grpFood.Controls.Add(Me.txtStartFI)
        Me.grpFood.Controls.Add(Me.txtQty)
        Me.grpFood.Controls.Add(Me.txtQty2)
        Me.grpFood.Controls.Add(Me.txtQty1)
        Me.grpFood.Text = "Food Line"
        Me.grpFood.Location = New System.Drawing.Point(6, 380)
        Me.grpFood.Name = "grpFood"
        Me.grpFood.Size = New System.Drawing.Size(716, 80)
        Me.grpFood.TabIndex = 20
        Me.cboCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCategory.Location = New System.Drawing.Point(70, 18)
        Me.cboCategory.Name = "cboCategory"
        Me.cboCategory.Size = New System.Drawing.Size(160, 21)
        Me.cboCategory.TabIndex = 21
        Me.cboFoodItem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFoodItem.Location = New System.Drawing.Point(310, 18)
        Me.cboFoodItem.Name = "cboFoodItem"
        Me.cboFoodItem.Size = New System.Drawing.Size(210, 21)
        Me.cboFoodItem.TabIndex = 22
        Me.cboMonths.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMonths.Location = New System.Drawing.Point(575, 18)
        Me.cboMonths.Name = "cboMonths"
        Me.cboMonths.Size = New System.Drawing.Size(130, 21)
        Me.cboMonths.TabIndex = 23
        Me.txtStartFI.Location = New System.Drawing.Point(70, 48)
        Me.txtStartFI.Name = "txtStartFI"
        Me.txtStartFI.Size = New System.Drawing.Size(40, 20)
        Me.txtStartFI.TabIndex = 24
        Me.txtQty.Location = New System.Drawing.Point(160, 48)
        Me.txtQty.Name = "txtQty"
        Me.txtQty.Size = New System.Drawing.Size(60, 20)
        Me.txtQty.TabIndex = 25
        Me.txtQty2.Location = New System.Drawing.Point(285, 48)
        Me.txtQty2.Name = "txtQty2"
        Me.txtQty2.Size = New System.Drawing.Size(60, 20)
        Me.txtQty2.TabIndex = 26
        Me.txtQty1.Location = New System.Drawing.Point(410, 48)
        Me.txtQty1.Name = "txtQty1"
        Me.txtQty1.Size = New System.Drawing.Size(60, 20)
        Me.txtQty1.TabIndex = 27
        Me.hlpHelp.HelpNamespace = "TALMEBEX_Help.chm"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 500)
        Me.Controls.Add(Me.lblFilter)
        Me.Controls.Add(Me.cboFilter)
        Me.Controls.Add(Me.lblPackage)
        Me.Controls.Add(Me.cboPackage)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnVerify)
        Me.Controls.Add(Me.btnVerifyAll)
        Me.Controls.Add(Me.grpHeader)
        Me.Controls.Add(Me.dgvFoods)
        Me.Controls.Add(Me.btnAddLine)
        Me.Controls.Add(Me.btnRemoveLine)
        Me.Controls.Add(Me.grpFood)
        Me.HeaderText = "Model Food Package"
        Me.hlpHelp.SetHelpKeyword(Me, "/Food_Management_Panels/Model_Food_Package_Panel.htm")
        Me.hlpHelp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "ModelFoodPackageView"
        Me.hlpHelp.SetShowHelp(Me, True)
        Me.ViewName = "Model Food Package"
        Me.Controls.SetChildIndex(Me.lblmodifiedDate, 0)
        Me.Controls.SetChildIndex(Me.lblModifiedUser, 0)
        Me.Controls.SetChildIndex(Me.txtFocus, 0)
        CType(Me.bsFoods, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvFoods, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpHeader.ResumeLayout(False)
        Me.grpHeader.PerformLayout()
        Me.grpFood.ResumeLayout(False)
        Me.grpFood.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents extBase As TALMEBEX.Infrastructure.Control.WICExtender
    Friend WithEvents hlpHelp As System.Windows.Forms.HelpProvider
    Friend WithEvents bsFoods As System.Windows.Forms.BindingSource
    Friend WithEvents cboPackage As TALMEBEX.Infrastructure.Control.WICComboBox
    Friend WithEvents grpHeader As System.Windows.Forms.GroupBox
    Friend WithEvents grpFood As System.Windows.Forms.GroupBox
    Friend WithEvents dgvFoods As System.Windows.Forms.DataGridView
    Friend WithEvents colCategory As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFoodItem As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMonths As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStartFI As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colQty2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colQty1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblFilter As System.Windows.Forms.Label
    Friend WithEvents lblPackage As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblEffective As System.Windows.Forms.Label
    Friend WithEvents lblEnd As System.Windows.Forms.Label
    Friend WithEvents lblFull As System.Windows.Forms.Label
    Friend WithEvents lblPart2 As System.Windows.Forms.Label
    Friend WithEvents lblPart1 As System.Windows.Forms.Label
    Friend WithEvents lblSortOrder As System.Windows.Forms.Label
    Friend WithEvents lblFormulaFull As System.Windows.Forms.Label
    Friend WithEvents lblFormulaPart2 As System.Windows.Forms.Label
    Friend WithEvents lblFormulaPart1 As System.Windows.Forms.Label
    Friend WithEvents lblCategory As System.Windows.Forms.Label
    Friend WithEvents lblFoodItem As System.Windows.Forms.Label
    Friend WithEvents lblMonths As System.Windows.Forms.Label
    Friend WithEvents lblStartFI As System.Windows.Forms.Label
    Friend WithEvents lblQty As System.Windows.Forms.Label
    Friend WithEvents lblQty2 As System.Windows.Forms.Label
    Friend WithEvents lblQty1 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtFull As System.Windows.Forms.TextBox
    Friend WithEvents txtPart2 As System.Windows.Forms.TextBox
    Friend WithEvents txtPart1 As System.Windows.Forms.TextBox
    Friend WithEvents txtSortOrder As System.Windows.Forms.TextBox
    Friend WithEvents txtFormulaFull As System.Windows.Forms.TextBox
    Friend WithEvents txtFormulaPart2 As System.Windows.Forms.TextBox
    Friend WithEvents txtFormulaPart1 As System.Windows.Forms.TextBox
    Friend WithEvents txtStartFI As System.Windows.Forms.TextBox
    Friend WithEvents txtQty As System.Windows.Forms.TextBox
    Friend WithEvents txtQty2 As System.Windows.Forms.TextBox
    Friend WithEvents txtQty1 As System.Windows.Forms.TextBox
    Friend WithEvents dtpEffective As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents cboFilter As System.Windows.Forms.ComboBox
    Friend WithEvents cboCategory As System.Windows.Forms.ComboBox
    Friend WithEvents cboFoodItem As System.Windows.Forms.ComboBox
    Friend WithEvents cboMonths As System.Windows.Forms.ComboBox
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnVerify As System.Windows.Forms.Button
    Friend WithEvents btnVerifyAll As System.Windows.Forms.Button
    Friend WithEvents btnAddLine As System.Windows.Forms.Button
    Friend WithEvents btnRemoveLine As System.Windows.Forms.Button
End Class
