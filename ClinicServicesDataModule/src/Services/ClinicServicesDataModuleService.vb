#Region " Imports "

Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.ProfileFallbackController.Interface.Services
Imports TALMEBEX.SystemParameterController.Interface.Services
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports Microsoft.Practices.ObjectBuilder
Imports System.ComponentModel
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.ClinicProxyService
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Subs
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.ClinicServicesDataModule.Interface.Enumerations

#End Region

Namespace Services
    Partial Public Class ClinicServicesDataModuleService
        Implements IClinicServicesDataModuleService, IDisposable

#Region " Class Fields "

        Private _profileFallbackService As IProfileFallbackService
        Private _sysParamService As ISystemParameterService

        Private _service As IClinicProxyService
        Private _translator As IEntityTranslatorService
        Private _rootWorkItem As WorkItem

        ' Added to handle current Benefit family benefit data
        Private _benefitFamilyDatasetEntity As cBenefitFamilyDatasetEntity

        Private _growthDataService As IGrowthDataService

        'Added to handle recently opened families
        Private _recentlyReadFamilies As New ClientList(Of RecentlyReadFamily)

        'Added to get Participant list of one family.
        Private _participantlist As List(Of cParticipant)

        'Added to get Infantborn list of one family.
        Private _infantbornlist As List(Of cInfantBorn)

        Private _headOfHouseholdLabel As String

        Private _isEBTState As Boolean
        Private _isOnlineEBTState As Boolean
        Private _isFarmersMarketState As Boolean
        Private _allowProration As Boolean

        Private Const _numberOfRecentFamilesToShow As Integer = 10

        Private _certificationSnapshotDatasetEntity As cCertificationSnapshotDataSetEntity
        Private _EBTCardDataSetEntity As cEBTCardDataSetEntity
        Private _manualFIDataSetEntity As cManualFIDataSetEntity
        Private _searchSelectedFFMemberId As Integer

        'Added to handle the ebt card data
        Private _ebtCardList As cEBTCardDataSetEntity
        Private _hasAccessOnlyToTransferFamily As Boolean = False

        Private _onlineEBTModificationsMade As Boolean = False

        Private _incFamilyEBTChange As New List(Of System.Guid)
        Private _bpumpValueChanged As Boolean = False

        Private _isBFPanelActive As Boolean

#End Region

#Region "Clinic Services Data Module Service EventArgs Definitions"

        ''' <summary>
        ''' Save Event
        ''' </summary>
        ''' <remarks>
        ''' 1. Participant/IB Save
        ''' 2. Breastfeeding Save
        ''' </remarks>
        <EventPublication("ClinicServicesSaveMessageAlert", PublicationScope.Global)> Public Event ClinicServicesSaveMessageAlert As EventHandler(Of TALMEBEX.Infrastructure.Interface.EventArgs(Of String)) Implements IClinicServicesDataModuleService.ClinicServicesSaveMessageAlert

        <EventPublication("BenefitFamilyDatasetEntityLoaded", PublicationScope.Global)> Public Event BenefitFamilyDatasetEntityLoaded As EventHandler(Of System.EventArgs)
        <EventPublication("BenefitFamilyDatasetEntityRefreshed", PublicationScope.Global)> Public Event BenefitFamilyDatasetEntityRefreshed As EventHandler(Of System.EventArgs) Implements IClinicServicesDataModuleService.BenefitFamilyDatasetEntityRefreshed
        <EventPublication("BenefitFamilyDatasetEntityCleared", PublicationScope.Global)> Public Event BenefitFamilyDatasetEntityCleared As EventHandler(Of System.EventArgs) Implements IClinicServicesDataModuleService.BenefitFamilyDatasetEntityCleared

        <EventPublication("RefreshFamily")> Public Event OnRefreshFamily As EventHandler(Of System.EventArgs)
        <EventPublication("SelectFamilyNode")> Public Event SelectFamilyNode As EventHandler(Of System.EventArgs)

        ''Events raised many times when a breastfeeding is added (byself, with Participant, with Infant, with Participan & Infant)

        <EventPublication("BeforeProcess")> Public Event BeforeProcess As EventHandler(Of System.EventArgs)
        <EventPublication("AfterProcess")> Public Event AfterProcess As EventHandler(Of System.EventArgs)

        ''' <summary>
        ''' Subscribers receive the benefit family together with a Guid.
        ''' </summary>
        <EventPublication("UpdateEBA", PublicationScope.Global)> Public Event OnUpdateEBA As EventHandler(Of TALMEBEX.Infrastructure.Interface.EventArgs(Of cBenefitFamily, System.Guid)) Implements IClinicServicesDataModuleService.OnUpdateEBA

#End Region

        Private bfList As New ClientList(Of cBreastfeeding)

#Region " Class Constructor "

        <InjectionConstructor()> _
        Public Sub New( _
                   <ServiceDependency()> ByVal clinicService As IClinicProxyService, _
                   <ServiceDependency()> ByVal translator As IEntityTranslatorService, _
                   <ServiceDependency()> ByVal rootWorkItem As WorkItem)
            MyBase.New()

            ' Services arrive through ObjectBuilder injection; system parameters are read
            ' immediately after, inside the constructor.
            _service = clinicService
            _translator = translator
            _rootWorkItem = rootWorkItem
            'Timing issue, calling member function directly.
            GatherSystemParameters()
        End Sub

#End Region

#Region " IDisposable Members "

        Private disposedValue As Boolean = False
        ' To detect redundant calls

#End Region

#Region "Bpump Pull Out Methods"

#Region "Prorate Rx Methods"


        ''' <summary>
        ''' Prorate method will make necessary calculations to prorate a Rx.
        ''' </summary>
        ''' <param name="proration">Instance of proration.</param>
        ''' <param name="rxDataset">Instance of rx dataset.</param>
        ''' <remarks>
        ''' This private method is declared separately because the same prorate routine is called in BF as well 
        ''' as in Issuance.
        ''' </remarks>
        Private Sub ProrateRxDataset(ByVal proration As FoodBenefitsProration, ByVal rxDataset As DataSet)

            ' Count number of manual FIs and Scanned FIs
            Dim manualFIs As Byte = 0
            Dim scannedFIs As Byte = 0
            'Boolean flag to indicate whether the family has both manual and scanned FIs
            Dim familyHasMixedFIs As Boolean = False
            'Key to retrieve the proration field to be updated. 
            Dim prorationFieldKey As Integer = 0

            'Object to collection proration field name from the view object
            Dim columnCaption As String

            'This object stores the individual food row that is being set for 
            'proration.
            Dim row As DataRow

            'Prerequisite information before the item is prorated
            '-----------------------------------------------------
            'To store the food item qty used.
            Dim foodItemQtyUsed As Decimal

            'System field that specifies whether the food item is EBT
            Dim isEBTFoodItem As Boolean

            'An integer that will store the number of fields to be populated.
            Dim numberOfFieldsToUpdate As Integer

            'An index used for looping through the manual fi bpump fields.
            Dim manualFICounter As Integer

            '-----------------------------------------------------------------------------------------
            'Populate proration collection class, which holds all the food
            '   items to be prorated.
            '-----------------------------------------------------------------------------------------
            'Step 8: In the loop, pass the benefit category food id, the qty used
            'and the EBT flags of each food item to the proration entity.
            '--------------------------------------------------------------------------
            For Each row In rxDataset.Tables(0).Rows

                ' Check the row is not deleted
                If Not row.RowState = DataRowState.Deleted Then

                    foodItemQtyUsed = CType(row.Item(5), Decimal)

                    Dim ebtFoodItem As Boolean = CType(row.Item(6), Boolean)

                    ' Manual and scanned FIs are counted only outside EBT states, so in an EBT
                    ' state the family is never treated as having mixed FIs. The counters are
                    ' Bytes, so more than 255 rows of one kind raise an OverflowException.
                    If Not _isEBTState Then
                        If ebtFoodItem Then
                            scannedFIs += CByte(1)
                        Else
                            manualFIs += CByte(1)
                        End If
                    End If

                    Dim benefitCategoryFoodId As Guid = CType(row.Item(2), Guid)
                    isEBTFoodItem = False

                    'Assigning the value of isEBTFoodItem with the values from the entity
                    If Not row(12).Equals(DBNull.Value) Then
                        isEBTFoodItem = CType(row(12), Boolean)
                    End If

                    'Step 10: Add manual Foods to the list of foods that need to be
                    'prorated.
                    '------------------------------------------------------------------------------
                    prorationFieldKey = proration.PopulateProrationFoodItem(benefitCategoryFoodId, foodItemQtyUsed, ebtFoodItem, isEBTFoodItem)

                    ' Columns after index 13 each hold one FI quantity. A 20-column table holds 6
                    ' FI columns, the first at index 14. With no non-deleted rows this stays 0.
                    numberOfFieldsToUpdate = rxDataset.Tables(0).Columns.Count - 13 - 1 '0 to 13 is the food record table columns

                    For manualFICounter = 1 To numberOfFieldsToUpdate
                        ' 13 is the index of the last field before all the fis.

                        ' Handle DB Null return value
                        Dim qtyOut As Decimal = 0
                        ' Index 13 + counter maps FI 1 to column 14. An empty cell is passed to
                        ' the proration as a quantity of 0.
                        If Not row.Item((13 + 1) + (manualFICounter - 1)) Is DBNull.Value Then
                            qtyOut = CType(row.Item((13 + 1) + (manualFICounter - 1)), Decimal)
                        End If

                        ' The FI number is 1-based and converted to Byte, so more than 255 FI
                        ' columns would overflow.
                        proration.FoodItems(prorationFieldKey).PopulateProrationFoodItemFI(CType(manualFICounter, Byte), qtyOut)
                    Next

                End If

            Next

            'Step 14: Check if Family has mixed FIs
            '------------------------------------------------------------------------
            If manualFIs > 0 AndAlso scannedFIs > 0 Then
                familyHasMixedFIs = True
            End If
            'Step 15. Call Prorate method for foodItemCollection.
            '------------------------------------------------------------------------
            proration.Prorate(familyHasMixedFIs)

            'Step 16: Loop is started for the number of items being prorated.
            '------------------------------------------------------------------------
            prorationFieldKey = 0

            'Step 17a.
            'To move the new QtyOut values of the foods to the DataSet table.
            'First we set the Qty out field to ReadOnly= False. The reason is
            'because the prorate process makes Qty field ReadOnly = True when the
            'system generates an Rx. We also set all the Bpump_FieldX values to null
            '
            '-----------------------------------------------------------------------------------------
            'Step 18: Reverse the Qty out calculation from the DataSet
            '-----------------------------------------------------------------------------------------
            rxDataset.Tables(0).Columns(5).Expression = Nothing
            rxDataset.Tables(0).Columns(5).ReadOnly = False
            For Each row In rxDataset.Tables(0).Rows

                If Not row.RowState = DataRowState.Deleted Then
                    ' Step 17.Set the QtyOut in the dataset with the new QtyOut received
                    '          from the proration process.
                    '--------------------------------------------------------------------
                    Dim ItemNewQtyOut As Decimal = proration.FoodItems(prorationFieldKey).TotalQtyOut

                    row.Item(5) = ItemNewQtyOut

                    'Step 19 Remove individual Manual FI's from the Dataset
                    '------------------------------------------------------
                    For manualFICounter = 1 To numberOfFieldsToUpdate
                        ' FisForItem is zero-based while the counter starts at 1, hence the minus
                        ' one.
                        Dim newItemFIQtyOut As Decimal = proration.FoodItems(prorationFieldKey).FisForItem.Item(manualFICounter - 1)._qtyOut
                        ' A quantity of zero or less is stored as DBNull rather than 0, and ISNULL
                        ' in the Total expression still counts it as 0.
                        If newItemFIQtyOut <= 0 Then
                            row.Item((13 + 1) + (manualFICounter - 1)) = DBNull.Value
                        Else
                            row.Item((13 + 1) + (manualFICounter - 1)) = newItemFIQtyOut
                        End If
                    Next
                    prorationFieldKey += 1
                End If

            Next

            ' The FI column count is taken again here, after the quantity loop, and before any
            ' columns are removed.
            Dim priorUnallocatedManualFICount As Byte = CByte(rxDataset.Tables(0).Columns.Count - 13 - 1)

            ' Trailing FI columns beyond the prorated FI count are dropped from the end. For
            ' example, 20 columns hold 6 FI columns; if proration leaves 4 FIs, the last 2 are
            ' removed. When the prorated count is not lower, nothing is removed.
            For manualFICounter = 1 To (priorUnallocatedManualFICount - proration.ProratedNumberOfFIs)
                rxDataset.Tables(0).Columns.RemoveAt(rxDataset.Tables(0).Columns.Count - 1)
            Next

            Dim columnCount As Integer
            Dim manualCounter As Integer
            columnCount = rxDataset.Tables(0).Columns.Count
            columnCaption = String.Empty
            ' Surviving FI columns are renamed F1, F2 and so on from index 14 so the Total
            ' expression can refer to them by name. With 3 FI columns the expression becomes
            ' "ISNULL(F1, 0) + ISNULL(F2, 0) + ISNULL(F3, 0)".
            For manualCounter = 13 + 1 To columnCount - 1
                Dim columnNameCaption As String = "F" & (manualCounter - 13)
                rxDataset.Tables(0).Columns(manualCounter).Caption = columnNameCaption
                rxDataset.Tables(0).Columns(manualCounter).ColumnName = columnNameCaption
                If columnCaption.Equals(String.Empty) Then
                    columnCaption = "ISNULL(" & columnNameCaption & ", 0)"
                Else
                    columnCaption = columnCaption & " + ISNULL(" & columnNameCaption & ", 0)"
                End If
            Next

            'Mapping manual FI total column (resulting from Dynamic Column Generation) with BPumpFields_Total datasource column because
            ' value for this column is not updated in the dataset
            rxDataset.Tables(0).Columns("Total").Expression = columnCaption
        End Sub

#End Region
#End Region

    End Class

End Namespace
