' Represents one issued-food line under an issuance, holding first and last use dates, a quantity,
' a direct-ship flag and audit stamps. The save checks depend only on the inherited isNew and
' isChanged flags. CloneMe copies every field, and DateRange turns the use period into display
' text.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable(), HasSelfValidation()> _
Public Class cEBTIssuedFood

    Inherits cWICBusinessObject

    Public Overridable Property ID As Guid

    Public Overridable Property EBTI_ID As Guid

    Public Overridable Property PCon_ID As Guid?

    Public Overridable Property LastUseDt As DateTimeOffset
    Public Overridable Property LastUseDtAsSaved As DateTimeOffset
    Public Overridable Property LastUseDtDate As Date

    Public Overridable Property DirectShipIn As Boolean

    Public Overridable Property InsertStfpID As Guid

    Public Overridable Property InsertDt As Date

    Public Overridable Property Quantity As Decimal

    Public Overridable Property FirstUseDt As DateTimeOffset
    Public Overridable Property FirstUseDtAsSaved As DateTimeOffset
    Public Overridable Property FirstUseDtDate As Date

    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Return MyBase.isNew OrElse MyBase.isChanged

    End Function

    ''' <summary>
    ''' This is the exact opposite of CheckIfSaveNeeded. cEBTIssuance.RemoveUnchanged relies on that
    ''' to decide whether to remove and dispose this line.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Return Not (MyBase.isNew OrElse MyBase.isChanged)

    End Function

    ''' <summary>
    ''' Copies every field, including the AsSaved values and the plain Date forms. The clone is
    ''' built with New, so the inherited flags come from the constructor rather than from this
    ''' object.
    ''' </summary>
    Public Overridable Function CloneMe() As cEBTIssuedFood

        Dim clone As New cEBTIssuedFood

        clone.ID = Me._ID

        clone.EBTI_ID = Me._EBTI_ID

        clone.PCon_ID = Me._PCon_ID

        clone.LastUseDt = Me._LastUseDt
        clone.LastUseDtAsSaved = Me._LastUseDtAsSaved
        clone.LastUseDtDate = Me._LastUseDtDate

        clone.DirectShipIn = Me._DirectShipIn

        clone.InsertStfpID = Me._InsertStfpID

        clone.InsertDt = Me._InsertDt

        clone.Quantity = Me._Quantity

        clone.FirstUseDt = Me._FirstUseDt
        clone.FirstUseDtAsSaved = Me._FirstUseDtAsSaved
        clone.FirstUseDtDate = Me._FirstUseDtDate

        Return clone

    End Function

    Private _DateRange As String

    ''' <summary>
    ''' The getter always builds the text from the two use dates. It reads _FirstUseDt straight from
    ''' its field but reads LastUseDt through the property, so an override of LastUseDt changes the
    ''' result while an override of FirstUseDt does not.
    ''' </summary>
    Public Overridable Property DateRange() As String

        Get

            ' Each date is formatted as a two-digit month, a two-digit day and a four-digit year,
            ' and the two are joined with " to ".
            Return Format(_FirstUseDt, "MM/dd/yyyy").ToString() + " to " + Format(LastUseDt, "MM/dd/yyyy").ToString()

        End Get
        Set(ByVal value As String)

            _DateRange = value

        End Set

    End Property

End Class
