' Holds a roster result set: the current roster members, a separate list of deleted members and an
' exception slot, all exposed through overridable properties.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace Custom

  Public Class cMemberRosterDatasetEntity


    ''' <summary>
    ''' Stores an exception alongside the lists; it is Nothing until a caller sets it.
    ''' </summary>
    Private _entityException As System.Exception
    ''' <summary>
    ''' Both lists are created with the instance, so a new entity starts with two empty lists rather
    ''' than Nothing.
    ''' </summary>
    Private _cClinicRosterMemberList As ClientList(Of cClinicRosterMember) = New ClientList(Of cClinicRosterMember)()
    Private _cClinicRosterMemberDeletedList As ClientList(Of cClinicRosterMember) = New ClientList(Of cClinicRosterMember)()

    Public Overridable Property EntityException() As Exception
      Get
        Return _entityException
      End Get
      Set(ByVal value As Exception)
        _entityException = value
      End Set
    End Property

    'These should not be null
    Public Overridable Property cClinicRosterMemberList() As ClientList(Of cClinicRosterMember)
      Get
        Return _cClinicRosterMemberList
      End Get
      Set(ByVal value As ClientList(Of cClinicRosterMember))
        _cClinicRosterMemberList = value
      End Set
    End Property

    Public Overridable Property cClinicRosterMemberDeletedList() As ClientList(Of cClinicRosterMember)
      Get
        Return _cClinicRosterMemberDeletedList
      End Get
      Set(ByVal value As ClientList(Of cClinicRosterMember))
        _cClinicRosterMemberDeletedList = value
      End Set
    End Property
  End Class

End Namespace
