' Converts height, weight and related measurement records between the client-side cAnthro entity
' and the Anthro service object, in both directions. BusinessToService stamps the insert and
' modify audit fields, using the user id given to the constructor or, when none was given, one
' fetched from a LoginService. ServiceToBusiness fills the entity, records each loaded value in
' OriginalValues, makes local-time copies of timestamps and looks up the modifying user's name.
' Each editable date travels as a pair: the entity keeps a local copy for display plus the value
' as stored. BusinessToService sends the stored value back when the local copy still matches it.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.Base
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace EntityTranslators

    ''' <summary>
    ''' Both translation directions share _stfpId and _users, so one instance reuses a loaded user
    ''' dictionary for every record it translates afterwards.
    ''' </summary>
    Public Class AnthroTranslator
        Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAnthro, TALMEBEX.Services.ClinicServices.BusinessObjects.Anthro)

#Region " Private Class Members "
        ''' <summary>
        ''' Private member for the STFP_ID of the user doing the save
        ''' </summary>
        Private _stfpId As Guid

        ''' <summary>
        ''' Private dictionary of user names
        ''' </summary>
        Private _users As Dictionary(Of System.Guid, String)

#End Region

#Region " Constructors "
        ''' <summary>
        ''' Class Constructor
        ''' </summary>
        Public Sub New()

            ' With this constructor _stfpId stays Guid.Empty and _users stays Nothing, so
            ' GetStfpID asks LoginService on every call and GetUserName loads the dictionary on
            ' first use.
            MyBase.New()

        End Sub

        ''' <summary>
        ''' Overloaded constructor. Gives the option to provide a user business entity, ID or other information
        ''' that is needed by the translator.
        ''' </summary>
        ''' <param name="stfpId">ID of the logged in user</param>
        ''' <param name="users">List of users</param>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of System.Guid, String))

            MyBase.New()

            ' A dictionary supplied here is used as is and never refreshed; passing Nothing makes
            ' GetUserName load one lazily instead.
            _stfpId = stfpId: _users = users

        End Sub

#End Region

#Region " Public Properties "
        ''' <summary>
        ''' Public STFP_ID member
        ''' </summary>
        ''' <value>ID as GUID</value>
        ''' <returns>ID as GUID</returns>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property
#End Region

#Region " Private Methods "
        ''' <summary>
        ''' Gets the STFP_ID of the user doing the save, from the login service when none was provided
        ''' </summary>
        ''' <returns>Returns a StfpID as Guid</returns>
        Private Function GetStfpID() As System.Guid
            Dim currentStfpId As System.Guid = System.Guid.Empty

            ' An id still equal to Guid.Empty means none was supplied, so a fresh LoginService is
            ' asked for the current user each time an audit stamp is needed.
            If Me._stfpId.Equals(New System.Guid) OrElse Me._stfpId.Equals(System.Guid.Empty) Then
                Dim tmpStfpId As ILoginService = New LoginService()
                currentStfpId = tmpStfpId.GetStfpID()
            Else
                currentStfpId = _stfpId
            End If

            Return currentStfpId
        End Function

        ''' <summary>
        ''' Maps User StfpId and User Name when present.
        ''' </summary>
        ''' <param name="id">User STFP_ID</param>
        ''' <returns>User Name</returns>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim UserName As String = String.Empty

            ' Get a dictionary of users if one was not already passed
            If (_users Is Nothing) Then
                Dim lLoginService As ILoginService = New LoginService()
                ' The loaded dictionary is cached in _users for later calls; if the service
                ' returns Nothing, the next call tries again.
                _users = lLoginService.GetUserNames
            End If

            ' Get the User Name given the User ID
            If _users IsNot Nothing AndAlso
               _users.ContainsKey(id) Then

                ' An id missing from the dictionary, or no dictionary at all, yields String.Empty
                ' rather than an error.
                UserName = _users(id)
            End If

            Return UserName
        End Function
#End Region

#Region " Overridden Methods "
        ''' <summary>
        ''' Translates from Anthro business entity to Anthro service contract
        ''' </summary>
        ''' <param name="service">Translator Service to establish context</param>
        ''' <param name="value">Anthro Business Entity</param>
        ''' <returns>Anthro Service Contract</returns>
        Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As cAnthro) As TALMEBEX.Services.ClinicServices.BusinessObjects.Anthro

            Dim tmpSC As New TALMEBEX.Services.ClinicServices.BusinessObjects.Anthro

#Region "Contract Set"

            tmpsc.isNew = value.isNew
            tmpsc.isChanged = value.isChanged

            tmpSC.ID = value.ID
            tmpSC.Part_ID = value.Part_ID
            tmpSC.HeightInches = value.HeightInches
            tmpSC.WeightLBS = value.WeightLBS
            tmpSC.CircumferenceInches = value.CircumferenceInches
            tmpSC.BirthMeasureIn = value.BirthMeasureIn
            tmpSC.InaccurateHeightRsnCd = value.InaccurateHeightRsnCd
            tmpSC.InaccurateWeightRsnCd = value.InaccurateWeightRsnCd
            tmpSC.BirthMeasureUnknIn = value.BirthMeasureUnknIn
            tmpSC.PrematureIn = value.PrematureIn
            tmpSC.LGAIn = value.LGAIn
            tmpSC.InadequateWeightGainIn = value.InadequateWeightGainIn
            tmpSC.ExcessiveWeightGainIn = value.ExcessiveWeightGainIn
            ' Insert audit fields are written only for new records; an existing record sends back
            ' the inserter and time it was loaded with.
            If value.isNew Then
                tmpSC.InsertStfpID = GetStfpID()
            Else
                tmpSC.InsertStfpID = value.InsertStfpID
            End If

            If value.isNew Then
                tmpSC.InsertDt = DateTime.UtcNow
            Else
                tmpSC.InsertDt = value.InsertDt
            End If

            ' Modify stamps apply to new and to changed records, while an unchanged record returns
            ' its loaded ModifyStfpID and ModifyDt, so translating it leaves its audit trail as it
            ' was.
            If value.isChanged Or value.isNew Then
                tmpSC.ModifyStfpID = GetStfpID()
            Else
                tmpSC.ModifyStfpID = value.ModifyStfpID
            End If

            If value.isChanged Or value.isNew Then
                ' Stamps are taken in UTC, and ServiceToBusiness applies ToLocalTime to them when
                ' building the display copies.
                tmpSC.ModifyDt = DateTime.UtcNow
            Else
                tmpSC.ModifyDt = value.ModifyDt
            End If
            ' RecordedDt is the local copy made by ServiceToBusiness and RecordedDtAsSaved the
            ' stored value. If the stored value converted to local time still equals RecordedDt,
            ' the user did not edit it and the stored value goes back unchanged; otherwise the
            ' edited value is sent. Example: 14:00 UTC in a zone five hours behind UTC loads as
            ' 09:00; left at 09:00 it returns 14:00 UTC, changed to 10:00 it returns 10:00.
            If value.RecordedDtAsSaved.ToLocalTime().Equals(value.RecordedDt) Then
                tmpSC.RecordedDt = value.RecordedDtAsSaved
            Else
                tmpSC.RecordedDt = value.RecordedDt
            End If

            ' Nullable form of the same rule: both present and matching sends the stored value; if
            ' either is present the edited value wins, so clearing a loaded date sends Nothing and
            ' filling an empty one sends the new date; with neither present the result is Nothing.
            If value.CollectedDt.HasValue AndAlso value.CollectedDtAsSaved.HasValue AndAlso value.CollectedDtAsSaved.Value.ToLocalTime().Equals(value.CollectedDt.Value) Then
                tmpSC.CollectedDt = value.CollectedDtAsSaved
            ElseIf value.CollectedDt.HasValue OrElse value.CollectedDtAsSaved.HasValue Then
                tmpSC.CollectedDt = value.CollectedDt
            Else
                tmpSC.CollectedDt = value.CollectedDtAsSaved
            End If

            tmpSC.WeeksGestationNr = value.WeeksGestationNr
            tmpSC.DiagnosedWeeksGestationNr = value.DiagnosedWeeksGestationNr
#End Region

            Return tmpSC
        End Function

        ''' <summary>
        ''' Translates from Anthro service contract to Anthro business entity
        ''' </summary>
        ''' <param name="service">Translator Service to establish context</param>
        ''' <param name="value">Anthro Service Contract</param>
        ''' <returns>Anthro Business Entity</returns>
        Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.Anthro) As cAnthro

            Dim tmpBO As New cAnthro

#Region "Business Set"

            ' OriginalValues is emptied first so it holds exactly the values loaded below, keyed
            ' by property name.
            tmpBO.OriginalValues.Clear()

            tmpBO.ID = value.ID
            tmpBO.OriginalValues.Add("ID", value.ID)
            tmpBO.Part_ID = value.Part_ID
            tmpBO.OriginalValues.Add("Part_ID", value.Part_ID)
            tmpBO.HeightInches = value.HeightInches
            tmpBO.OriginalValues.Add("HeightInches", value.HeightInches)
            tmpBO.WeightLBS = value.WeightLBS
            tmpBO.OriginalValues.Add("WeightLBS", value.WeightLBS)
            tmpBO.CircumferenceInches = value.CircumferenceInches
            tmpBO.OriginalValues.Add("CircumferenceInches", value.CircumferenceInches)
            tmpBO.BirthMeasureIn = value.BirthMeasureIn
            tmpBO.OriginalValues.Add("BirthMeasureIn", value.BirthMeasureIn)
            tmpBO.InaccurateHeightRsnCd = value.InaccurateHeightRsnCd
            tmpBO.OriginalValues.Add("InaccurateHeightRsnCd", value.InaccurateHeightRsnCd)
            tmpBO.InaccurateWeightRsnCd = value.InaccurateWeightRsnCd
            tmpBO.OriginalValues.Add("InaccurateWeightRsnCd", value.InaccurateWeightRsnCd)
            tmpBO.BirthMeasureUnknIn = value.BirthMeasureUnknIn
            tmpBO.OriginalValues.Add("BirthMeasureUnknIn", value.BirthMeasureUnknIn)
            tmpBO.PrematureIn = value.PrematureIn
            tmpBO.OriginalValues.Add("PrematureIn", value.PrematureIn)
            tmpBO.LGAIn = value.LGAIn
            tmpBO.OriginalValues.Add("LGAIn", value.LGAIn)
            tmpBO.InadequateWeightGainIn = value.InadequateWeightGainIn
            tmpBO.OriginalValues.Add("InadequateWeightGainIn", value.InadequateWeightGainIn)
            tmpBO.ExcessiveWeightGainIn = value.ExcessiveWeightGainIn
            tmpBO.OriginalValues.Add("ExcessiveWeightGainIn", value.ExcessiveWeightGainIn)
            tmpBO.InsertStfpID = value.InsertStfpID
            tmpBO.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            tmpBO.InsertDt = value.InsertDt
            tmpBO.OriginalValues.Add("InsertDt", value.InsertDt)
            ' The raw InsertDt is kept for saving and in OriginalValues; LocalInsertDt holds only
            ' its local-time copy.
            tmpBO.LocalInsertDt = value.InsertDt.ToLocalTime
            tmpBO.ModifyStfpID = value.ModifyStfpID
            tmpBO.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            tmpBO.ModifiedUserName = GetUserName(value.ModifyStfpID)
            tmpBO.ModifyDt = value.ModifyDt
            tmpBO.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the unconverted value and LocalModifiedDate the local one, so
            ' near midnight the two can show different days; in .NET custom formats "/" becomes
            ' the current culture's date separator.
            tmpBO.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")

            tmpBO.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            tmpBO.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")

            tmpBO.RecordedDt = value.RecordedDt.ToLocalTime
            ' The value as received is kept so BusinessToService can tell whether the user changed
            ' RecordedDt.
            tmpBO.RecordedDtAsSaved = value.RecordedDt
            ' This is the date part of the local time, so it matches the date in RecordedDt.
            tmpBO.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            ' The local copy is recorded here, so this entry matches the RecordedDt property
            ' rather than the stored value.
            tmpBO.OriginalValues.Add("RecordedDt", tmpBO.RecordedDt)
            ' With a value, CollectedDt gets the local copy, CollectedDtAsSaved the stored value
            ' and CollectedDtDate the local day; without one all three are Nothing, which
            ' BusinessToService's last branch sends back as Nothing.
            If value.CollectedDt.HasValue Then
                tmpBO.CollectedDt = value.CollectedDt.Value.ToLocalTime()
                tmpBO.CollectedDtAsSaved = value.CollectedDt
                tmpBO.CollectedDtDate = value.CollectedDt.Value.ToLocalTime.Date
            Else
                tmpBO.CollectedDt = value.CollectedDt
                tmpBO.CollectedDtAsSaved = value.CollectedDt
                tmpBO.CollectedDtDate = Nothing
            End If
            ' As with RecordedDt, OriginalValues gets the local copy of CollectedDt.
            tmpBO.OriginalValues.Add("CollectedDt", tmpBO.CollectedDt)

            tmpBO.WeeksGestationNr = value.WeeksGestationNr
            tmpBO.OriginalValues.Add("WeeksGestationNr", value.WeeksGestationNr)
            tmpBO.DiagnosedWeeksGestationNr = value.DiagnosedWeeksGestationNr
            tmpBO.OriginalValues.Add("DiagnosedWeeksGestationNr", value.DiagnosedWeeksGestationNr)

#End Region

            Return tmpBO
        End Function
#End Region

    End Class

End Namespace
