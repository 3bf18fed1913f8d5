Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <summary>
''' A D4 account record of an EBT card (EBTC_ID), with its send status and file.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cARFD4
    Inherits cWICBusinessObject

#Region " Data Members "

    ''' <summary>
    ''' Key of this record; CloneMe copies it as is, so a clone carries the same ID as its source.
    ''' </summary>
    Private _ID As Guid
    ''' <summary>
    ''' Link to the owning EBT card, held without any check, so any value is accepted, including one
    ''' that was never saved.
    ''' </summary>
    Private _EBTC_ID As Guid
    Private _StatusCd As String
    ''' <summary>
    ''' Nullable, so a record can exist with no send time; SendDt, SendDtAsSaved and SendDtDate are
    ''' three separate fields that nothing in this class keeps in step, and CloneMe copies each on
    ''' its own.
    ''' </summary>
    Private _SendDt As DateTimeOffset?
    Private _SendDtAsSaved As DateTimeOffset?
    Private _SendDtDate As Date?
    Private _SendFileNm As String
    Private _InsertStfpID As Guid
    Private _InsertDt As Date

#End Region

    ''' <summary>
    ''' Sets no fields, so the strings and nullable dates start as Nothing until the setters or
    ''' CloneMe fill them.
    ''' </summary>
    Public Sub New()

    End Sub

#Region " Public Properties "

    ''' <summary>
    ''' Like every property here, the accessors only read and write the backing field; the setter
    ''' does no change tracking of its own, and because it is Overridable a derived class can add
    ''' some.
    ''' </summary>
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property

    Public Overridable Property EBTC_ID() As Guid
        Get
            Return _EBTC_ID
        End Get
        Set(ByVal Value As Guid)
            _EBTC_ID = Value
        End Set
    End Property

    Public Overridable Property StatusCd() As String
        Get
            Return _StatusCd
        End Get
        Set(ByVal Value As String)
            _StatusCd = Value
        End Set
    End Property

    Public Overridable Property SendDt() As DateTimeOffset?
        Get
            Return _SendDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _SendDt = Value
        End Set
    End Property

    Public Overridable Property SendDtAsSaved() As DateTimeOffset?
        Get
            Return _SendDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _SendDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property SendDtDate() As Date?
        Get
            Return _SendDtDate
        End Get
        Set(ByVal Value As Date?)
            _SendDtDate = Value
        End Set
    End Property

    Public Overridable Property SendFileNm() As String
        Get
            Return _SendFileNm
        End Get
        Set(ByVal Value As String)
            _SendFileNm = Value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Guid)
            _InsertStfpID = Value
        End Set
    End Property

    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As Date)
            _InsertDt = Value
        End Set
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' A leaf record with no child lists, so only its own new or changed state decides; OrElse
    ''' skips isChanged once isNew is True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return Me.isNew OrElse Me.isChanged
    End Function

    ''' <summary>
    ''' The exact negation of CheckIfSaveNeeded: True when the record can be dropped.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (Me.isNew OrElse Me.isChanged)
    End Function

    ''' <summary>
    ''' Copies every field into a new record. The base class's new and changed state is not copied.
    ''' </summary>
    Public Overridable Function CloneMe() As cARFD4
        Dim clone As New cARFD4
        ' Reads the private fields but writes through the clone's public setters, so any override
        ' of a setter in a derived type runs for each copied value.
        clone.ID = Me._ID
        clone.EBTC_ID = Me._EBTC_ID
        clone.StatusCd = Me._StatusCd
        clone.SendDt = Me._SendDt
        clone.SendDtAsSaved = Me._SendDtAsSaved
        clone.SendDtDate = Me._SendDtDate
        clone.SendFileNm = Me._SendFileNm
        clone.InsertStfpID = Me._InsertStfpID
        clone.InsertDt = Me._InsertDt
        ' The clone is built with New cARFD4, so calling this on a derived instance still returns
        ' a plain cARFD4.
        Return clone
    End Function

#End Region

End Class
