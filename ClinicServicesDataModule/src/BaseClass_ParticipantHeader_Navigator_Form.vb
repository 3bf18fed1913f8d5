' Base form for a participant header with a navigator. It fills a binding source with the family's
' participants from the injected data service and places it on the service's current participant.
' As the user navigates, it writes the selection back to the service. OnLoad runs these steps in
' order: rebind the Last4 property, size the combo, bind the data, set the position, set the
' tooltips, then sync the service. Only after that does it clear _loading, so position changes
' made during setup neither reach the service nor call the derived hook.
Option Explicit On
Option Strict On

Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Control
Imports Microsoft.Practices.CompositeUI

Public Class BaseClass_ParticipantHeader_Navigator_Form
    Inherits Infrastructure.Layout.BaseClass_HeaderNavigator_Form

    ''' <summary>
    ''' Used without null checks in OnLoad and the handlers, so it must be injected before the form
    ''' loads outside design mode.
    ''' </summary>
    Private _datamodule As IClinicServicesDataModuleService
    ''' <summary>
    ''' Stays True until OnLoad ends, which silences CurrentChanged while bsParticipant is filled
    ''' and positioned.
    ''' </summary>
    Private _loading As Boolean = True
    Private _last4BFDescriptions As String

#Region " Public Properties "
    ''' <summary>
    ''' CompositeUI calls this setter when the form is built through its container.
    ''' </summary>
    <ServiceDependency()> _
    Public WriteOnly Property DataService() As IClinicServicesDataModuleService
        Set(ByVal value As IClinicServicesDataModuleService)
            _datamodule = value
        End Set
    End Property

    <System.ComponentModel.Bindable(True)> _
    Public Property Last4BFDecriptions() As String
        Get
            Return _last4BFDescriptions
        End Get
        Set(ByVal value As String)
            _last4BFDescriptions = value
            ' The binding added in OnLoad sets this property, so the description label's tooltip
            ' follows the current participant.
            Me.ttpLabels.SetToolTip(Me.lblBFDescriptionData, _last4BFDescriptions)

        End Set
    End Property

    Public ReadOnly Property CurrentParticipant() As cParticipant
        Get
            Dim p As cParticipant = Nothing
            ' Gives Nothing for an empty list, or once PrepareToCloseBindingSource has cleared the
            ' binding source.
            If Me.bsParticipant IsNot Nothing AndAlso Me.bsParticipant.Current IsNot Nothing Then
                p = DirectCast(Me.bsParticipant.Current, cParticipant)
            End If
            Return p
        End Get
    End Property

#End Region

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' An existing binding is removed first, because adding a second binding to the same
        ' property throws.
        If Me.DataBindings("Last4BFDecriptions") IsNot Nothing Then
            Me.DataBindings.Remove(Me.DataBindings("Last4BFDecriptions"))
        End If
        Me.DataBindings.Add(New WicBinding("Last4BFDecriptions", Me.bsParticipant, "Last4BFDescriptions", True))
        Dim cboSize As New System.Drawing.Size(340, 25)
        Me.bngPrimary.cboNavigator.Size = cboSize
        ' The designer has no injected service, so data work is skipped there.
        If Not Me.DesignMode Then
            BindParticipantData()
            SetCurrentParticipantPosition()
            SetTooltips()
            ' Pushes back whatever row positioning settled on, including the first-row fallback,
            ' so the service matches the screen.
            _datamodule.CurrentParticipant = Me.CurrentParticipant
        End If
        _loading = False
    End Sub

    Private Sub bsParticipant_CurrentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles bsParticipant.CurrentChanged
        ' During load this is ignored; OnLoad syncs the service itself once positioning is done.
        If Not _loading Then
            _enableValidate = False
            _datamodule.CurrentParticipant = Me.CurrentParticipant
            SetTooltips()
            ParticipantHeaderCurrentChanged()
        End If
    End Sub
    Protected Overridable Sub ParticipantHeaderCurrentChanged()

    End Sub

    Public Sub BindParticipantData()
        _enableValidate = False 'Added to stop the Format Exceptions from happening on load and when the focus goes to one of the format controls right after the form loads
        Dim DM As IClinicServicesDataModuleService = _datamodule
        ' SetCurrentParticipantPosition must scan this same list, because its index becomes the
        ' binding source position.
        If DM.ShowingOverAgeAndDeceased Then
            Me.bsParticipant.DataSource = DM.BenefitFamily.CurrentParticipantsIncludingDeceasedAndOveraged
        Else
            Me.bsParticipant.DataSource = DM.BenefitFamily.CurrentParticipants
        End If
        DM = Nothing
        ' With no participants the navigator is left unbound and its Add is disabled.
        If bsParticipant IsNot Nothing AndAlso bsParticipant.List.Count > 0 Then
            With bngPrimary
                .BindingSource = bsParticipant
                .DisplayMember = "FullNameFirstNameFirst" 'bsParticipant.Current represents the cParticipant that we are going to put on this form at the time the Navigator loads
                .ValueMember = "Id"
            End With
        Else
            Me.NavigatorControl.NavigatorAddIsEnabled = False
        End If
    End Sub

    Public Sub PrepareToCloseBindingSource()
        If bsParticipant IsNot Nothing Then
            ' Change events are stopped before the reference is dropped; clearing a Handles field
            ' also detaches bsParticipant_CurrentChanged.
            bsParticipant.RaiseListChangedEvents = False
            bsParticipant = Nothing
        End If
    End Sub

    Public Sub UpdateParticipantHeader()
        ' Makes each label re-read its bound value from the current participant. Index 0 assumes
        ' every label has a binding.
        Me.lblCategoryData.DataBindings(0).ReadValue()
        Me.lblBFDescriptionData.DataBindings(0).ReadValue()
        Me.lblFMInd.DataBindings(0).ReadValue()
        Me.lblFosterInd.DataBindings(0).ReadValue()
        Me.lblHighRiskInd.DataBindings(0).ReadValue()
        Me.lblInterpreterInd.DataBindings(0).ReadValue()
        Me.lblSpecialNeedsInd.DataBindings(0).ReadValue()
        Me.lblBreastPumpInd.DataBindings(0).ReadValue()
        Me.lblBloodWorkInd.DataBindings(0).ReadValue()
        Me.lblMiscarriageInd.DataBindings(0).ReadValue()
        Me.lblDOBData.DataBindings(0).ReadValue()
        Me.lblAgeData.DataBindings(0).ReadValue()
        Me.lblWeeksGestData.DataBindings(0).ReadValue()
        Me.lblWICStatusData.DataBindings(0).ReadValue()
        Me.lblCertEndData.DataBindings(0).ReadValue()
        Me.lblLastFBData.DataBindings(0).ReadValue()
    End Sub

    Private Sub SetCurrentParticipantPosition()
        Dim bFound As Boolean
        ' The current participant is matched by ID with a linear scan. Example: if it matches the
        ' third item, Position becomes 2. If there is no current participant, or it is absent from
        ' the list shown, Position falls back to 0.
        With _datamodule
            If .CurrentParticipant IsNot Nothing Then
                If .ShowingOverAgeAndDeceased Then
                    For i As Integer = 0 To .BenefitFamily.CurrentParticipantsIncludingDeceasedAndOveraged.Count - 1
                        If .CurrentParticipant.ID = .BenefitFamily.CurrentParticipantsIncludingDeceasedAndOveraged(i).ID Then
                            Me.bsParticipant.Position = i
                            bFound = True
                            Exit For
                        End If
                    Next
                Else
                    For i As Integer = 0 To .BenefitFamily.CurrentParticipants.Count - 1
                        If .CurrentParticipant.ID = .BenefitFamily.CurrentParticipants(i).ID Then
                            Me.bsParticipant.Position = i
                            bFound = True
                            Exit For
                        End If
                    Next
                End If
            End If
        End With
        If bFound = False Then
            Me.bsParticipant.Position = 0
        End If
    End Sub

    Protected Sub SetTooltips()
        With Me.ttpLabels
            If CurrentParticipant IsNot Nothing Then
                If CurrentParticipant.EarliestOutstandingBreastPumpDueBackDate IsNot Nothing Then
                    ' Only dates are compared, so the time of day is ignored. Due today or later
                    ' is black; due yesterday is red.
                    If CurrentParticipant.EarliestOutstandingBreastPumpDueBackDate.Value.Date >= Date.Now.Date Then
                        Me.lblBreastPumpInd.ForeColor = System.Drawing.Color.Black
                    ElseIf CurrentParticipant.EarliestOutstandingBreastPumpDueBackDate.Value.Date < Date.Now.Date Then
                        Me.lblBreastPumpInd.ForeColor = System.Drawing.Color.Red
                    End If
                    ' The tooltip shows the due date in MM/dd/yyyy form.
                    .SetToolTip(Me.lblBreastPumpInd, CurrentParticipant.EarliestOutstandingBreastPumpDueBackDate.Value.ToString("MM/dd/yyyy"))
                Else
                    .SetToolTip(Me.lblBreastPumpInd, String.Empty)
                End If
                .SetToolTip(Me.lblBloodWorkInd, CurrentParticipant.BloodWorkDueDateRange)
            Else
                ' Only the breast pump tooltip is cleared here; the blood work tooltip keeps its
                ' earlier text.
                .SetToolTip(Me.lblBreastPumpInd, String.Empty)
            End If
        End With
    End Sub


    'Added to allow derived exes to call its parent’s OnLoad after derived class’ OnLoad is finished
    Protected Sub CallBaseOnLoad(ByVal e As System.EventArgs)
        ' Runs the parent form's OnLoad directly and skips this class's override, so none of its
        ' binding or positioning steps happen.
        MyBase.OnLoad(e)
    End Sub

End Class
