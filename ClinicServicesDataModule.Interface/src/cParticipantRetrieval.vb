' Holds a participant lookup row: family, clinic and local agency numbers, a full name, an
' optional card number, audit fields, and an end date kept in three forms. LAIDClinicID joins the
' agency and clinic numbers into one display key. CheckIfSaveNeeded, RemoveUnchanged and CloneMe
' follow the same save and copy rules as the sibling classes. Neither constructor sets a field, so
' every value comes through the setters, which CloneMe also uses.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable(), HasSelfValidation()> _
Public Class cParticipantRetrieval
   Inherits cWICBusinessObject

   Private _ID As Guid
   Private _Part_ID As Guid
   Private _FFFamilyID As Integer
   ''' <summary>
   ''' A value of 0 here or in FFLocalAgencyID makes LAIDClinicID return an empty string.
   ''' </summary>
   Private _FFClinicID As Integer
   ''' <summary>
   ''' Declared as Short, so agency numbers range from -32768 to 32767.
   ''' </summary>
   Private _FFLocalAgencyID As Short
   Private _PGFullName As String
   Private _InsertStfpID As Guid
   Private _InsertDt As DateTime
   Private _ModifyStfpID As Guid
   Private _ModifyDt As DateTime
   ''' <summary>
   ''' Nullable, so a row with no card holds Nothing instead of 0.
   ''' </summary>
   Private _EBTCardNr As Nullable(Of Decimal)
   ''' <summary>
   ''' EndDt, EndDtAsSaved and EndDtDate are separate fields, each with its own setter. Nothing in
   ''' this class derives one from another, so a caller that changes EndDt must update the other two
   ''' itself if they are to agree.
   ''' </summary>
   Private _EndDt As DateTimeOffset
   Private _EndDtAsSaved As DateTimeOffset
   Private _EndDtDate As DateTime

   ''' <summary>
   ''' All fields, ID included, keep their defaults after this constructor runs.
   ''' </summary>
   Public Sub New(ByVal isNew As Boolean)

   End Sub

   ''' <summary>
   ''' Returns "agency-clinic" only when both numbers are nonzero. For example, agency 12 and clinic
   ''' 305 give "12-305". If either number is 0 the result is an empty string, not a partial key.
   ''' Negative numbers pass the check and print with their minus sign.
   ''' </summary>
   Public ReadOnly Property LAIDClinicID() As String
      Get
         Dim msg As String = String.Empty
         If Not _FFLocalAgencyID = 0 Then
            If Not _FFClinicID = 0 Then
               msg = _FFLocalAgencyID.ToString + "-" + _FFClinicID.ToString
            End If
         End If
         Return msg
      End Get
   End Property

   Public Sub New()

   End Sub

   Public Overridable Property ID() As Guid
      Get
         Return _ID
      End Get
      Set(ByVal value As Guid)
         _ID = value
      End Set
   End Property

   Public Overridable Property Part_ID() As Guid
      Get
         Return _Part_ID
      End Get
      Set(ByVal value As Guid)
         _Part_ID = value
      End Set
   End Property

   Public Overridable Property FFFamilyID() As Integer
      Get
         Return _FFFamilyID
      End Get
      Set(ByVal value As Integer)
         _FFFamilyID = value
      End Set
   End Property

   Public Overridable Property FFClinicID() As Integer
      Get
         Return _FFClinicID
      End Get
      Set(ByVal value As Integer)
         _FFClinicID = value
      End Set
   End Property

   Public Overridable Property FFLocalAgencyID() As Short
      Get
         Return _FFLocalAgencyID
      End Get
      Set(ByVal value As Short)
         _FFLocalAgencyID = value
      End Set
   End Property

   Public Overridable Property PGFullName() As String
      Get
         Return _PGFullName
      End Get
      Set(ByVal value As String)
         _PGFullName = value
      End Set
   End Property

   Public Overridable Property InsertStfpID() As Guid
      Get
         Return _InsertStfpID
      End Get
      Set(ByVal value As Guid)
         _InsertStfpID = value
      End Set
   End Property

   Public Overridable Property InsertDt() As DateTime
      Get
         Return _InsertDt
      End Get
      Set(ByVal value As DateTime)
         _InsertDt = value
      End Set
   End Property

   Public Overridable Property ModifyStfpID() As Guid
      Get
         Return _ModifyStfpID
      End Get
      Set(ByVal value As Guid)
         _ModifyStfpID = value
      End Set
   End Property

   Public Overridable Property ModifyDt() As DateTime
      Get
         Return _ModifyDt
      End Get
      Set(ByVal value As DateTime)
         _ModifyDt = value
      End Set
   End Property

   Public Overridable Property EBTCardNr() As Nullable(Of Decimal)
      Get
         Return _EBTCardNr
      End Get
      Set(ByVal value As Nullable(Of Decimal))
         _EBTCardNr = value
      End Set
   End Property

   Public Overridable Property EndDt() As DateTimeOffset
      Get
         Return _EndDt
      End Get
      Set(ByVal value As DateTimeOffset)
         _EndDt = value
      End Set
   End Property

   Public Overridable Property EndDtAsSaved() As DateTimeOffset
      Get
         Return _EndDtAsSaved
      End Get
      Set(ByVal value As DateTimeOffset)
         _EndDtAsSaved = value
      End Set
   End Property

   Public Overridable Property EndDtDate() As DateTime
      Get
         Return _EndDtDate
      End Get
      Set(ByVal value As DateTime)
         _EndDtDate = value
      End Set
   End Property

   ''' <summary>
   ''' Returns True when the object is new or changed. RemoveUnchanged is its exact negation.
   ''' </summary>
   Public Overridable Function CheckIfSaveNeeded() As Boolean
      Return isNew OrElse isChanged
   End Function

   Public Overridable Function RemoveUnchanged() As Boolean
      Return Not (isNew OrElse isChanged)
   End Function

   ''' <summary>
   ''' Copies all fourteen fields. The dates and the nullable card number are value types, so the
   ''' copy does not share them with this object.
   ''' </summary>
   Public Overridable Function CloneMe() As cParticipantRetrieval
      Return New cParticipantRetrieval() With {.ID = _ID, .Part_ID = _Part_ID, .FFFamilyID = _FFFamilyID, .FFClinicID = _FFClinicID, .FFLocalAgencyID = _FFLocalAgencyID, .PGFullName = _PGFullName, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .ModifyStfpID = _ModifyStfpID, .ModifyDt = _ModifyDt, .EBTCardNr = _EBTCardNr, .EndDt = _EndDt, .EndDtAsSaved = _EndDtAsSaved, .EndDtDate = _EndDtDate}
   End Function

 End Class
