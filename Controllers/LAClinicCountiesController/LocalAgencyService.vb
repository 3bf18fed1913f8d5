Imports TALMEBEX.LAClinicCountiesController.Interface.BusinessEntities

Namespace LAClinicCountiesController.Services

    ''' <summary>
    ''' The local agencies and their clinics, from Data\LocalAgencies.txt (lines "id TAB
    ''' FFLocalAgencyID TAB name") and Data\Clinics.txt (lines "id TAB LA_ID TAB FFClinicID TAB
    ''' name TAB AltitudeCd"); lines starting with # are comments.
    ''' </summary>
    Public Class LocalAgencyService

        Private Shared _localAgencies As Dictionary(Of Guid, String())
        Private Shared _clinics As Dictionary(Of Guid, String())

        ''' <summary>
        ''' The clinic of that id, or Nothing when there is none.
        ''' </summary>
        Public Function GetClinic(ByVal clinicId As Guid) As cClinicList
            Dim fields() As String = Nothing
            If Not Clinics.TryGetValue(clinicId, fields) Then Return Nothing
            Dim clinic As New cClinicList
            clinic.ID = clinicId
            clinic.LA_ID = New Guid(fields(1))
            clinic.FFClinicID = Integer.Parse(fields(2))
            clinic.Name = fields(3)
            clinic.AltitudeCd = fields(4)
            Return clinic
        End Function

        ''' <summary>
        ''' The local agency of that id, or Nothing when there is none.
        ''' </summary>
        Public Function GetLocalAgency(ByVal localAgencyId As Guid) As cLocalAgency
            Dim fields() As String = Nothing
            If Not LocalAgencies.TryGetValue(localAgencyId, fields) Then Return Nothing
            Dim localAgency As New cLocalAgency
            localAgency.ID = localAgencyId
            localAgency.FFLocalAgencyID = Integer.Parse(fields(1))
            localAgency.Name = fields(2)
            Return localAgency
        End Function

        Private Shared ReadOnly Property LocalAgencies() As Dictionary(Of Guid, String())
            Get
                If _localAgencies Is Nothing Then _localAgencies = ReadById("LocalAgencies.txt")
                Return _localAgencies
            End Get
        End Property

        Private Shared ReadOnly Property Clinics() As Dictionary(Of Guid, String())
            Get
                If _clinics Is Nothing Then _clinics = ReadById("Clinics.txt")
                Return _clinics
            End Get
        End Property

        ''' <summary>
        ''' The lines of a data file, split at tabs, by the id in their first field.
        ''' </summary>
        Private Shared Function ReadById(ByVal fileName As String) As Dictionary(Of Guid, String())
            Dim rows As New Dictionary(Of Guid, String())
            For Each fields() As String In ReadRows(DataFilePath(fileName))
                rows.Add(New Guid(fields(0)), fields)
            Next
            Return rows
        End Function

    End Class

End Namespace
