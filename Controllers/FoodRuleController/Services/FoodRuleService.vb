Imports System.Globalization
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.Services

Namespace FoodRuleController.Services

    ''' <summary>
    ''' Serves the food package reference data of the tab-separated files in Data\ (FoodCategories, Products,
    ''' Containers, Rebates, Profiles, FoodChanges, Models, ModelItems, FoodRules, FoodRuleProducts,
    ''' ProfileFoodRules, FormulaMaximums; lines starting with # are comments). The files are read on first use.
    ''' </summary>
    Public Class FoodRuleService
        Implements IFoodRuleService

#Region "Declarations"

        ''' <summary>
        ''' One model Rx as read: its profile, name, default flag and full-package container quantities.
        ''' </summary>
        Private Class ModelData
            Public ProfileID As Guid
            Public Name As String
            Public DefaultModelIn As Boolean
            Public Items As New List(Of KeyValuePair(Of Guid, Decimal))
        End Class

        ''' <summary>
        ''' One food rule of one profile as read.
        ''' </summary>
        Private Class ProfileRuleData
            ''' <summary>
            ''' GetFoodRulesForProfile matches ProfileID and looks FoodRuleID up in both rule
            ''' dictionaries, so every rule named in ProfileFoodRules.txt must also appear in
            ''' FoodRules.txt.
            ''' </summary>
            Public ProfileID As Guid
            Public FoodRuleID As Guid
            ''' <summary>
            ''' Limits for the full, two-thirds and one-third packages. An empty field is read as 0.
            ''' </summary>
            Public MaxNr As Decimal
            Public Partial2Nr As Decimal
            Public Partial1Nr As Decimal
            ''' <summary>
            ''' Both bounds are inclusive and compared by day through InEffect.
            ''' </summary>
            Public EffectiveDt As Date
            Public EndDt As Date
        End Class

        ''' <summary>
        ''' Set only as Load's last step. If the first load throws part way, this stays False and
        ''' the next call reads every file again.
        ''' </summary>
        Private _loaded As Boolean
        ''' <summary>
        ''' Load fills these lists once and every call shares them. The public methods return new
        ''' ClientLists over these same objects, so changing an item is seen by every later caller.
        ''' </summary>
        Private _categories As List(Of cFoodCategoryReadOnly)
        Private _products As List(Of cProductReadOnly)
        Private _containers As List(Of cProdContainerReadOnly)
        Private _profiles As List(Of cPProfileReadOnly)
        ''' <summary>
        ''' The raw models are kept so that GetModelRxsForProfile can build fresh datasets on each
        ''' call.
        ''' </summary>
        Private _models As List(Of ModelData)
        ''' <summary>
        ''' Both are keyed by food rule ID: one holds the rule name, the other the container IDs
        ''' listed comma-separated in FoodRules.txt.
        ''' </summary>
        Private _ruleNames As Dictionary(Of Guid, String)
        Private _ruleContainers As Dictionary(Of Guid, List(Of Guid))
        Private _profileRules As List(Of ProfileRuleData)
        ''' <summary>
        ''' Rows of from age, to age, breastfeeding type, then the CONC, RTF and POWD maxima.
        ''' </summary>
        Private _formulaMaximums As List(Of Decimal())

        ''' <summary>
        ''' The order matches the maximum columns that follow the first three fields of a
        ''' FormulaMaximums row: CONC is row(3), RTF row(4) and POWD row(5).
        ''' </summary>
        Private Shared ReadOnly FormulaTypes() As String = {"CONC", "RTF", "POWD"}
        ''' <summary>
        ''' Each model's container IDs with their full-package quantities, kept in ModelItems.txt
        ''' order. That order becomes the row order of every package dataset BuildModel makes.
        ''' </summary>
        Private Const FullyFormulaFed As Integer = 1
        Private Const PartiallyBreastfed As Integer = 2

#End Region

#Region "IFoodRuleService"

        Public Function GetContainers(ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cProdContainerReadOnly) Implements IFoodRuleService.GetContainers
            Load(reload)
            ' A container needs status "A" and today's dates. Categories and products below are
            ' checked on dates only, and profiles on status only.
            Return New ClientList(Of cProdContainerReadOnly)(_containers.Where(Function(c) Not activeOnly OrElse IsActive(c)))
        End Function

        Public Function GetContainers(ByVal foodCategoryId As Guid, ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cProdContainerReadOnly) Implements IFoodRuleService.GetContainers
            Load(reload)
            ' This walks the category's products, so only containers that Load linked to a product
            ' appear. activeOnly filters the container, not its product, so the active containers
            ' of an ended product are still returned.
            Return New ClientList(Of cProdContainerReadOnly)(
                From p In _products Where p.FC_ID = foodCategoryId
                From c In p.cProdContainerReadOnlyList Where Not activeOnly OrElse IsActive(c)
                Select c)
        End Function

        Public Function GetFoodCategories(ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cFoodCategoryReadOnly) Implements IFoodRuleService.GetFoodCategories
            Load(reload)
            Return New ClientList(Of cFoodCategoryReadOnly)(_categories.Where(Function(c) Not activeOnly OrElse InEffect(c.EffectiveDtAsSaved, c.EndDtAsSaved, Date.Today)))
        End Function

        Public Function GetProduct(ByVal productId As Guid) As cProductReadOnly Implements IFoodRuleService.GetProduct
            ' This never reloads and ignores dates, so an existing Rx can still find an ended
            ' product.
            Load(False)
            ' Returns Nothing when no product has that ID.
            Return _products.Find(Function(p) p.ID = productId)
        End Function

        Public Function GetProducts(ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cProductReadOnly) Implements IFoodRuleService.GetProducts
            Load(reload)
            Return New ClientList(Of cProductReadOnly)(_products.Where(Function(p) Not activeOnly OrElse InEffect(p.EffectiveDtAsSaved, p.EndDtAsSaved, Date.Today)))
        End Function

        Public Function GetParticipantProfile(ByVal profileId As Guid) As cPProfileReadOnly Implements IFoodRuleService.GetParticipantProfile
            Load(False)
            Return _profiles.Find(Function(p) p.ID = profileId)
        End Function

        Public Function GetParticipantProfile(ByVal participantTypeCd As String, ByVal bfLevelCd As String, ByVal specialDietIn As Boolean, ByVal multiples As Boolean, ByVal ageMonths As Nullable(Of Byte)) As cPProfileReadOnly Implements IFoodRuleService.GetParticipantProfile
            Load(False)
            ' A special diet or multiples participant may take the plain profile; the reverse never happens.
            Dim candidates = From p In _profiles
                             Where p.Status = "A" AndAlso p.ParticipantTypeCd.IsEqual(participantTypeCd) AndAlso
                                   p.BFLevelCd.IsEqual(bfLevelCd) AndAlso AgeFits(p, ageMonths) AndAlso
                                   (p.SpecialDietIn = specialDietIn OrElse specialDietIn) AndAlso
                                   (p.MultiplesIn = multiples OrElse multiples)
                             Order By p.SpecialDietIn = specialDietIn Descending, p.MultiplesIn = multiples Descending
                             Select p
            ' Sorting each match flag descending puts True first, and special diet counts before
            ' multiples. Example: with both flags asked, profiles (diet only) and (multiples only)
            ' both fit, and the diet-only profile wins. With neither flag asked, only profiles
            ' without either flag pass the filter.
            Return candidates.FirstOrDefault()
        End Function

        Public Function GetParticipantProfiles(ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cPProfileReadOnly) Implements IFoodRuleService.GetParticipantProfiles
            Load(reload)
            ' Profiles are filtered on status only; a profile has no dates.
            Return New ClientList(Of cPProfileReadOnly)(_profiles.Where(Function(p) Not activeOnly OrElse p.Status = "A"))
        End Function

        Public Function GetFoodRulesForProfile(ByVal profileId As Guid, ByVal asOfDate As Date) As ClientList(Of cFoodRuleForProfile) Implements IFoodRuleService.GetFoodRulesForProfile
            Load(False)
            Dim rules As New ClientList(Of cFoodRuleForProfile)
            ' New rule objects are built on each call from the raw rows, so callers may change
            ' them.
            For Each row As ProfileRuleData In _profileRules
                ' A rule whose end date is the asked day still counts, because InEffect includes
                ' both ends.
                If row.ProfileID <> profileId OrElse Not InEffect(row.EffectiveDt, row.EndDt, asOfDate) Then Continue For
                Dim rule As New cFoodRuleForProfile
                rule.FoodRuleID = row.FoodRuleID
                ' The Dictionary indexer throws KeyNotFoundException for a rule missing from
                ' FoodRules.txt; it does not return Nothing.
                rule.Name = _ruleNames(row.FoodRuleID)
                rule.MaxConstraintNr = row.MaxNr
                rule.Partial2ConstraintNr = row.Partial2Nr
                rule.Partial1ConstraintNr = row.Partial1Nr
                ' Copies the rule's container IDs into new entries, so the shared list in
                ' _ruleContainers is never handed out.
                For Each containerId As Guid In _ruleContainers(row.FoodRuleID)
                    rule.cFoodInFoodRuleList.Add(New cFoodInFoodRule With {.ContainerID = containerId})
                Next
                rules.Add(rule)
            Next
            Return rules
        End Function

        Public Function GetModelRxsForProfile(ByVal profileId As Guid, ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cModelForProfile) Implements IFoodRuleService.GetModelRxsForProfile
            Load(reload)
            ' A model is as active as its profile.
            Dim profile As cPProfileReadOnly = GetParticipantProfile(profileId)
            Dim models As New ClientList(Of cModelForProfile)
            ' activeOnly checks only the profile's status, since a model carries none of its own.
            ' An unknown profile gives an empty list.
            If profile IsNot Nothing AndAlso (Not activeOnly OrElse profile.Status = "A") Then
                For Each data As ModelData In _models.Where(Function(m) m.ProfileID = profileId)
                    ' BuildModel makes new DataSets here. The models Load put in the profile's
                    ' cModelForProfileList are separate objects with their own datasets.
                    models.Add(BuildModel(data))
                Next
            End If
            Return models
        End Function

        Public Function GetDetailProducts(ByVal containerId As Guid, ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cDetailProductReadOnly) Implements IFoodRuleService.GetDetailProducts
            Load(reload)
            ' Each container stands for one item, in effect as long as the container, with the container's rebates.
            Dim details As New ClientList(Of cDetailProductReadOnly)
            ' At most one detail comes back. There is none when the container is unknown or
            ' filtered out.
            Dim container As cProdContainerReadOnly = _containers.Find(Function(c) c.ID = containerId)
            If container IsNot Nothing AndAlso (Not activeOnly OrElse IsActive(container)) Then
                Dim detail As New cDetailProductReadOnly
                detail.EffectiveDt = container.EffectiveDtAsSaved
                detail.EndDt = container.EndDtAsSaved
                For Each rebate As cFIRebateRateRO In container.cFIRebateRateROList
                    ' Rebates are copied into new objects, so the container's own rebate list is
                    ' not exposed through the detail.
                    detail.cUPCRebateRateROList.Add(New cUPCRebateRateRO With {.EffectiveDt = rebate.EffectiveDt, .EndDt = rebate.EndDt})
                Next
                details.Add(detail)
            End If
            Return details
        End Function

        Public Function GetFormulaMaxForBFType(ByVal ageMonths As Short, ByVal formulaTypeCd As String, ByVal bfType As Integer) As Double Implements IFoodRuleService.GetFormulaMaxForBFType
            Load(False)
            ' A formula type not in FormulaTypes gives index -1 and so a maximum of 0.
            Dim column As Integer = Array.FindIndex(FormulaTypes, Function(t) t.IsEqual(formulaTypeCd))
            If column < 0 Then Return 0
            For Each row As Decimal() In _formulaMaximums
                ' The first row whose inclusive age range holds the age and whose type matches
                ' wins, so file order settles overlaps. Example: age 5, "RTF", type 2 returns
                ' row(4) of the first row with row(0) ≤ 5 ≤ row(1) and row(2) = 2.
                If ageMonths >= row(0) AndAlso ageMonths <= row(1) AndAlso row(2) = bfType Then
                    Return row(3 + column)
                End If
            Next
            Return 0
        End Function

        Public Function IsWICFormulaLevelWithinRange(ByVal ageMonths As Short, ByVal formulaLevel As String, ByVal ounces As Short) As FormulaFeedingRange Implements IFoodRuleService.IsWICFormulaLevelWithinRange
            ' No Load call is needed here, because GetFormulaMaxForBFType loads first.
            Dim partialMax As Double = GetFormulaMaxForBFType(ageMonths, formulaLevel, PartiallyBreastfed)
            ' The fully formula fed amount is the full nutrition benefit, stated in liquid concentrate.
            Dim fullAmount As Double = GetFormulaMaxForBFType(ageMonths, "CONC", FullyFormulaFed)
            ' A partial maximum of 0 means an unknown type or an age with no row. It counts as
            ' full formula before the ounces are compared.
            If partialMax = 0 Then Return FormulaFeedingRange.FullFormula
            If ounces <= partialMax Then Return FormulaFeedingRange.Within
            ' Example with partialMax 400 and fullAmount 800: 400 is Within, 401 to 799 are
            ' OutSide, and 800 or more is FullFormula. When fullAmount is 0, anything over
            ' partialMax is FullFormula.
            If ounces < fullAmount Then Return FormulaFeedingRange.OutSide
            Return FormulaFeedingRange.FullFormula
        End Function

#End Region

#Region "Model Rx datasets"

        ''' <summary>
        ''' A model with its three package datasets built from the full-package quantities; the 2/3 and 1/3
        ''' packages are prorated container by container.
        ''' </summary>
        Private Function BuildModel(ByVal data As ModelData) As cModelForProfile
            Dim model As New cModelForProfile
            model.ProfileID = data.ProfileID
            model.Name = data.Name
            model.DefaultModelIn = data.DefaultModelIn
            ' Package amount 3 copies the file quantities. Amounts 2 and 1 go through
            ' ProratedQuantity.
            model.FullRxDataset = BuildPackage(data, 3)
            model.TwoThirdRxDataset = BuildPackage(data, 2)
            model.OneThirdRxDataset = BuildPackage(data, 1)
            Return model
        End Function

        ''' <summary>
        ''' The package dataset of a model for package amount 3 (full), 2 or 1, in the Rx food package layout:
        ''' one row per container, every quantity on FI 1 (one benefit line per food, as EBT issues), Total the
        ''' sum of the F columns.
        ''' </summary>
        Private Function BuildPackage(ByVal data As ModelData, ByVal pkgAmt As Byte) As DataSet
            ' The column names and types follow the Rx food package layout, which callers read by
            ' name.
            Dim table As New DataTable("FoodItems")
            table.Columns.Add("CategoryID", GetType(Guid))
            table.Columns.Add("CategoryDescription", GetType(String))
            table.Columns.Add("ItemID", GetType(Guid))
            table.Columns.Add("ItemDescription", GetType(String))
            table.Columns.Add("Month", GetType(String))
            ' Kept in a variable so its expression can be set after the rows are added.
            Dim total As DataColumn = table.Columns.Add("Total", GetType(Decimal))
            table.Columns.Add("Direct", GetType(Boolean))
            table.Columns.Add("CanDirect", GetType(Boolean))
            table.Columns.Add("UOM", GetType(String))
            table.Columns.Add("ContainerSizeCd", GetType(String))
            table.Columns.Add("MedDocID", GetType(Guid))
            table.Columns.Add("MedDocNr", GetType(Byte)).AllowDBNull = True
            table.Columns.Add("CVV", GetType(Boolean))
            table.Columns.Add("ContainerDuplicationNr", GetType(Long))
            table.Columns.Add("F1", GetType(Decimal))

            For Each item As KeyValuePair(Of Guid, Decimal) In data.Items
                ' Each item's container, that container's product and the product's category must
                ' all be loaded. A missing one gives Nothing, and the next member access throws.
                Dim container As cProdContainerReadOnly = _containers.Find(Function(c) c.ID = item.Key)
                Dim product As cProductReadOnly = _products.Find(Function(p) p.ID = container.Prod_ID)
                Dim category As cFoodCategoryReadOnly = _categories.Find(Function(c) c.ID = product.FC_ID)
                ' An unset cash value voucher flag counts as not cash value, so the quantity is
                ' prorated.
                Dim cvv As Boolean = category.CashValueVoucherIn.GetValueOrDefault()
                Dim row As DataRow = table.NewRow()
                row("CategoryID") = category.ID
                row("CategoryDescription") = category.Name
                row("ItemID") = container.ID
                row("ItemDescription") = container.FIDc
                row("Month") = "ALL "
                row("Direct") = False
                row("CanDirect") = container.DirectShipCandidateIn
                row("UOM") = product.UOMCd
                row("ContainerSizeCd") = container.ContainerSizeCd
                row("MedDocID") = Guid.Empty
                row("MedDocNr") = DBNull.Value
                row("CVV") = cvv
                row("ContainerDuplicationNr") = 0L
                row("F1") = If(pkgAmt = 3, item.Value, ProratedQuantity(item.Value, pkgAmt, container, product, cvv))
                table.Rows.Add(row)
            Next
            ' Total computes as F1, or 0 when F1 is null. F1 is the only F column, so Total equals
            ' F1 on every row.
            total.Expression = "ISNULL(F1, 0)"

            Dim package As New DataSet
            package.Tables.Add(table)
            ' AcceptChanges marks the new rows Unchanged, so a consumer that checks for changes
            ' sees no pending additions.
            package.AcceptChanges()
            Return package
        End Function

        ''' <summary>
        ''' A full-package quantity prorated to package amount 2 or 1 as food benefits proration does it: cash value
        ''' amounts stay whole; others are multiplied by the container's fraction and rounded away from zero to the
        ''' product's issuance unit, and at least one unit is kept unless the container prorates to zero.
        ''' </summary>
        Private Shared Function ProratedQuantity(ByVal quantity As Decimal, ByVal pkgAmt As Byte, ByVal container As cProdContainerReadOnly, ByVal product As cProductReadOnly, ByVal cvv As Boolean) As Decimal
            ' Cash value amounts keep the full-package quantity in the two-thirds and one-third
            ' packages.
            If cvv Then Return quantity
            ' Package amount 1 takes Prorate1Pct; any other amount, in practice 2, takes
            ' Prorate2Pct.
            Dim amount As Decimal = quantity * If(pkgAmt = 1, container.Prorate1Pct, container.Prorate2Pct)
            Dim unit As Decimal
            ' An unknown or empty issuance code falls back to whole units.
            Select Case product.DecimalBasedIssuanceCd
                Case "HALF" : unit = 0.5D
                Case "QRTR" : unit = 0.25D
                Case "TENS" : unit = 0.1D
                Case "HUND" : unit = 0.01D
                Case Else : unit = 1D
            End Select
            ' Dividing by the unit, rounding, then multiplying snaps the amount to the unit.
            ' Example: 3 × 0.6667 = 2.0001 with "HALF" gives 4.0002 → 4 → 2.0, and a midpoint such
            ' as 2.5 whole units becomes 3.
            amount = Math.Round(amount / unit, 0, MidpointRounding.AwayFromZero) * unit
            ' Example: 1 × 0.3333 rounds to 0 whole units and is raised to 1. Under "HALF" the
            ' floor is 0.5, since the kept minimum is one issuance unit.
            If amount <= 0 AndAlso Not container.ProrateToZeroIn Then amount = unit
            Return amount
        End Function

#End Region

#Region "Data files"

        ''' <summary>
        ''' Reads the data files on first use, or again when reload is set, and links the entities.
        ''' </summary>
        Private Sub Load(ByVal reload As Boolean)
            ' With reload set, every list is replaced. Objects handed out earlier keep the data
            ' they were read with.
            If _loaded AndAlso Not reload Then Return

            ' The read order matters: products before containers, containers before rebates,
            ' profiles before food changes, and all three entity lists before models. Each later
            ' file attaches its rows to objects from an earlier one.
            _categories = New List(Of cFoodCategoryReadOnly)
            For Each f As String() In ReadRows(DataFilePath("FoodCategories.txt"))
                _categories.Add(New cFoodCategoryReadOnly With {
                    .ID = New Guid(f(0)), .CategoryNr = Byte.Parse(f(1)), .Name = f(2), .FormulaIn = f(3) = "1",
                    .MedicalFoodIn = f(4) = "1", .ExemptInfantFormulaIn = f(5) = "1", .CashValueVoucherIn = f(6) = "1",
                    .EffectiveDtAsSaved = ToDate(f(7)), .EndDtAsSaved = ToDate(f(8))})
            Next

            _products = New List(Of cProductReadOnly)
            For Each f As String() In ReadRows(DataFilePath("Products.txt"))
                _products.Add(New cProductReadOnly With {
                    .ID = New Guid(f(0)), .FC_ID = New Guid(f(1)), .SubCategoryNr = Short.Parse(f(2)), .Name = f(3),
                    .SubCategoryDisplayNumberAndName = Short.Parse(f(2)).ToString("000") & " " & f(3),
                    .FormulaTypeCd = f(4), .UOMCd = f(5), .DecimalBasedIssuanceCd = f(6), .InfantFoodIn = f(7) = "1",
                    .MinimumIssuanceNr = ToDecimal(f(8)).GetValueOrDefault(), .MultiplierIssuanceNr = ToDecimal(f(9)),
                    .EffectiveDtAsSaved = ToDate(f(10)), .EndDtAsSaved = ToDate(f(11))})
            Next

            _containers = New List(Of cProdContainerReadOnly)
            For Each f As String() In ReadRows(DataFilePath("Containers.txt"))
                Dim container As New cProdContainerReadOnly With {
                    .ID = New Guid(f(0)), .Prod_ID = New Guid(f(1)), .FIDc = f(2),
                    .UnitsPerContainerNr = ToDecimal(f(3)).GetValueOrDefault(), .PreparedSizeNr = ToDecimal(f(4)),
                    .Prorate1Pct = ToDecimal(f(5)).GetValueOrDefault(), .Prorate2Pct = ToDecimal(f(6)).GetValueOrDefault(),
                    .ProrateToZeroIn = f(7) = "1", .AllowWithInfantIn = f(8) = "1", .CombineAverageIn = f(9) = "1",
                    .DirectShipCandidateIn = f(10) = "1", .ContainerSizeCd = f(11), .Status = f(12),
                    .EffectiveDtAsSaved = ToDate(f(13)), .EndDtAsSaved = ToDate(f(14))}
                _containers.Add(container)
                ' The container's product must be in Products.txt, because the Find result is used
                ' directly.
                _products.Find(Function(p) p.ID = container.Prod_ID).cProdContainerReadOnlyList.Add(container)
            Next

            For Each f As String() In ReadRows(DataFilePath("Rebates.txt"))
                Dim containerId As New Guid(f(0))
                ' The fields are container ID, effective date and an optional end date; an empty
                ' end date leaves the period open.
                _containers.Find(Function(c) c.ID = containerId).cFIRebateRateROList.Add(
                    New cFIRebateRateRO With {.EffectiveDt = ToDate(f(1)), .EndDt = ToNullableDate(f(2))})
            Next

            _profiles = New List(Of cPProfileReadOnly)
            For Each f As String() In ReadRows(DataFilePath("Profiles.txt"))
                _profiles.Add(New cPProfileReadOnly With {
                    .ID = New Guid(f(0)), .ParticipantTypeCd = f(1), .BFLevelCd = f(2),
                    .MinAgeMoNr = ToInteger(f(3)), .MaxAgeMoNr = ToInteger(f(4)), .SpecialDietIn = f(5) = "1",
                    .MultiplesIn = f(6) = "1", .CombineAverageIn = f(7) = "1", .FoodPackageSwitchIn = f(8) = "1", .Status = f(9)})
            Next

            For Each f As String() In ReadRows(DataFilePath("FoodChanges.txt"))
                Dim profileId As New Guid(f(0))
                ' The food change must name a profile already read from Profiles.txt.
                _profiles.Find(Function(p) p.ID = profileId).cFoodChangeList.Add(New cFoodChange With {
                    .PCon_ID = New Guid(f(1)), .ChangeTypeCd = f(2), .ChangeQt = ToDecimal(f(3)).GetValueOrDefault()})
            Next

            ' Keyed by the model ID in the first field, which ModelData does not keep. It only
            ' routes ModelItems rows to their model.
            Dim modelsById As New Dictionary(Of Guid, ModelData)
            _models = New List(Of ModelData)
            For Each f As String() In ReadRows(DataFilePath("Models.txt"))
                Dim data As New ModelData With {.ProfileID = New Guid(f(1)), .DefaultModelIn = f(2) = "1", .Name = f(3)}
                ' A repeated model ID throws, because Dictionary.Add rejects duplicate keys.
                modelsById.Add(New Guid(f(0)), data)
                _models.Add(data)
            Next
            For Each f As String() In ReadRows(DataFilePath("ModelItems.txt"))
                modelsById(New Guid(f(0))).Items.Add(New KeyValuePair(Of Guid, Decimal)(New Guid(f(1)), ToDecimal(f(2)).GetValueOrDefault()))
            Next
            For Each data As ModelData In _models
                ' This runs after categories, products and containers are read, since BuildModel
                ' looks up all three.
                _profiles.Find(Function(p) p.ID = data.ProfileID).cModelForProfileList.Add(BuildModel(data))
            Next

            _ruleNames = New Dictionary(Of Guid, String)
            _ruleContainers = New Dictionary(Of Guid, List(Of Guid))
            For Each f As String() In ReadRows(DataFilePath("FoodRules.txt"))
                Dim ruleId As New Guid(f(0))
                _ruleNames.Add(ruleId, f(1))
                ' Every comma-separated part must parse as a Guid, and a repeated rule ID throws
                ' in Add.
                _ruleContainers.Add(ruleId, f(2).Split(","c).Select(Function(id) New Guid(id)).ToList())
            Next

            For Each f As String() In ReadRows(DataFilePath("FoodRuleProducts.txt"))
                Dim productId As New Guid(f(1))
                ' The fields are rule ID, product ID and nutritional equivalent, and the product
                ' must already be loaded.
                _products.Find(Function(p) p.ID = productId).cFRProdReadOnlyList.Add(
                    New cFRProdReadOnly With {.FDR_ID = New Guid(f(0)), .NutritionalEqNr = ToDecimal(f(2)).GetValueOrDefault()})
            Next

            _profileRules = New List(Of ProfileRuleData)
            For Each f As String() In ReadRows(DataFilePath("ProfileFoodRules.txt"))
                _profileRules.Add(New ProfileRuleData With {
                    .ProfileID = New Guid(f(0)), .FoodRuleID = New Guid(f(1)), .MaxNr = ToDecimal(f(2)).GetValueOrDefault(),
                    .Partial2Nr = ToDecimal(f(3)).GetValueOrDefault(), .Partial1Nr = ToDecimal(f(4)).GetValueOrDefault(),
                    .EffectiveDt = ToDate(f(5)), .EndDt = ToDate(f(6))})
            Next

            ' Every field is read as a Decimal, with empty fields becoming 0, so each row is age
            ' range, type and the three maxima.
            _formulaMaximums = ReadRows(DataFilePath("FormulaMaximums.txt")).Select(Function(f) f.Select(Function(v) ToDecimal(v).GetValueOrDefault()).ToArray()).ToList()
            _loaded = True
        End Sub

        Private Shared Function ToDate(ByVal value As String) As Date
            ' Only the exact year-month-day pattern is accepted, read with the invariant culture.
            Return Date.ParseExact(value, "yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function

        Private Shared Function ToNullableDate(ByVal value As String) As Nullable(Of Date)
            ' An empty field means no date, as for an open rebate end.
            If String.IsNullOrEmpty(value) Then Return Nothing
            Return ToDate(value)
        End Function

        Private Shared Function ToDecimal(ByVal value As String) As Nullable(Of Decimal)
            ' Uses the invariant culture, so the decimal separator in the files is a period
            ' whatever the machine's culture.
            If String.IsNullOrEmpty(value) Then Return Nothing
            Return Decimal.Parse(value, CultureInfo.InvariantCulture)
        End Function

        Private Shared Function ToInteger(ByVal value As String) As Nullable(Of Integer)
            If String.IsNullOrEmpty(value) Then Return Nothing
            Return Integer.Parse(value)
        End Function

#End Region

#Region "Helpers"

        Private Shared Function InEffect(ByVal effectiveDt As Date, ByVal endDt As Date, ByVal asOf As Date) As Boolean
            ' Both ends are inclusive and the time of day is dropped. A row ending on the asked
            ' day is still in effect.
            Return effectiveDt.Date <= asOf.Date AndAlso endDt.Date >= asOf.Date
        End Function

        Private Shared Function IsActive(ByVal container As cProdContainerReadOnly) As Boolean
            ' Unlike categories and products, a container must also have status "A".
            Return container.Status = "A" AndAlso InEffect(container.EffectiveDtAsSaved, container.EndDtAsSaved, Date.Today)
        End Function

        ''' <summary>
        ''' True when the age lies within the profile's bounds; no age fits only a profile without bounds.
        ''' </summary>
        Private Shared Function AgeFits(ByVal profile As cPProfileReadOnly, ByVal ageMonths As Nullable(Of Byte)) As Boolean
            ' Example: an unknown age fits only a profile with both bounds empty. Age 4 fits
            ' bounds 0 to 5, or a profile with only a minimum of 1.
            If Not ageMonths.HasValue Then Return Not profile.MinAgeMoNr.HasValue AndAlso Not profile.MaxAgeMoNr.HasValue
            Return (Not profile.MinAgeMoNr.HasValue OrElse ageMonths.Value >= profile.MinAgeMoNr.Value) AndAlso
                   (Not profile.MaxAgeMoNr.HasValue OrElse ageMonths.Value <= profile.MaxAgeMoNr.Value)
        End Function

#End Region

    End Class

End Namespace
