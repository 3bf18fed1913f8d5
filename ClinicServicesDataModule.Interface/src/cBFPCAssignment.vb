' Pairs a required BFam_ID GUID with an optional BFPC_ID GUID as serializable get/set properties
' with no other logic.
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable()> _
Public Class cBFPCAssignment

#Region "Private variables"
    Private _BFam_ID As Guid
    ''' <summary>
    ''' Nothing means no BFPC_ID is set; BFam_ID reads Guid.Empty until assigned.
    ''' </summary>
    Private _BFPC_ID As Nullable(Of Guid)

#End Region

#Region "Properties"

    Public Property BFam_ID() As Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal Value As Guid)
            _BFam_ID = Value
        End Set
    End Property

    Public Property BFPC_ID() As Nullable(Of Guid)
        Get
            Return _BFPC_ID
        End Get
        Set(ByVal Value As Nullable(Of Guid))
            _BFPC_ID = Value
        End Set
    End Property

#End Region

End Class
