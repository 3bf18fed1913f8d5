Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services


Namespace EntityTranslators
    ''' <summary>
    ''' Maps a returned formula between the client and service forms. Only insert audit stamps are
    ''' set on the way out; Stfp_ID is copied as an ordinary field. ReturnDt, FirstUseDt and
    ''' LastUseDt are converted between stored UTC and local display time.
    ''' </summary>
    Public Class ReturnedFormulaTranslator
        Inherits EntityMapperTranslator(Of cReturnedFormula, ReturnedFormula)

        Private _stfpId As Guid
        Private _users As Dictionary(Of Guid, String)

        Public Sub New()
        End Sub

        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ' By default, the StfpID is that of the logged on user.
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        ''' <summary>
        ''' Guid.Empty means no ID was given. Then the logged-on user's ID comes from a new
        ''' LoginService on every call.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim id = Guid.Empty
            If _stfpId.Equals(New Guid) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim s As ILoginService = New LoginService()
                id = s.GetStfpID()
            Else
                id = _stfpId
            End If
            Return id
        End Function

        ''' <summary>
        ''' Loads the name list once, on first need, and keeps it. An unknown ID or a Nothing list
        ''' gives an empty string.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim un = String.Empty
            If _users Is Nothing Then
                Dim loginSvc As ILoginService = New LoginService()
                _users = loginSvc.GetUserNames
            End If
            If _users IsNot Nothing Then
                If _users.ContainsKey(id) Then
                    un = _users(id)
                End If
            End If

            Return un
        End Function

        Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cReturnedFormula) As TALMEBEX.Services.ClinicServices.BusinessObjects.ReturnedFormula


            Dim tgt As New TALMEBEX.Services.ClinicServices.BusinessObjects.ReturnedFormula
            tgt.isNew = value.isNew
            tgt.isChanged = value.isChanged
            tgt.ID = value.ID
            tgt.Part_ID = value.Part_ID
            tgt.PCon_ID = value.PCon_ID
            tgt.Quantity = value.Quantity
            tgt.Stfp_ID = value.Stfp_ID

            ''''''''''''
            ' The InsertStfpID always comes from the stfpID attribute in the translator passed in from the method that creates it.
            If value.isNew Then
                ' A new row is stamped with this translator's StfpID, or with the logged-on user's
                ' when none was set. An existing row keeps its stored inserter.
                tgt.InsertStfpID = GetStfpID()
            Else
                tgt.InsertStfpID = value.InsertStfpID
            End If

            '''''''''
            ' The InsertDate is always set to the current date if it is a new record.
            'Insert date is always UTC
            If value.isNew Then
                ' Only a new row gets the current UTC time; an existing row passes its stored
                ' InsertDt through.
                tgt.InsertDt = DateTime.UtcNow
            Else
                tgt.InsertDt = value.InsertDt
            End If

            ' ReturnDt was saved converted to UTC, if the ReturnDt property was unchanged by the user, we use that
            If value.ReturnDtAsSaved.ToLocalTime.Equals(value.ReturnDt) Then
                ' Equals compares ticks only and ignores Kind. Example: stored 14:00 UTC is shown
                ' at UTC-5 as 09:00. An unchanged 09:00 sends the exact stored 14:00 back, so no
                ' false change is written.
                tgt.ReturnDt = value.ReturnDtAsSaved
            Else ' otherwise, use the current value (as the user decided to change it, with the intent that we save this instead)
                ' An edited date is sent as entered, in local time; the same rule holds for
                ' FirstUseDt and LastUseDt below.
                tgt.ReturnDt = value.ReturnDt
            End If
            ' FirstUseDt was saved converted to UTC, if the FirstUseDt property was unchanged by the user, we use that
            If value.FirstUseDtAsSaved.ToLocalTime.Equals(value.FirstUseDt) Then
                tgt.FirstUseDt = value.FirstUseDtAsSaved
            Else ' otherwise, use the current value (as the user decided to change it, with the intent that we save this instead)
                tgt.FirstUseDt = value.FirstUseDt
            End If
            ' LastUseDt was saved converted to UTC, if the LastUseDt property was unchanged by the user, we use that
            If value.LastUseDtAsSaved.ToLocalTime.Equals(value.LastUseDt) Then
                tgt.LastUseDt = value.LastUseDtAsSaved
            Else ' otherwise, use the current value (as the user decided to change it, with the intent that we save this instead)
                tgt.LastUseDt = value.LastUseDt
            End If


            Return tgt
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.ReturnedFormula) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cReturnedFormula
            Dim tgt As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cReturnedFormula
            ' Cleared first so the baseline holds only the values loaded here.
            tgt.OriginalValues.Clear()

            tgt.ID = value.ID
            tgt.OriginalValues.Add("ID", value.ID)
            tgt.Part_ID = value.Part_ID
            tgt.OriginalValues.Add("Part_ID", value.Part_ID)
            tgt.PCon_ID = value.PCon_ID
            tgt.OriginalValues.Add("PCon_ID", value.PCon_ID)
            tgt.Quantity = value.Quantity
            tgt.OriginalValues.Add("Quantity", value.Quantity)
            tgt.Stfp_ID = value.Stfp_ID
            tgt.OriginalValues.Add("Stfp_ID", value.Stfp_ID)
            tgt.InsertStfpID = value.InsertStfpID
            tgt.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            tgt.InsertDt = value.InsertDt
            tgt.OriginalValues.Add("InsertDt", value.InsertDt)
            ' this is read only, and not persisted, so we dont need to keep it in OriginalValues
            tgt.LocalInsertDt = value.InsertDt.ToLocalTime


            ' ReturnDt, FirstUseDt AND LastUseDt are stored in the DB in UTC time, BUT
            ' we need to convert their values to the local time to display on the screen.  So, they are
            ' pushed down to the translator in UTC, then converted to LOCAL here in the returned VO.
            ' We keep the original UTC values in case the user doesnt change those fields, we want to push
            ' the exact same value back up.  If we convert to local and back to UTC, there is a possibility
            ' of rounding issues which could shift that value as much as microseconds, which would cause
            ' the record to be sent back to the database even though nothing on the screen changed.
            tgt.ReturnDt = value.ReturnDt.ToLocalTime
            ' Each Date field is cut from the local value, so it names the same day as its
            ' local counterpart.
            tgt.ReturnDtAsSaved = value.ReturnDt
            '' ReturnDtDate is for display and validation purposes.
            tgt.ReturnDtDate = tgt.ReturnDt.Date
            ' The baselines for all three dates hold local values, not the stored UTC ones.
            tgt.OriginalValues.Add("ReturnDt", tgt.ReturnDt)

            tgt.FirstUseDt = value.FirstUseDt.ToLocalTime
            tgt.FirstUseDtAsSaved = value.FirstUseDt
            '' FirstUseDtDate is for display and validation purposes.
            tgt.FirstUseDtDate = tgt.FirstUseDt.Date
            tgt.OriginalValues.Add("FirstUseDt", tgt.FirstUseDt)

            tgt.LastUseDt = value.LastUseDt.ToLocalTime
            tgt.LastUseDtAsSaved = value.LastUseDt
            '' LastUseDtDate is for display and validation purposes.
            tgt.LastUseDtDate = tgt.LastUseDt.Date
            tgt.OriginalValues.Add("LastUseDt", tgt.LastUseDt)

            Return tgt
        End Function

    End Class
End Namespace
