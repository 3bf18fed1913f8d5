<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseClass_ParticipantHeader_Navigator_Form
    Inherits TALMEBEX.Infrastructure.Layout.BaseClass_HeaderNavigator_Form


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

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer  
    'It can be modified using the Windows Form Designer.    
    'Do not modify it using the code editor.  
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.lblDOBData = New System.Windows.Forms.Label
        Me.bsParticipant = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblCategoryData = New System.Windows.Forms.Label
        Me.lblBloodWorkInd = New System.Windows.Forms.Label
        Me.lblBreastPumpInd = New System.Windows.Forms.Label
        Me.lblSpecialNeedsInd = New System.Windows.Forms.Label
        Me.lblInterpreterInd = New System.Windows.Forms.Label
        Me.lblHighRiskInd = New System.Windows.Forms.Label
        Me.lblFosterInd = New System.Windows.Forms.Label
        Me.lblFMInd = New System.Windows.Forms.Label
        Me.lblEDD = New System.Windows.Forms.Label
        Me.lblEDDData = New System.Windows.Forms.Label
        Me.lblLastFBData = New System.Windows.Forms.Label
        Me.lblCertEndData = New System.Windows.Forms.Label
        Me.lblCertEnd = New System.Windows.Forms.Label
        Me.lblWICStatusData = New System.Windows.Forms.Label
        Me.lblWICStatus = New System.Windows.Forms.Label
        Me.lblDOB = New System.Windows.Forms.Label
        Me.lblLastFB = New System.Windows.Forms.Label
        Me.lblCategory = New System.Windows.Forms.Label
        Me.lblMiscarriageInd = New System.Windows.Forms.Label
        Me.lblBFDescriptionData = New System.Windows.Forms.Label
        Me.lblAgeData = New System.Windows.Forms.Label
        Me.lblWeeksGest = New System.Windows.Forms.Label
        Me.lblWeeksGestData = New System.Windows.Forms.Label
        Me.lblGAA = New System.Windows.Forms.Label
        Me.lblGAAData = New System.Windows.Forms.Label
        Me.ttpLabels = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlHeader.SuspendLayout()
        CType(Me.bsParticipant, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'baseNavigatorUserControl
        '
        Me.baseNavigatorUserControl.Dock = System.Windows.Forms.DockStyle.None
        Me.baseNavigatorUserControl.Location = New System.Drawing.Point(0, 100)
        Me.baseNavigatorUserControl.NavigatorAddIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorAddIsUsed = True
        Me.baseNavigatorUserControl.NavigatorDeleteIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorDeleteIsUsed = True
        Me.baseNavigatorUserControl.NavigatorEditIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorEditIsUsed = True
        '
        'bngPrimary
        '
        Me.bngPrimary.BindingSource = Me.bsParticipant
        Me.bngPrimary.Dock = System.Windows.Forms.DockStyle.Top
        Me.bngPrimary.NavigatorLabelText = "Participant"
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.pnlHeader.Controls.Add(Me.lblWeeksGestData)
        Me.pnlHeader.Controls.Add(Me.lblWeeksGest)
        Me.pnlHeader.Controls.Add(Me.lblAgeData)
        Me.pnlHeader.Controls.Add(Me.lblEDD)
        Me.pnlHeader.Controls.Add(Me.lblBFDescriptionData)
        Me.pnlHeader.Controls.Add(Me.lblMiscarriageInd)
        Me.pnlHeader.Controls.Add(Me.lblDOBData)
        Me.pnlHeader.Controls.Add(Me.lblCategoryData)
        Me.pnlHeader.Controls.Add(Me.lblBloodWorkInd)
        Me.pnlHeader.Controls.Add(Me.lblBreastPumpInd)
        Me.pnlHeader.Controls.Add(Me.lblSpecialNeedsInd)
        Me.pnlHeader.Controls.Add(Me.lblInterpreterInd)
        Me.pnlHeader.Controls.Add(Me.lblHighRiskInd)
        Me.pnlHeader.Controls.Add(Me.lblFosterInd)
        Me.pnlHeader.Controls.Add(Me.lblFMInd)
        Me.pnlHeader.Controls.Add(Me.lblEDDData)
        Me.pnlHeader.Controls.Add(Me.lblLastFBData)
        Me.pnlHeader.Controls.Add(Me.lblCertEndData)
        Me.pnlHeader.Controls.Add(Me.lblCertEnd)
        Me.pnlHeader.Controls.Add(Me.lblWICStatusData)
        Me.pnlHeader.Controls.Add(Me.lblWICStatus)
        Me.pnlHeader.Controls.Add(Me.lblDOB)
        Me.pnlHeader.Controls.Add(Me.lblLastFB)
        Me.pnlHeader.Controls.Add(Me.lblCategory)
        Me.pnlHeader.Controls.Add(Me.lblGAA)
        Me.pnlHeader.Controls.Add(Me.lblGAAData)
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Size = New System.Drawing.Size(800, 99)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblGAAData, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblGAA, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.bngPrimary, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblCategory, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblLastFB, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblDOB, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblWICStatus, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblWICStatusData, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblCertEnd, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblCertEndData, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblLastFBData, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblEDDData, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblFMInd, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblFosterInd, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblHighRiskInd, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblInterpreterInd, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblSpecialNeedsInd, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblBreastPumpInd, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblBloodWorkInd, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblCategoryData, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblDOBData, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblMiscarriageInd, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblBFDescriptionData, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblEDD, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblAgeData, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblWeeksGest, 0)
        Me.pnlHeader.Controls.SetChildIndex(Me.lblWeeksGestData, 0)
        '
        'lblmodifiedDate
        '
        Me.lblmodifiedDate.UseMnemonic = False
        '
        'lblModifiedUser
        '
        Me.lblModifiedUser.UseMnemonic = False
        '
        'lblDOBData
        '
        Me.lblDOBData.BackColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.lblDOBData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsParticipant, "FormattedBirthDt", True))
        Me.lblDOBData.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDOBData.Location = New System.Drawing.Point(78, 52)
        Me.lblDOBData.Name = "lblDOBData"
        Me.lblDOBData.Size = New System.Drawing.Size(76, 16)
        Me.lblDOBData.TabIndex = 677
        Me.lblDOBData.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblDOBData.UseMnemonic = False
        '
        'bsParticipant
        '
        Me.bsParticipant.AllowNew = False
        Me.bsParticipant.DataSource = GetType(TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipant)
        '
        'lblCategoryData
        '
        Me.lblCategoryData.BackColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.lblCategoryData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsParticipant, "CategoryAndSex", True))
        Me.lblCategoryData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCategoryData.Location = New System.Drawing.Point(59, 30)
        Me.lblCategoryData.Name = "lblCategoryData"
        Me.lblCategoryData.Size = New System.Drawing.Size(184, 16)
        Me.lblCategoryData.TabIndex = 675
        Me.lblCategoryData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCategoryData.UseMnemonic = False
        '
        'lblBloodWorkInd
        '
        Me.lblBloodWorkInd.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "PartHeaderBloodWorkInd", True))
        Me.lblBloodWorkInd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBloodWorkInd.Location = New System.Drawing.Point(734, 30)
        Me.lblBloodWorkInd.Name = "lblBloodWorkInd"
        Me.lblBloodWorkInd.Size = New System.Drawing.Size(26, 16)
        Me.lblBloodWorkInd.TabIndex = 672
        Me.lblBloodWorkInd.Text = "BW"
        Me.lblBloodWorkInd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBloodWorkInd.UseMnemonic = False
        '
        'lblBreastPumpInd
        '
        Me.lblBreastPumpInd.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "PartHeaderBreastPumpInd", True))
        Me.lblBreastPumpInd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBreastPumpInd.Location = New System.Drawing.Point(709, 30)
        Me.lblBreastPumpInd.Name = "lblBreastPumpInd"
        Me.lblBreastPumpInd.Size = New System.Drawing.Size(24, 16)
        Me.lblBreastPumpInd.TabIndex = 671
        Me.lblBreastPumpInd.Text = "BP"
        Me.lblBreastPumpInd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBreastPumpInd.UseMnemonic = False
        '
        'lblSpecialNeedsInd
        '
        Me.lblSpecialNeedsInd.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "PartHeaderSpecialNeedsInd", True))
        Me.lblSpecialNeedsInd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpecialNeedsInd.Location = New System.Drawing.Point(659, 30)
        Me.lblSpecialNeedsInd.Name = "lblSpecialNeedsInd"
        Me.lblSpecialNeedsInd.Size = New System.Drawing.Size(24, 16)
        Me.lblSpecialNeedsInd.TabIndex = 670
        Me.lblSpecialNeedsInd.Text = "SN"
        Me.lblSpecialNeedsInd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttpLabels.SetToolTip(Me.lblSpecialNeedsInd, "Special Needs")
        Me.lblSpecialNeedsInd.UseMnemonic = False
        '
        'lblInterpreterInd
        '
        Me.lblInterpreterInd.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "PartHeaderInterpreterInd", True))
        Me.lblInterpreterInd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInterpreterInd.Location = New System.Drawing.Point(684, 30)
        Me.lblInterpreterInd.Name = "lblInterpreterInd"
        Me.lblInterpreterInd.Size = New System.Drawing.Size(24, 16)
        Me.lblInterpreterInd.TabIndex = 669
        Me.lblInterpreterInd.Text = "IN"
        Me.lblInterpreterInd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttpLabels.SetToolTip(Me.lblInterpreterInd, "Interpreter Needed")
        Me.lblInterpreterInd.UseMnemonic = False
        '
        'lblHighRiskInd
        '
        Me.lblHighRiskInd.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "PartHeaderHighRiskInd", True))
        Me.lblHighRiskInd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHighRiskInd.Location = New System.Drawing.Point(634, 30)
        Me.lblHighRiskInd.Name = "lblHighRiskInd"
        Me.lblHighRiskInd.Size = New System.Drawing.Size(24, 16)
        Me.lblHighRiskInd.TabIndex = 668
        Me.lblHighRiskInd.Text = "HR"
        Me.lblHighRiskInd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttpLabels.SetToolTip(Me.lblHighRiskInd, "High Risk")
        Me.lblHighRiskInd.UseMnemonic = False
        '
        'lblFosterInd
        '
        Me.lblFosterInd.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "PartHeaderFosterInd", True))
        Me.lblFosterInd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFosterInd.Location = New System.Drawing.Point(585, 30)
        Me.lblFosterInd.Name = "lblFosterInd"
        Me.lblFosterInd.Size = New System.Drawing.Size(48, 16)
        Me.lblFosterInd.TabIndex = 667
        Me.lblFosterInd.Text = "Foster"
        Me.lblFosterInd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttpLabels.SetToolTip(Me.lblFosterInd, "Foster Child")
        Me.lblFosterInd.UseMnemonic = False
        '
        'lblFMInd
        '
        Me.lblFMInd.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "PartHeaderFMInd", True))
        Me.lblFMInd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFMInd.Location = New System.Drawing.Point(560, 30)
        Me.lblFMInd.Name = "lblFMInd"
        Me.lblFMInd.Size = New System.Drawing.Size(24, 16)
        Me.lblFMInd.TabIndex = 666
        Me.lblFMInd.Text = "FM"
        Me.lblFMInd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttpLabels.SetToolTip(Me.lblFMInd, "Farmers' Market Eligible")
        Me.lblFMInd.UseMnemonic = False
        '
        'lblEDD
        '
        Me.lblEDD.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "IsPregnant", True))
        Me.lblEDD.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEDD.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblEDD.Location = New System.Drawing.Point(253, 30)
        Me.lblEDD.Name = "lblEDD"
        Me.lblEDD.Size = New System.Drawing.Size(32, 16)
        Me.lblEDD.TabIndex = 680
        Me.lblEDD.Text = "EDD:"
        Me.lblEDD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblEDD.UseMnemonic = False
        '
        'lblEDDData
        '
        Me.lblEDDData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "IsPregnant", True))
        Me.lblEDDData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsParticipant, "ExpectedDeliveryDateString", True))
        Me.lblEDDData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEDDData.Location = New System.Drawing.Point(286, 30)
        Me.lblEDDData.Name = "lblEDDData"
        Me.lblEDDData.Size = New System.Drawing.Size(80, 16)
        Me.lblEDDData.TabIndex = 664
        Me.lblEDDData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblEDDData.UseMnemonic = False
        '
        'lblLastFBData
        '
        Me.lblLastFBData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsParticipant, "LastFoodBenefitsDateForParticipantHeader", True))
        Me.lblLastFBData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLastFBData.Location = New System.Drawing.Point(745, 52)
        Me.lblLastFBData.Name = "lblLastFBData"
        Me.lblLastFBData.Size = New System.Drawing.Size(52, 16)
        Me.lblLastFBData.TabIndex = 662
        Me.lblLastFBData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblLastFBData.UseMnemonic = False
        '
        'lblCertEndData
        '
        Me.lblCertEndData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsParticipant, "CertificationEndDateForHeader", True))
        Me.lblCertEndData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCertEndData.Location = New System.Drawing.Point(638, 52)
        Me.lblCertEndData.Name = "lblCertEndData"
        Me.lblCertEndData.Size = New System.Drawing.Size(55, 16)
        Me.lblCertEndData.TabIndex = 658
        Me.lblCertEndData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCertEndData.UseMnemonic = False
        '
        'lblCertEnd
        '
        Me.lblCertEnd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCertEnd.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblCertEnd.Location = New System.Drawing.Point(582, 52)
        Me.lblCertEnd.Name = "lblCertEnd"
        Me.lblCertEnd.Size = New System.Drawing.Size(60, 16)
        Me.lblCertEnd.TabIndex = 657
        Me.lblCertEnd.Text = "Cert. End:"
        Me.lblCertEnd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblCertEnd.UseMnemonic = False
        '
        'lblWICStatusData
        '
        Me.lblWICStatusData.AutoEllipsis = True
        Me.lblWICStatusData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsParticipant, "FormattedWICStatus", True))
        Me.lblWICStatusData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWICStatusData.Location = New System.Drawing.Point(467, 54)
        Me.lblWICStatusData.Name = "lblWICStatusData"
        Me.lblWICStatusData.Size = New System.Drawing.Size(112, 13)
        Me.lblWICStatusData.TabIndex = 656
        Me.lblWICStatusData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblWICStatusData.UseMnemonic = False
        '
        'lblWICStatus
        '
        Me.lblWICStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWICStatus.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblWICStatus.Location = New System.Drawing.Point(396, 52)
        Me.lblWICStatus.Name = "lblWICStatus"
        Me.lblWICStatus.Size = New System.Drawing.Size(75, 16)
        Me.lblWICStatus.TabIndex = 655
        Me.lblWICStatus.Text = "WIC Status:"
        Me.lblWICStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblWICStatus.UseMnemonic = False
        '
        'lblDOB
        '
        Me.lblDOB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDOB.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblDOB.Location = New System.Drawing.Point(1, 52)
        Me.lblDOB.Name = "lblDOB"
        Me.lblDOB.Size = New System.Drawing.Size(81, 16)
        Me.lblDOB.TabIndex = 654
        Me.lblDOB.Text = "Date of Birth:"
        Me.lblDOB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDOB.UseMnemonic = False
        '
        'lblLastFB
        '
        Me.lblLastFB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLastFB.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblLastFB.Location = New System.Drawing.Point(699, 52)
        Me.lblLastFB.Name = "lblLastFB"
        Me.lblLastFB.Size = New System.Drawing.Size(50, 16)
        Me.lblLastFB.TabIndex = 663
        Me.lblLastFB.Text = "Last FB:"
        Me.lblLastFB.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblLastFB.UseMnemonic = False
        '
        'lblCategory
        '
        Me.lblCategory.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCategory.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblCategory.Location = New System.Drawing.Point(1, 30)
        Me.lblCategory.Name = "lblCategory"
        Me.lblCategory.Size = New System.Drawing.Size(66, 16)
        Me.lblCategory.TabIndex = 660
        Me.lblCategory.Text = "Category:"
        Me.lblCategory.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCategory.UseMnemonic = False
        '
        'lblMiscarriageInd
        '
        Me.lblMiscarriageInd.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "PartHeaderMiscarriageInd", True))
        Me.lblMiscarriageInd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMiscarriageInd.Location = New System.Drawing.Point(761, 30)
        Me.lblMiscarriageInd.Name = "lblMiscarriageInd"
        Me.lblMiscarriageInd.Size = New System.Drawing.Size(24, 16)
        Me.lblMiscarriageInd.TabIndex = 678
        Me.lblMiscarriageInd.Text = "MC"
        Me.lblMiscarriageInd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttpLabels.SetToolTip(Me.lblMiscarriageInd, "Miscarriage")
        Me.lblMiscarriageInd.UseMnemonic = False
        '
        'lblBFDescriptionData
        '
        Me.lblBFDescriptionData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsParticipant, "BreastfeedingDescription", True))
        Me.lblBFDescriptionData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "IsInfantOrChild", True))
        Me.lblBFDescriptionData.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBFDescriptionData.Location = New System.Drawing.Point(253, 30)
        Me.lblBFDescriptionData.Name = "lblBFDescriptionData"
        Me.lblBFDescriptionData.Size = New System.Drawing.Size(128, 16)
        Me.lblBFDescriptionData.TabIndex = 679
        Me.lblBFDescriptionData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblBFDescriptionData.UseMnemonic = False
        '
        'lblAgeData
        '
        Me.lblAgeData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsParticipant, "AgeInBraces", True))
        Me.lblAgeData.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAgeData.Location = New System.Drawing.Point(160, 52)
        Me.lblAgeData.Name = "lblAgeData"
        Me.lblAgeData.Size = New System.Drawing.Size(80, 16)
        Me.lblAgeData.TabIndex = 681
        Me.lblAgeData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAgeData.UseMnemonic = False
        '
        'lblWeeksGest
        '
        Me.lblWeeksGest.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "IsPregnant", True))
        Me.lblWeeksGest.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeeksGest.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblWeeksGest.Location = New System.Drawing.Point(241, 52)
        Me.lblWeeksGest.Name = "lblWeeksGest"
        Me.lblWeeksGest.Size = New System.Drawing.Size(77, 16)
        Me.lblWeeksGest.TabIndex = 655
        Me.lblWeeksGest.Text = "Weeks Gest:"
        Me.lblWeeksGest.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblWeeksGest.UseMnemonic = False
        '
        'lblWeeksGestData
        '
        Me.lblWeeksGestData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsParticipant, "WeeksGestationString", True))
        Me.lblWeeksGestData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "IsPregnant", True))
        Me.lblWeeksGestData.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeeksGestData.Location = New System.Drawing.Point(314, 52)
        Me.lblWeeksGestData.Name = "lblWeeksGestData"
        Me.lblWeeksGestData.Size = New System.Drawing.Size(76, 16)
        Me.lblWeeksGestData.TabIndex = 682
        Me.lblWeeksGestData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblWeeksGestData.UseMnemonic = False
        '
        'lblGAA
        '
        Me.lblGAA.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "DisplayGAAInHeaders", True))
        Me.lblGAA.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGAA.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblGAA.Location = New System.Drawing.Point(241, 52)
        Me.lblGAA.Name = "lblGAA"
        Me.lblGAA.Size = New System.Drawing.Size(77, 16)
        Me.lblGAA.TabIndex = 655
        Me.lblGAA.Text = "CA:"
        Me.lblGAA.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblGAA.UseMnemonic = False
        '
        'lblGAAData
        '
        Me.lblGAAData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsParticipant, "GAAge", True))
        Me.lblGAAData.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Visible", Me.bsParticipant, "DisplayGAAInHeaders", True))
        Me.lblGAAData.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGAAData.Location = New System.Drawing.Point(319, 52)
        Me.lblGAAData.Name = "lblGAAData"
        Me.lblGAAData.Size = New System.Drawing.Size(76, 16)
        Me.lblGAAData.TabIndex = 682
        Me.lblGAAData.Text = "(99 y 99 m)"
        Me.lblGAAData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblGAAData.UseMnemonic = False
        '
        'BaseClass_ParticipantHeader_Navigator_Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 500)
        Me.Name = "BaseClass_ParticipantHeader_Navigator_Form"
        Me.Text = "Participant/Member Su"
        Me.pnlHeader.ResumeLayout(False)
        CType(Me.bsParticipant, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected WithEvents lblCategory As System.Windows.Forms.Label
    Protected WithEvents lblCategoryData As System.Windows.Forms.Label
    Protected WithEvents lblBFDescriptionData As System.Windows.Forms.Label
    Protected WithEvents lblFMInd As System.Windows.Forms.Label
    Protected WithEvents lblFosterInd As System.Windows.Forms.Label
    Protected WithEvents lblHighRiskInd As System.Windows.Forms.Label
    Protected WithEvents lblSpecialNeedsInd As System.Windows.Forms.Label
    Protected WithEvents lblInterpreterInd As System.Windows.Forms.Label
    Protected WithEvents lblBreastPumpInd As System.Windows.Forms.Label
    Protected WithEvents lblBloodWorkInd As System.Windows.Forms.Label
    Protected WithEvents lblMiscarriageInd As System.Windows.Forms.Label
    Protected WithEvents lblDOB As System.Windows.Forms.Label
    Protected WithEvents lblDOBData As System.Windows.Forms.Label
    Protected WithEvents lblGAA As System.Windows.Forms.Label
    Protected WithEvents lblGAAData As System.Windows.Forms.Label
    Protected WithEvents lblWeeksGest As System.Windows.Forms.Label
    Protected WithEvents lblWeeksGestData As System.Windows.Forms.Label
    Protected WithEvents lblWICStatus As System.Windows.Forms.Label
    Protected WithEvents lblWICStatusData As System.Windows.Forms.Label
    Protected WithEvents lblCertEnd As System.Windows.Forms.Label
    Protected WithEvents lblCertEndData As System.Windows.Forms.Label
    Protected WithEvents lblLastFB As System.Windows.Forms.Label
    Protected WithEvents lblLastFBData As System.Windows.Forms.Label
    Protected WithEvents ttpLabels As System.Windows.Forms.ToolTip
    Protected WithEvents lblEDD As System.Windows.Forms.Label
    Protected WithEvents lblAgeData As System.Windows.Forms.Label
    Protected WithEvents bsParticipant As System.Windows.Forms.BindingSource
    Protected WithEvents lblEDDData As System.Windows.Forms.Label
End Class
