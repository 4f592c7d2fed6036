<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PackageParticipantProfiles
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
        Me.lblAvailableProfiles = New System.Windows.Forms.Label()
        Me.lblAssignedProfiles = New System.Windows.Forms.Label()
        Me.lblModelFoodPackage = New System.Windows.Forms.Label()
        Me.cboModelFoodPackage = New TALMEBEX.Infrastructure.Control.WICComboBox()
        Me.selPackagePartProfiles = New TALMEBEX.Infrastructure.Control.SelectionList()
        Me.hlpHelp = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'extBase
        '
        Me.extBase.SetRequired(Me.lblmodifiedDate, False)
        Me.extBase.SetRequired(Me.lblModifiedUser, False)
        Me.extBase.SetCanBeNegative(Me.txtFocus, False)
        Me.extBase.SetIntegerLength(Me.txtFocus, CType(0, Byte))
        Me.extBase.SetValueType(Me.txtFocus, TALMEBEX.Infrastructure.Control.AcceptedType.NONE)
        '
        'lblAvailableProfiles
        '
        Me.lblAvailableProfiles.AutoSize = True
        Me.lblAvailableProfiles.Location = New System.Drawing.Point(6, 88)
        Me.lblAvailableProfiles.Name = "lblAvailableProfiles"
        Me.extBase.SetRequired(Me.lblAvailableProfiles, False)
        Me.lblAvailableProfiles.Size = New System.Drawing.Size(88, 13)
        Me.lblAvailableProfiles.TabIndex = 404
        Me.lblAvailableProfiles.Text = "Available Profiles"
        '
        'lblAssignedProfiles
        '
        Me.lblAssignedProfiles.AutoSize = True
        Me.lblAssignedProfiles.Location = New System.Drawing.Point(449, 88)
        Me.lblAssignedProfiles.Name = "lblAssignedProfiles"
        Me.extBase.SetRequired(Me.lblAssignedProfiles, False)
        Me.lblAssignedProfiles.Size = New System.Drawing.Size(88, 13)
        Me.lblAssignedProfiles.TabIndex = 403
        Me.lblAssignedProfiles.Text = "Assigned Profiles"
        '
        'lblModelFoodPackage
        '
        Me.lblModelFoodPackage.AutoSize = True
        Me.lblModelFoodPackage.Location = New System.Drawing.Point(170, 50)
        Me.lblModelFoodPackage.Name = "lblModelFoodPackage"
        Me.extBase.SetRequired(Me.lblModelFoodPackage, False)
        Me.lblModelFoodPackage.Size = New System.Drawing.Size(105, 13)
        Me.lblModelFoodPackage.TabIndex = 409
        Me.lblModelFoodPackage.Text = "Model Food Package"
        '
        'cboModelFoodPackage
        '
        Me.cboModelFoodPackage.AllowNull = False
        Me.cboModelFoodPackage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboModelFoodPackage.FormattingEnabled = True
        Me.cboModelFoodPackage.Location = New System.Drawing.Point(281, 47)
        Me.cboModelFoodPackage.MyActiveList = Nothing
        Me.cboModelFoodPackage.MyList = Nothing
        Me.cboModelFoodPackage.Name = "cboModelFoodPackage"
        Me.cboModelFoodPackage.ReadOnly = False
        Me.cboModelFoodPackage.Size = New System.Drawing.Size(308, 21)
        Me.cboModelFoodPackage.TabIndex = 1
        Me.cboModelFoodPackage.Type = TALMEBEX.Infrastructure.Control.AcceptedType.NONE
        '
        'selPackagePartProfiles
        '
        Me.selPackagePartProfiles.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.selPackagePartProfiles.CheckBoxed = False
        Me.selPackagePartProfiles.CheckBoxValueMember = Nothing
        Me.selPackagePartProfiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.selPackagePartProfiles.FromDataSource = Nothing
        Me.selPackagePartProfiles.FromDisplayMember = ""
        Me.selPackagePartProfiles.FromValueMember = ""
        Me.selPackagePartProfiles.Image4AddButton = Nothing
        Me.selPackagePartProfiles.Image4RemoveButton = Nothing
        Me.selPackagePartProfiles.ImageAlign4AddButton = System.Drawing.ContentAlignment.MiddleCenter
        Me.selPackagePartProfiles.ImageAlign4RemoveButton = System.Drawing.ContentAlignment.MiddleCenter
        Me.selPackagePartProfiles.ImageList4AddButton = Nothing
        Me.selPackagePartProfiles.ImageList4RemoveButton = Nothing
        Me.selPackagePartProfiles.Location = New System.Drawing.Point(6, 117)
        Me.selPackagePartProfiles.Name = "selPackagePartProfiles"
        Me.selPackagePartProfiles.Readonly = False
        Me.selPackagePartProfiles.ShowAdded = False
        Me.selPackagePartProfiles.Size = New System.Drawing.Size(788, 350)
        Me.selPackagePartProfiles.TabIndex = 410
        Me.selPackagePartProfiles.Text4AddButton = "&Add"
        Me.selPackagePartProfiles.Text4RemoveButton = "&Remove"
        Me.selPackagePartProfiles.ToDataSource = Nothing
        Me.selPackagePartProfiles.ToDisplayMember = ""
        Me.selPackagePartProfiles.toValueMember = ""
        Me.selPackagePartProfiles.fromSelectionListListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.selPackagePartProfiles.toSelectionListListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'hlpHelp
        '
        Me.hlpHelp.HelpNamespace = "TALMEBEX_Help.chm"
        '
        'PackageParticipantProfiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 500)
        Me.Controls.Add(Me.selPackagePartProfiles)
        Me.Controls.Add(Me.lblModelFoodPackage)
        Me.Controls.Add(Me.lblAvailableProfiles)
        Me.Controls.Add(Me.lblAssignedProfiles)
        Me.Controls.Add(Me.cboModelFoodPackage)
        Me.HeaderText = "Package Participant Profiles"
        Me.hlpHelp.SetHelpKeyword(Me, "/Food_Management_Panels/Package_Participant_Profiles_Panel.htm")
        Me.hlpHelp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "PackageParticipantProfiles"
        Me.hlpHelp.SetShowHelp(Me, True)
        Me.ViewName = "Package Participant Profiles"
        Me.Controls.SetChildIndex(Me.cboModelFoodPackage, 0)
        Me.Controls.SetChildIndex(Me.lblmodifiedDate, 0)
        Me.Controls.SetChildIndex(Me.lblModifiedUser, 0)
        Me.Controls.SetChildIndex(Me.txtFocus, 0)
        Me.Controls.SetChildIndex(Me.lblAssignedProfiles, 0)
        Me.Controls.SetChildIndex(Me.lblAvailableProfiles, 0)
        Me.Controls.SetChildIndex(Me.lblModelFoodPackage, 0)
        Me.Controls.SetChildIndex(Me.selPackagePartProfiles, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents extBase As TALMEBEX.Infrastructure.Control.WICExtender
    Friend WithEvents cboModelFoodPackage As TALMEBEX.Infrastructure.Control.WICComboBox
    Friend WithEvents lblAvailableProfiles As System.Windows.Forms.Label
    Friend WithEvents lblAssignedProfiles As System.Windows.Forms.Label
    Friend WithEvents lblModelFoodPackage As System.Windows.Forms.Label
    Friend WithEvents selPackagePartProfiles As TALMEBEX.Infrastructure.Control.SelectionList
    Friend WithEvents hlpHelp As System.Windows.Forms.HelpProvider
End Class
