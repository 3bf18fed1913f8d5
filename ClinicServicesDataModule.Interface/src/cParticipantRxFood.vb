' Adds food-package logic to the participant prescription object. It packs per-package quantities
' into each product container's duplication number, copies the state prescription and
' food-instrument lists into a benefit dataset entity, and removes default containers. Private
' helpers read system parameters through SystemParameterService, and most cache the answer in
' instance fields so later calls skip the lookup. The public verification overloads differ only in
' where the profile ID stored in _pProIDForVerify comes from and whether a direct-ship check
' follows, and each then calls the same five-argument VerifyFoodPackage.
' ExclBFFirstAvailableFoodDate works out a start date and GetFallbackProfile picks a profile from
' the food rule data.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation.PolicyInjection
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.ContainerDefinition
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.Services
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities
Imports TALMEBEX.SystemParameterController.Interface.Services
Imports System.Collections.Generic
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.WICExtensions

Partial Public Class cParticipantRX
    Inherits cWICBusinessObject

#Region "Declarations"

#End Region

#Region "2000 Constructors"
#End Region

#Region "3000 Properties"

#Region "3200 Related Items"

#End Region

#End Region

#Region "Methods"

#Region "Food Package Verify and Deliver"

    ''' <summary>
    ''' Folds one package dataset into the containers' ContainerDuplicationNr. pkgAmt sets the bit
    ''' position: 1 overwrites the value with the package sum shifted 32 bits, 2 adds it shifted 16
    ''' bits, and 3 adds it unshifted. The public overload calls 1, 2 and 3 in that order, which
    ''' leaves three fields packed in one Int64. A Nothing dataset is ignored, and only the first
    ''' table is read.
    ''' </summary>
    Private Sub AssignDuplicationContainerNr(ByVal ds As DataSet, ByVal pkgAmt As Byte)
        If ds IsNot Nothing Then
            ' This list is local to the call, so each container is matched to at most one row per
            ' dataset. Each row claims the first unprocessed container that matches it.
            Dim processedCproRxList As New ClientList(Of cParticipantRXProdContainer)
            Dim isMatchFound As Boolean
            For Each Row As DataRow In ds.Tables(0).Rows
                For Each prodContainer As cParticipantRXProdContainer In cParticipantRxProdContainerList
                    If Not processedCproRxList.Contains(prodContainer) Then
                        isMatchFound = False

                        Dim containerDuplicationNr As Int64 = 0

                        ' Matching uses the number saved before any earlier pass changed it. A
                        ' container already rewritten by the one-third pass therefore still
                        ' matches rows in the two-thirds and full datasets, which carry the
                        ' original number. If both values are Nothing the number stays 0.
                        If prodContainer.OldContainerDuplicationNr IsNot Nothing Then
                            containerDuplicationNr = prodContainer.OldContainerDuplicationNr
                        ElseIf prodContainer.ContainerDuplicationNr IsNot Nothing Then
                            containerDuplicationNr = prodContainer.ContainerDuplicationNr
                        End If

                        If CBool(prodContainer.PCon_ID.Equals(Row("ItemID"))) AndAlso containerDuplicationNr = Row("ContainerDuplicationNr") Then
                            isMatchFound = True

                            Dim pkgDuplicationNr As Int64 = 0
                            ' Builds a weighted sum of the F-columns: the digits after F give the
                            ' weight and the cell gives the count, with nulls skipped. Example: F1
                            ' = 2 and F3 = 1 give 1*2 + 3*1 = 5, and with pkgAmt 2 that adds 5 <<
                            ' 16 = 327680.
                            For Each column As DataColumn In ds.Tables(0).Columns
                                If column.ColumnName.StartsWith("F") Then
                                    ' Every column whose name starts with F must end in a number
                                    ' from 0 to 255, or Convert.ToByte throws.
                                    Dim pkgNr As Byte = Convert.ToByte(column.ColumnName.Substring(1))
                                    If Not Row(column.ColumnName).Equals(DBNull.Value) Then
                                        pkgDuplicationNr += (pkgNr * Row(column.ColumnName))
                                    End If
                                End If
                            Next

                            Select Case pkgAmt
                                Case 3
                                    ' The pre-change value is saved only once, so later passes
                                    ' keep comparing against the original number.
                                    If prodContainer.OldContainerDuplicationNr Is Nothing Then
                                        prodContainer.OldContainerDuplicationNr = prodContainer.ContainerDuplicationNr
                                    End If
                                    prodContainer.ContainerDuplicationNr = prodContainer.ContainerDuplicationNr.Value + pkgDuplicationNr
                                Case 2
                                    If prodContainer.OldContainerDuplicationNr Is Nothing Then
                                        prodContainer.OldContainerDuplicationNr = prodContainer.ContainerDuplicationNr
                                    End If
                                    prodContainer.ContainerDuplicationNr = prodContainer.ContainerDuplicationNr.Value + (pkgDuplicationNr << 16)
                                Case 1
                                    If prodContainer.OldContainerDuplicationNr Is Nothing Then
                                        prodContainer.OldContainerDuplicationNr = prodContainer.ContainerDuplicationNr
                                    End If
                                    ' This replaces the value rather than adding to it, which is
                                    ' why the one-third pass must run first. Running it later
                                    ' would discard the two-thirds and full parts.
                                    prodContainer.ContainerDuplicationNr = (pkgDuplicationNr << 32)
                            End Select

                            ' Leaving the inner loop after a match lets the next row look for its
                            ' own container.
                            If isMatchFound Then
                                processedCproRxList.Add(prodContainer)
                                Exit For
                            End If
                        End If
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the three passes in the fixed order one-third, two-thirds, full, which the packing of
    ''' ContainerDuplicationNr depends on.
    ''' </summary>
    Public Sub AssignDuplicationContainerNr()

        AssignDuplicationContainerNr(OneThirdRxFoodPackage, 1)
        AssignDuplicationContainerNr(TwoThirdRxFoodPackage, 2)
        AssignDuplicationContainerNr(RxFoodPackage, 3)

    End Sub

    ''' <summary>
    ''' Copies the stored state prescriptions and food-instrument lists into the entity in the order
    ''' full, two-thirds, one-third, skipping any that is Nothing or empty. The entity's lists are
    ''' appended to and not cleared, so calling this twice adds the items twice.
    ''' </summary>
    Public Sub ParseRXFoodPackageDataset(ByVal entity As cBenefitFamilyDatasetEntity)
        If Not _stateRx Is Nothing Then
            entity.cStateRxList.Add(_stateRx)
        End If
        If Not _stateFIList Is Nothing AndAlso _stateFIList.Count > 0 Then
            entity.cStateFIList.AddRange(_stateFIList)
        End If
        If Not _twoThirdStateRx Is Nothing Then
            entity.cStateRxList.Add(_twoThirdStateRx)
        End If
        If Not _twoThirdStateFIList Is Nothing AndAlso _twoThirdStateFIList.Count > 0 Then
            entity.cStateFIList.AddRange(_twoThirdStateFIList)
        End If
        If Not _oneThirdStateRx Is Nothing Then
            entity.cStateRxList.Add(_oneThirdStateRx)
        End If
        If Not _oneThirdStateFIList Is Nothing AndAlso _oneThirdStateFIList.Count > 0 Then
            entity.cStateFIList.AddRange(_oneThirdStateFIList)
        End If
    End Sub

    ''' <summary>
    ''' Removes containers whose odd/even code is empty or ALL, compared after trimming and
    ''' upper-casing. Direct-ship containers and those linked to a non-empty medical document ID are
    ''' always kept. Previously saved containers also go into
    ''' cParticipantRxProdContainerDeletedList, while new ones are simply dropped.
    ''' </summary>
    Public Sub DeleteDefaultParticipantRxProdContainers()
        Dim remove As New ClientList(Of cParticipantRXProdContainer)

        For Each pconRx As cParticipantRXProdContainer In cParticipantRxProdContainerList
            If Not pconRx.DirectShipIn Is Nothing AndAlso pconRx.DirectShipIn Then
                Continue For
            ElseIf Not pconRx.MedDoc_ID Is Nothing AndAlso pconRx.MedDoc_ID <> Guid.Empty Then
                Continue For
            ElseIf String.IsNullOrEmpty(pconRx.OddEvenCd) OrElse pconRx.OddEvenCd.Trim.ToUpper = "ALL" Then
                If Not pconRx.isNew Then
                    cParticipantRxProdContainerDeletedList.Add(pconRx)
                End If
                remove.Add(pconRx)
            End If
        Next

        ' Removal waits until the scan ends, so the list is not changed while it is being
        ' enumerated.
        For Each r As cParticipantRXProdContainer In remove
            cParticipantRxProdContainerList.Remove(r)
        Next

        remove.Clear()
    End Sub

    'CMS 1.2 --begin
    Private Function ExistingRow(ByRef Dt As DataTable, ByRef foodItem As cFIFoodItem) As DataRow
        ' Returns the first row whose CategoryID and ItemID equal the food item's FoodCategoryID
        ' and ContainerID, or Nothing when no row matches.
        Dim existingRowT As DataRow = Nothing

        For Each row As DataRow In Dt.Rows
            If row("CategoryID").Equals(foodItem.FoodCategoryID) AndAlso row("ItemID").Equals(foodItem.ContainerID) Then
                existingRowT = row
                Exit For
            End If
        Next
        Return existingRowT
    End Function
    ''' <summary>
    ''' True when System.FoodBenefitDeliveryMethod is FI. The answer is cached in _fiDeliveryMethod,
    ''' so the parameter is read once per object.
    ''' </summary>
    Private Function FIDeliveryMethod() As Boolean
        If Not _fiDeliveryMethod.HasValue Then
            Dim sysParamService As ISystemParameterService = New TALMEBEX.SystemParameterController.Services.SystemParameterService
            Dim sysParam As cSystemParameter = sysParamService.GetSystemParameter("System.FoodBenefitDeliveryMethod")
            If sysParam.CharacterValue.IsEqual("FI") Then
                _fiDeliveryMethod = True
            Else
                _fiDeliveryMethod = False
            End If
        End If

        Return _fiDeliveryMethod.Value
    End Function
    ''' <summary>
    ''' Returns YES or NO from FI.ProrateAllowed. A non-blank value gives YES only if it reads yes
    ''' after trimming trailing spaces and lower-casing, and a missing or blank parameter also gives
    ''' YES. The cache is never left blank, so the lookup happens once.
    ''' </summary>
    Private Function AllowProration() As String
        If _allowProration Is Nothing OrElse String.IsNullOrWhiteSpace(_allowProration) Then
            Dim sysParamService As ISystemParameterService = New TALMEBEX.SystemParameterController.Services.SystemParameterService
            Dim sysParam As cSystemParameter = sysParamService.GetSystemParameter("FI.ProrateAllowed")
            If Not sysParam Is Nothing AndAlso Not String.IsNullOrWhiteSpace(sysParam.CharacterValue) Then
                If sysParam.CharacterValue.TrimEnd().ToLower() <> "yes" Then
                    _allowProration = "NO"
                Else
                    _allowProration = "YES"
                End If
            Else
                _allowProration = "YES"
            End If
        End If

        Return _allowProration
    End Function
    ''' <summary>
    ''' False only when Food.FormulaMixedFIs is exactly No, with the same case. Any other value
    ''' gives True, and the result is cached after the first read.
    ''' </summary>
    Private Function MixedFI() As Boolean
        If Not _mixedFI.HasValue Then
            Dim sysParamService As ISystemParameterService = New TALMEBEX.SystemParameterController.Services.SystemParameterService
            Dim s As String = sysParamService.GetSystemParameter("Food.FormulaMixedFIs").CharacterValue
            If s = "No" Then
                _mixedFI = False
            Else
                _mixedFI = True
            End If
        End If

        Return _mixedFI.Value
    End Function

    ''' <summary>
    ''' Not cached: every call queries Food.InfantExtraOuncesFormulaNoBF, and the result is zero
    ''' when the parameter has no decimal value.
    ''' </summary>
    Private Function InfantExtraOuncesFormulaNoBF() As Decimal
        Dim extraOunces As Decimal = Decimal.Zero
        Dim sysParamService As ISystemParameterService = New TALMEBEX.SystemParameterController.Services.SystemParameterService
        Dim param As cSystemParameter = sysParamService.GetSystemParameter("Food.InfantExtraOuncesFormulaNoBF")
        If param.DecimalValue.HasValue Then
            extraOunces = param.DecimalValue.Value
        End If

        Return extraOunces
    End Function

    ''' <summary>
    ''' Same as the NoBF variant but reads Food.InfantExtraOuncesFormulaPartBF, again on every call.
    ''' </summary>
    Private Function InfantExtraOuncesFormulaPartBF() As Decimal
        Dim extraOunces As Decimal = Decimal.Zero
        Dim sysParamService As ISystemParameterService = New TALMEBEX.SystemParameterController.Services.SystemParameterService
        Dim param As cSystemParameter = sysParamService.GetSystemParameter("Food.InfantExtraOuncesFormulaPartBF")
        If param.DecimalValue.HasValue Then
            extraOunces = param.DecimalValue.Value
        End If

        Return extraOunces
    End Function

    ''' <summary>
    ''' Reads the line limit from FI.LinestoPrintonFIMaxNumber under FI delivery, or from
    ''' EBT.FoodSubcatMaxNumber otherwise. A parameter without an integer value yields 0, and that 0
    ''' is cached like any other result.
    ''' </summary>
    Private Function MaxFILines() As Integer
        If Not _maxFILines.HasValue Then
            Dim maxLines As Integer = 0
            Dim sysParamService As New TALMEBEX.SystemParameterController.Services.SystemParameterService
            Dim sysParamCode As String = String.Empty
            If FIDeliveryMethod() Then
                sysParamCode = "FI.LinestoPrintonFIMaxNumber"
            Else
                sysParamCode = "EBT.FoodSubcatMaxNumber"
            End If
            Dim fILinesPrintOnFI As cSystemParameter = CType(sysParamService, ISystemParameterService).GetSystemParameter(sysParamCode)
            If fILinesPrintOnFI.IntegerValue.HasValue Then
                maxLines = fILinesPrintOnFI.IntegerValue.Value
            End If

            _maxFILines = maxLines
        End If

        Return _maxFILines.Value
    End Function

    ''' <summary>
    ''' For a participant whose isAllowedRxIn is false, returns the first issuance date on which the
    ''' participant is at least six months old. It returns Nothing when the participant is allowed,
    ''' or when there is no birth date.
    ''' </summary>
    Private Function ExclBFFirstAvailableFoodDate(ByVal part As cParticipant) As Date?
        Dim firstAvailableFoodDt As Date? = Nothing
        'For Exclusively Breast-Feeding, prorated from date was participant's 6-month (if eligible) or 5-month birthday
        If Not part.isAllowedRxIn Then
            'Get system param ‘FI.FoodIssuanceCycle’.
            'IF ‘FI.FoodIssuanceCycle’ = ‘Calendar’ then prorate from the 1st of the month, ELSE from the Floating Date of Issuance.
            Dim floatingDtOfIssue As Date
            Dim sysParamService As ISystemParameterService = New TALMEBEX.SystemParameterController.Services.SystemParameterService
            Dim param As cSystemParameter = sysParamService.GetSystemParameter("FI.FoodIssuanceCycle")
            If UCase(param.CharacterValue) = "CALENDAR" Then
                floatingDtOfIssue = New Date(Today.Year, Today.Month, 1)
            Else
                Dim floatingfloatDayToUse As Integer = part.FamilyMember.BenefitFamily.FamilyFloatingDayToUse
                If floatingfloatDayToUse > 0 Then
                    ' A floating day later than today means this cycle began last month, and the
                    ' day is clamped to that month's length. Example: on March 10 with day 31, the
                    ' start is February 28 (29 in a leap year).
                    If floatingfloatDayToUse > Today.Day Then
                        Dim prevMonth As Date = New Date(Today.Year, Today.Month, 1).AddMonths(-1)
                        floatingDtOfIssue = New Date(prevMonth.Year, prevMonth.Month, Math.Min(floatingfloatDayToUse, Date.DaysInMonth(prevMonth.Year, prevMonth.Month)))
                    Else
                        floatingDtOfIssue = New Date(Today.Year, Today.Month, floatingfloatDayToUse)
                    End If
                Else
                    ' A floating day of 0 or less falls back to today's date.
                    floatingfloatDayToUse = Today.Day
                    floatingDtOfIssue = New Date(Today.Year, Today.Month, floatingfloatDayToUse)
                End If
            End If
            If part.BirthDtDate.HasValue Then
                Dim partAge As Integer = part.CalculateAgeInMonths(part.BirthDtDate, floatingDtOfIssue)

                ' Steps forward one whole month at a time until the age reaches six months.
                ' AddMonths clamps the day in short months, and the loop carries the clamped day
                ' forward.
                Do While partAge < 6
                    floatingDtOfIssue = floatingDtOfIssue.AddMonths(1)

                    partAge = part.CalculateAgeInMonths(part.BirthDtDate, floatingDtOfIssue)
                Loop
                firstAvailableFoodDt = floatingDtOfIssue
            End If
        End If

        Return firstAvailableFoodDt
    End Function

    'CMS 1.2 --conclude 
    ''' <summary>
    ''' Verify food package
    ''' </summary>
    ''' <param name="part"></param>
    ''' <param name="alerts"></param>
    ''' <param name="pProfile"></param>
    ''' <param name="useProfileFallback"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VerifyFoodPackage(ByRef part As cParticipant, ByRef alerts As ClientList(Of Custom.Alert), ByVal pProfile As cPProfileReadOnly, ByVal useProfileFallback As Boolean, Optional ByVal firstUseDt As Date? = Nothing, Optional ByVal lastUseDt As Date? = Nothing) As Boolean
        ' Stores the chosen profile ID, or Nothing, in _pProIDForVerify before delegating. Every
        ' overload overwrites this field, so it holds only the latest call's profile.
        If Not pProfile Is Nothing Then
            _pProIDForVerify = pProfile.ID
        Else
            _pProIDForVerify = Nothing
        End If

        Return VerifyFoodPackage(part, alerts, useProfileFallback, firstUseDt, lastUseDt)
    End Function

    ''' <summary>
    ''' Verify food package for direct shipment
    ''' </summary>
    ''' <param name="part"></param>
    ''' <param name="alerts"></param>
    ''' <param name="parts"></param>
    ''' <param name="pProfile"></param>
    ''' <param name="useProfileFallback"></param>
    ''' <param name="firstUseDt"></param>
    ''' <param name="lastUseDt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VerifyFoodPackage(ByRef part As cParticipant, ByRef alerts As ClientList(Of Custom.Alert), ByVal pProfile As cPProfileReadOnly, ByVal parts As ClientList(Of cParticipant), ByVal useProfileFallback As Boolean, Optional ByVal firstUseDt As Date? = Nothing, Optional ByVal lastUseDt As Date? = Nothing) As Boolean
        If Not pProfile Is Nothing Then
            _pProIDForVerify = pProfile.ID
        Else
            _pProIDForVerify = Nothing
        End If

        ' The general check always runs. The direct-ship check runs only when both dates are
        ' given, and both checks receive the same alerts list. A failure in either makes the
        ' result False.
        Dim pkgSuccess As Boolean = VerifyFoodPackage(part, alerts, useProfileFallback, firstUseDt, lastUseDt)
        If firstUseDt.HasValue AndAlso lastUseDt.HasValue Then
            If Not VerifyFoodPackageForDirectShip(part, alerts, parts, firstUseDt.Value, lastUseDt.Value) Then
                pkgSuccess = False
            End If
        End If

        Return pkgSuccess
    End Function

    ''' <summary>
    ''' Verify food package without input of ProfileId
    ''' </summary>
    ''' <param name="part"></param>
    ''' <param name="alerts"></param>
    ''' <param name="firstUseDt"></param>
    ''' <param name="lastUseDt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VerifyExistingFoodPackage(ByRef part As cParticipant, ByRef alerts As ClientList(Of Custom.Alert), ByVal useProfileFallback As Boolean, Optional ByVal firstUseDt As Date? = Nothing, Optional ByVal lastUseDt As Date? = Nothing) As Boolean
        ' Uses the prescription's own PPro_ID instead of a supplied profile.
        _pProIDForVerify = Me.PPro_ID
        Return VerifyFoodPackage(part, alerts, useProfileFallback, firstUseDt, lastUseDt)
    End Function

    ''' <summary>
    ''' Verify food package for direct shipment
    ''' </summary>
    ''' <param name="part"></param>
    ''' <param name="alerts"></param>
    ''' <param name="parts"></param>
    ''' <param name="firstUseDt"></param>
    ''' <param name="lastUseDt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VerifyExistingFoodPackage(ByRef part As cParticipant, ByRef alerts As ClientList(Of Custom.Alert), ByVal parts As ClientList(Of cParticipant), ByVal useProfileFallback As Boolean, Optional ByVal firstUseDt As Date? = Nothing, Optional ByVal lastUseDt As Date? = Nothing) As Boolean
        ' Same flow as the direct-ship overload that takes a profile, but uses this prescription's
        ' PPro_ID.
        _pProIDForVerify = Me.PPro_ID
        Dim pkgSuccess As Boolean = VerifyFoodPackage(part, alerts, useProfileFallback, firstUseDt, lastUseDt)
        If firstUseDt.HasValue AndAlso lastUseDt.HasValue Then
            If Not VerifyFoodPackageForDirectShip(part, alerts, parts, firstUseDt.Value, lastUseDt.Value) Then
                pkgSuccess = False
            End If
        End If

        Return pkgSuccess
    End Function

    ''' <summary>
    ''' Returns the first profile from GetParticipantProfiles(True, False) whose type, BF level and
    ''' special-diet flag match and whose MinAgeMoNr and MaxAgeMoNr equal minAge and maxAge, or
    ''' Nothing if none does. No return type is declared, so the function returns Object.
    ''' </summary>
    Private Function GetFallbackProfile(ByVal partType As String, ByVal bfLevelCd As String, ByVal specialDietIn As Boolean, ByVal minAge As Integer, ByVal maxAge As Integer)
        Dim pProfile As cPProfileReadOnly = Nothing
        Dim pProfiles As ClientList(Of cPProfileReadOnly) = _foodRuleService.GetParticipantProfiles(True, False)
        For Each p As cPProfileReadOnly In pProfiles
            Dim ageMatched As Boolean? = False
            If Not p.ParticipantTypeCd.IsEqual(partType) OrElse Not p.BFLevelCd.IsEqual(bfLevelCd) OrElse p.SpecialDietIn <> specialDietIn Then
                ageMatched = False
            ElseIf p.MinAgeMoNr Is Nothing Then
                ageMatched = Nothing
            Else
                ageMatched = (p.MinAgeMoNr = minAge)
            End If

            ' A profile with no MinAgeMoNr enters this block with ageMatched Nothing, but the
            ' HasValue test below then rejects it. A Nothing MaxAgeMoNr makes GetValueOrDefault
            ' return False, so only profiles with both bounds set and equal to the arguments can
            ' be chosen.
            If Not ageMatched.HasValue OrElse ageMatched Then
                Dim maxAgeMatched As Boolean?
                If p.MaxAgeMoNr Is Nothing Then
                    maxAgeMatched = Nothing
                Else
                    maxAgeMatched = (p.MaxAgeMoNr = maxAge)
                End If

                If maxAgeMatched.GetValueOrDefault() AndAlso ageMatched.HasValue Then
                    pProfile = p
                    Exit For
                End If
            End If
        Next
        Return pProfile
    End Function

#End Region


#End Region

End Class
