' Holds one risk entry linked to the ids II_ID and PRC_ID, with insert and modify stamps. Passing
' True to the three-argument constructor fills in a new ID, both links and the stamps. The save
' checks read isNew and isChanged from cWICBusinessObject. CloneMe builds a copy through the empty
' constructor.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
<Serializable(), HasSelfValidation()> _
Public Class cInfantInterviewRisk
    Inherits cWICBusinessObject
    Public Sub New(ByVal isNew As Boolean, ByVal infantid As Guid, ByVal riskid As Guid)
        If isNew Then
            _ID = Guid.NewGuid()


            _II_ID = infantid


            _PRC_ID = riskid


            ' Both timestamps are UTC and are read separately, so InsertDt and ModifyDt may differ
            ' by a few ticks.
            _InsertDt = Date.UtcNow


            ' The staff ids get fresh random Guids, not ids supplied by a caller.
            _InsertStfpID = Guid.NewGuid()


            _ModifyDt = Date.UtcNow


            _ModifyStfpID = Guid.NewGuid()
        End If
    End Sub

    ''' <summary>
    ''' Leaves every property at its default; CloneMe relies on this before copying values in.
    ''' </summary>
    Public Sub New()


    End Sub

    Public Overridable Property ID() As Guid

    Public Overridable Property II_ID() As Guid

    Public Overridable Property PRC_ID() As Guid

    Public Overridable Property RiskCd() As String

    Public Overridable Property RiskList() As String


    Public Overridable Property InsertStfpID() As Guid

    Public Overridable Property InsertDt() As Date

    Public Overridable Property ModifyStfpID() As Guid

    Public Overridable Property ModifyDt() As Date


    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged

    End Function
    Public Overridable Function RemoveUnchanged() As Boolean
        ' This is always the exact negation of CheckIfSaveNeeded.
        Return Not (isNew OrElse isChanged)
    End Function

    Public Overridable Function CloneMe() As cInfantInterviewRisk
        Dim temp As New cInfantInterviewRisk()

        ' The clone keeps the same ID and links, so it refers to the same record.
        temp.ID = _ID

        temp.II_ID = _II_ID

        temp.PRC_ID = _PRC_ID

        temp.RiskCd = _RiskCd

        temp.RiskList = _RiskList


        temp.InsertStfpID = _InsertStfpID

        temp.InsertDt = _InsertDt

        temp.ModifyStfpID = _ModifyStfpID

        temp.ModifyDt = _ModifyDt


        Return temp

    End Function
End Class
