Namespace LAClinicCountiesController.Interface.BusinessEntities

    ''' <summary>
    ''' A local agency as listed: its id and name.
    ''' </summary>
    Public Class cLocalAgencyList

        ''' <summary>
        ''' Holds the Guid parsed from the first tab field of the line, which LocalAgencyService
        ''' also uses as the lookup key; Guid.Empty on a new object.
        ''' </summary>
        Private _id As Guid
        Private _name As String

        Public Property ID() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                _id = value
            End Set
        End Property

        ''' <summary>
        ''' Filled from the third field of the agency line as written, or the fourth of a clinic
        ''' line; Nothing until set.
        ''' </summary>
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A local agency, with the number staff know it by.
    ''' </summary>
    Public Class cLocalAgency
        Inherits cLocalAgencyList

        Private _ffLocalAgencyId As Integer

        ''' <summary>
        ''' Parsed by Integer.Parse from the second field of the agency line, so a blank or
        ''' non-numeric field makes GetLocalAgency throw rather than leave 0 here.
        ''' </summary>
        Public Property FFLocalAgencyID() As Integer
            Get
                Return _ffLocalAgencyId
            End Get
            Set(ByVal value As Integer)
                _ffLocalAgencyId = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A clinic: its local agency, the number staff know it by, its name and its altitude code (code category 26).
    ''' </summary>
    Public Class cClinicList

        Private _id As Guid
        Private _laId As Guid
        Private _ffClinicId As Integer
        Private _name As String
        Private _altitudeCd As String

        Public Property ID() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                _id = value
            End Set
        End Property

        ''' <summary>
        ''' The Guid of the clinic's local agency, from the second field of the clinic line;
        ''' GetLocalAgency with it gives that agency, or Nothing when LocalAgencies.txt has no such
        ''' id.
        ''' </summary>
        Public Property LA_ID() As Guid
            Get
                Return _laId
            End Get
            Set(ByVal value As Guid)
                _laId = value
            End Set
        End Property

        ''' <summary>
        ''' Parsed by Integer.Parse from the third field, so an unparseable value makes GetClinic
        ''' throw.
        ''' </summary>
        Public Property FFClinicID() As Integer
            Get
                Return _ffClinicId
            End Get
            Set(ByVal value As Integer)
                _ffClinicId = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' The fifth field of the clinic line as written; nothing here checks it against code
        ''' category 26.
        ''' </summary>
        Public Property AltitudeCd() As String
            Get
                Return _altitudeCd
            End Get
            Set(ByVal value As String)
                _altitudeCd = value
            End Set
        End Property

    End Class

End Namespace
