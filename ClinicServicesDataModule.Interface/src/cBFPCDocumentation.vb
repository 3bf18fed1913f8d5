' Adds a constructor that fills every generated field of a new entry, taking both keys from its
' arguments, and a NameOfDoc text property that lies outside the generated fields.
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

<HasSelfValidation()> _
Partial Public Class cBFPCDocumentation
    Inherits cWICBusinessObject

#Region "Constructor"
    Public Sub New(ByVal value As Boolean, ByVal BFPCCID As Guid, ByVal BFPCTID As Guid)


        _ID = Guid.NewGuid()
        _BFPCC_ID = BFPCCID
        _BFPCT_ID = BFPCTID
        _InsertStfpID = Guid.NewGuid()
        ' Both timestamps come from separate UtcNow calls, so they can differ by a few ticks;
        ' InsertStfpID and ModifyStfpID get fresh random Guids.
        _InsertDt = DateTime.UtcNow()
        _ModifyDt = DateTime.UtcNow()
        _ModifyStfpID = Guid.NewGuid()
        If MyBase.isChanged Then
            _ModifyDt = DateTime.UtcNow()
            _ModifyStfpID = Guid.NewGuid()
        End If


    End Sub

#End Region

#Region "Properties"
    Private _nameOfDoc As String

    Public Property NameOfDoc() As String
        Get
            Return _nameOfDoc
        End Get
        Set(ByVal value As String)
            _nameOfDoc = value
        End Set
    End Property

#End Region

End Class
