' Exposes flags for EBT changes, builds a JSON demographic payload for HIE from the current
' participant and the family's physical address, and decides whether a special-diet prescription
' gets a profile fallback. The JSON builder reads the shared BenefitFamily and CurrentParticipant
' state. The fallback check first reads a system parameter, then looks up the fallback for the
' given age.
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.ProfileFallbackController.Interface.Services
Imports TALMEBEX.SystemParameterController.Interface.Services
Imports Newtonsoft.Json.Linq

Namespace Services

    Partial Public Class ClinicServicesDataModuleService
        Implements IClinicServicesDataModuleService, IDisposable

#Region "ClinicServicesDataModuleService Variables"

        ''' <summary>
        ''' The setter only stores the value and has no other side effects.
        ''' </summary>
        Public Overloads Property OnlineEBTModificationsMade As Boolean Implements IClinicServicesDataModuleService.OnlineEBTModificationsMade
            Get
                Return _onlineEBTModificationsMade
            End Get
            Set(value As Boolean)
                _onlineEBTModificationsMade = value
            End Set
        End Property

#End Region

#Region "Properties"

        ''' <summary>
        ''' Read-only only stops the field from being replaced; callers get the same list instance
        ''' and can add or remove IDs in it.
        ''' </summary>
        Public ReadOnly Property IncFamilyEBTChange() As List(Of Guid) Implements IClinicServicesDataModuleService.IncFamilyEBTChange
            Get
                Return _incFamilyEBTChange
            End Get
        End Property

#End Region

#Region "IDisposable Support"

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' This branch has no cleanup, so a call only marks the object as disposed, and later
            ' calls just set the flag again.
            If Not Me.disposedValue Then
            End If
            Me.disposedValue = True

        End Sub


        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            ' Finalization is suppressed after disposal, following the standard dispose pattern.
            GC.SuppressFinalize(Me)
        End Sub

#End Region 'IDisposable Support

#Region "HIEDemoAPIService"

        ''' <summary>
        ''' Returns an empty string when the family, the participant or the current physical address
        ''' is missing, so callers must treat empty as nothing to send.
        ''' </summary>
        Function PrepareParticipantDemograhicsForHIE() As String Implements IClinicServicesDataModuleService.PrepareParticipantDemograhicsForHIE
            Dim jsonData As String = String.Empty
            If Not BenefitFamily Is Nothing AndAlso Not CurrentParticipant Is Nothing AndAlso Not BenefitFamily.CurrentPhysicalAddress Is Nothing Then
                ' The anonymous type's property names become the JSON keys. Address2, AptNum and
                ' POBox are turned into empty strings when null, while other fields such as
                ' MiddleName are passed through as they are.
                jsonData = JObject.FromObject(New With {.ParticipantID = CurrentParticipant.FamilyMember.FFMemberID,
                                                        .FirstName = CurrentParticipant.FirstName,
                                                        .MiddleName = CurrentParticipant.MiddleName,
                                                        .LastName = CurrentParticipant.LastName,
                                                        .NameSuffix = CurrentParticipant.LastNameSuffix,
                                                        .BirthDt = New DateTimeOffset(CurrentParticipant.BirthDt.GetDateOnly().Value),
                                                        .AreaCode = BenefitFamily.HomePhoneAreaCd,
                                                        .PhoneNumber = BenefitFamily.HomePhoneNr,
                                                        .Address1 = BenefitFamily.CurrentPhysicalAddress.StreetAddrLine1,
                                                        .Address2 = IIf(BenefitFamily.CurrentPhysicalAddress.StreetAddrLine2 Is Nothing, String.Empty, BenefitFamily.CurrentPhysicalAddress.StreetAddrLine2),
                                                        .AptNum = IIf(BenefitFamily.CurrentPhysicalAddress.Apartment Is Nothing, String.Empty, BenefitFamily.CurrentPhysicalAddress.Apartment),
                                                        .POBox = IIf(BenefitFamily.CurrentPhysicalAddress.POBox Is Nothing, String.Empty, BenefitFamily.CurrentPhysicalAddress.POBox),
                                                        .City = BenefitFamily.CurrentPhysicalAddress.City,
                                                        .State = BenefitFamily.CurrentPhysicalAddress.State,
                                                        .Zip = BenefitFamily.CurrentPhysicalAddress.ZipCode,
                                                        .ZipPlus4 = BenefitFamily.CurrentPhysicalAddress.ZipPlus4,
                                                        .County = BenefitFamily.CurrentPhysicalAddress.CountyNm}).ToString
            End If

            Return jsonData

        End Function

#End Region

#Region "Profile Fallback"

        Public Function CheckForProfileFallback(age As Integer, rx As cParticipantRX) As Integer? Implements IClinicServicesDataModuleService.CheckForProfileFallback
            Dim ret As Integer?
            ret = Nothing
            ' Both the system parameter and the prescription's special-diet flag must be set
            ' before any food item is checked.
            If ProfileFallbackNeeded AndAlso rx.SpecialDietIn Then
                ' This finds Nothing only when every item's category is 21, 31 or 41, or the list
                ' is empty. Categories {21, 41} go on to the lookup, but {21, 5} stop at 5.
                If rx.FIFoodItem.FirstOrDefault(Function(f) f.CategoryNr <> 21 AndAlso f.CategoryNr <> 31 AndAlso f.CategoryNr <> 41) Is Nothing Then
                    Dim ageProfileFallback = _profileFallbackService.GetProfileFallback(age)
                    ' Both tuple values must be non-negative. A result of (3, 7) returns 7, while
                    ' (-1, 7) leaves ret as Nothing.
                    If (ageProfileFallback.Item1 >= 0 And ageProfileFallback.Item2 >= 0) Then
                        'Found a valid profile fallback
                        ret = ageProfileFallback.Item2
                    End If
                End If
            End If
            ' Nothing tells the caller that no fallback applies.
            Return ret
        End Function

        Public ReadOnly Property ProfileFallbackNeeded As Boolean Implements IClinicServicesDataModuleService.ProfileFallbackNeeded
            Get
                ' The parameter is read again on every access, with no caching, and compared
                ' against "YES".
                Return _sysParamService.GetSystemParameter("Food.Profile.Fallback").CharacterValue.IsEqual("YES")
            End Get
        End Property

#End Region

    End Class

End Namespace
