Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects


Namespace EntityTranslators


    ''' <summary>
    ''' Maps a whole benefit family dataset. Outgoing objects carry the session ID and each live and
    ''' deleted list, and incoming ones also bring service messages.
    ''' </summary>
    Public Class BenefitFamilyDatasetTranslator
        Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cBenefitFamilyDatasetEntity, TALMEBEX.Services.ClinicServices.BusinessObjects.BenefitFamilyDatasetEntity)

        ''' <summary>
        ''' Session ID stamped on each outgoing dataset; while it is unset, GetSessionID falls back
        ''' to the login service.
        ''' </summary>
        Private _sessionId As System.Guid

        ''' <summary>
        ''' Leaves the session ID unset, so every BusinessToService call asks the login service
        ''' until SessionID is assigned.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Supplying the session ID here avoids a login service call on each translation.
        ''' </summary>
        Public Sub New(ByVal sessionId As Guid)
            ' A non-empty ID given here is used as is for every outgoing dataset this translator
            ' builds.
            _sessionId = sessionId
        End Sub

        ''' <summary>
        ''' GetSessionID reads the field on each call, so a value set here applies to all later
        ''' translations made by this instance.
        ''' </summary>
        Public Overridable Property SessionID() As System.Guid
            Get
                Return Me._sessionId
            End Get
            Set(ByVal value As System.Guid)
                Me._sessionId = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the session ID given to this translator. When it is Guid.Empty, a new LoginService
        ''' supplies it on every call, and the result is not stored.
        ''' </summary>
        Private Function GetSessionID() As System.Guid
            Dim tSessionId As Guid = System.Guid.Empty
            ' New Guid() and Guid.Empty are the same value, so the two tests match one single
            ' case.
            If (Me._sessionId.Equals(New Guid()) OrElse Me._sessionId.Equals(System.Guid.Empty)) Then
                Dim loginservice As ILoginService = New LoginController.Services.LoginService()
                ' Whatever the login service returns goes onto the dataset with no further check
                ' here.
                tSessionId = loginservice.GetSessionID()
            Else
                tSessionId = _sessionId
            End If

            Return tSessionId
        End Function

        ''' <summary>
        ''' The session ID is always taken from this translator or the login service, never from the
        ''' business object. Every list must be non-null, because ToArray is called on each.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cBenefitFamilyDatasetEntity) As BenefitFamilyDatasetEntity

            ' create the service object
            Dim serviceValue As BenefitFamilyDatasetEntity = New BenefitFamilyDatasetEntity()

            ' set session id
            serviceValue.SessionID = GetSessionID()
            ' Lists go out in pairs, live then deleted, so the receiving side gets removals apart
            ' from saved rows; each pair must be read from the business object and written to the
            ' matching service property, or rows would land in the wrong list.
            serviceValue.BenefitFamilyList = service.Translate(Of BenefitFamily())(value.cBenefitFamilyList.ToArray())
            serviceValue.BenefitFamilyDeletedList = service.Translate(Of BenefitFamily())(value.cBenefitFamilyDeletedList.ToArray())
            ' A null live or deleted list on the business object throws here, before anything
            ' after it is translated.
            serviceValue.StateRxList = service.Translate(Of StateRx())(value.cStateRxList.ToArray())
            serviceValue.StateRxDeletedList = service.Translate(Of StateRx())(value.cStateRxDeletedList.ToArray())
            serviceValue.StateFIList = service.Translate(Of StateFI())(value.cStateFIList.ToArray())
            serviceValue.StateFIDeletedList = service.Translate(Of StateFI())(value.cStateFIDeletedList.ToArray())
            serviceValue.CertificationSnapshotList = service.Translate(Of CertificationSnapshot())(value.cCertificationSnapshotList.ToArray())
            serviceValue.CertificationSnapshotDeletedList = service.Translate(Of CertificationSnapshot())(value.cCertificationSnapshotDeletedList.ToArray())
            serviceValue.FIFoodItemList = service.Translate(Of FIFoodItem())(value.cFIFoodItemList.ToArray())
            serviceValue.FIFoodItemDeletedList = service.Translate(Of FIFoodItem())(value.cFIFoodItemDeletedList.ToArray())
            ' Each appointment is passed to the service as a whole element, so its participant
            ' lists travel with it inside this one Translate call.
            serviceValue.AppointmentList = service.Translate(Of Appointment())(value.cAppointmentList.ToArray())
            serviceValue.AppointmentDeletedList = service.Translate(Of Appointment())(value.cAppointmentDeletedList.ToArray())
            ' The last pair; a new list added to the dataset needs a line here and a matching pair
            ' in ServiceToBusiness.
            serviceValue.SFIFoodItemList = service.Translate(Of SFIFoodItem())(value.cSFIFoodItemList.ToArray())
            serviceValue.SFIFoodItemDeletedList = service.Translate(Of SFIFoodItem())(value.cSFIFoodItemDeletedList.ToArray())

            ' No service messages are set on the outgoing object; they move only in the other
            ' direction.
            Return serviceValue

        End Function

        ''' <summary>
        ''' Rebuilds the business dataset pair by pair in the same order as BusinessToService, so
        ''' the two methods stay symmetric for each list.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As BenefitFamilyDatasetEntity) As cBenefitFamilyDatasetEntity

            ' create the business object
            Dim businessObject As cBenefitFamilyDatasetEntity = New cBenefitFamilyDatasetEntity()
            ' Service messages flow only from the service to the business object.
            businessObject.cServiceMessages = New ClientList(Of String)(value.ServiceMessages)
            ' Each array is translated first and only then wrapped in a ClientList, giving the
            ' business object a typed list per pair.
            Dim cBenefitFamilyList As cBenefitFamily() = service.Translate(Of cBenefitFamily())(value.BenefitFamilyList)
            businessObject.cBenefitFamilyList = New ClientList(Of cBenefitFamily)(cBenefitFamilyList)
            ' Deleted items come back as a separate list, keeping them apart from the live ones
            ' for the next save.
            Dim cBenefitFamilyDeletedList As cBenefitFamily() = service.Translate(Of cBenefitFamily())(value.BenefitFamilyDeletedList)
            businessObject.cBenefitFamilyDeletedList = New ClientList(Of cBenefitFamily)(cBenefitFamilyDeletedList)
            Dim cStateRxList As cStateRx() = service.Translate(Of cStateRx())(value.StateRxList)
            businessObject.cStateRxList = New ClientList(Of cStateRx)(cStateRxList)
            Dim cStateRxDeletedList As cStateRx() = service.Translate(Of cStateRx())(value.StateRxDeletedList)
            businessObject.cStateRxDeletedList = New ClientList(Of cStateRx)(cStateRxDeletedList)
            Dim cStateFIList As cStateFI() = service.Translate(Of cStateFI())(value.StateFIList)
            businessObject.cStateFIList = New ClientList(Of cStateFI)(cStateFIList)
            Dim cStateFIDeletedList As cStateFI() = service.Translate(Of cStateFI())(value.StateFIDeletedList)
            businessObject.cStateFIDeletedList = New ClientList(Of cStateFI)(cStateFIDeletedList)
            Dim cCertificationSnapshotList As cCertificationSnapshot() = service.Translate(Of cCertificationSnapshot())(value.CertificationSnapshotList)
            businessObject.cCertificationSnapshotList = New ClientList(Of cCertificationSnapshot)(cCertificationSnapshotList)
            Dim cCertificationSnapshotDeletedList As cCertificationSnapshot() = service.Translate(Of cCertificationSnapshot())(value.CertificationSnapshotDeletedList)
            businessObject.cCertificationSnapshotDeletedList = New ClientList(Of cCertificationSnapshot)(cCertificationSnapshotDeletedList)
            Dim cFIFoodItemList As cFIFoodItem() = service.Translate(Of cFIFoodItem())(value.FIFoodItemList)
            businessObject.cFIFoodItemList = New ClientList(Of cFIFoodItem)(cFIFoodItemList)
            Dim cFIFoodItemDeletedList As cFIFoodItem() = service.Translate(Of cFIFoodItem())(value.FIFoodItemDeletedList)
            businessObject.cFIFoodItemDeletedList = New ClientList(Of cFIFoodItem)(cFIFoodItemDeletedList)
            ' Appointment arrays are translated as a whole, with each element's participants
            ' carried inside it.
            Dim cAppointmentList As cAppointment() = service.Translate(Of cAppointment())(value.AppointmentList)
            businessObject.cAppointmentList = New ClientList(Of cAppointment)(cAppointmentList)
            Dim cAppointmentDeletedList As cAppointment() = service.Translate(Of cAppointment())(value.AppointmentDeletedList)
            businessObject.cAppointmentDeletedList = New ClientList(Of cAppointment)(cAppointmentDeletedList)
            Dim cSFIFoodItemList As cSFIFoodItem() = service.Translate(Of cSFIFoodItem())(value.SFIFoodItemList)
            businessObject.cSFIFoodItemList = New ClientList(Of cSFIFoodItem)(cSFIFoodItemList)
            ' The deleted SFI food items close the list of pairs, matching the last pair written
            ' in BusinessToService.
            Dim cSFIFoodItemDeletedList As cSFIFoodItem() = service.Translate(Of cSFIFoodItem())(value.SFIFoodItemDeletedList)
            businessObject.cSFIFoodItemDeletedList = New ClientList(Of cSFIFoodItem)(cSFIFoodItemDeletedList)
            ' The session ID is not copied onto the business object; a later BusinessToService
            ' call gets it again from GetSessionID.
            Return businessObject

        End Function

    End Class

End Namespace
