' Carries a list of cBenefitsAvailable records, a list of records marked for deletion and a list
' of message strings, and decides what needs saving. CheckIfSaveNeeded asks each live record
' whether it needs saving and also treats any pending deletion as a reason to save.
' RemoveUnchanged prunes both lists down to records that still need sending and disposes each one
' it drops. Its result reports whether both lists are left with nothing to send.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities


Public Class cBenefitsAvailableDataSetEntity

   
#Region "Client Collections for Validation Messages"

    Private _cServiceMessages As New ClientList(Of String)
    Public Overridable Property cServiceMessages() As ClientList(Of String)
        Get
            Return _cServiceMessages
        End Get
        Set(ByVal Value As ClientList(Of String))
            _cServiceMessages = Value
        End Set
    End Property

#End Region


#Region "Client Collections for Datasource"

    Private _cBenefitsAvailableList As New ClientList(Of cBenefitsAvailable)
    Public Overridable Property cBenefitsAvailableList() As ClientList(Of cBenefitsAvailable)
        Get
            Return _cBenefitsAvailableList
        End Get
        Set(ByVal Value As ClientList(Of cBenefitsAvailable))
            _cBenefitsAvailableList = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Delete Processing"

    ''' <summary>
    ''' Holds records the user removed. They stay here so the removal can be sent, rather than
    ''' simply disappearing from cBenefitsAvailableList.
    ''' </summary>
    Private _cBenefitsAvailableDeletedList As New ClientList(Of cBenefitsAvailable)
    Public Overridable Property cBenefitsAvailableDeletedList() As ClientList(Of cBenefitsAvailable)
        Get
            Return _cBenefitsAvailableDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cBenefitsAvailable))
            _cBenefitsAvailableDeletedList = Value
        End Set
    End Property


#End Region


    Public Overridable Function CheckIfSaveNeeded() As Boolean

        'If any Benefits Available entity has changed then return true to save dataset
        Dim doSave As Boolean = False

        If Not doSave Then
            ' The loop stops at the first record that needs saving, so the remaining records are
            ' not checked.
            For Each benefitsAvailable As cBenefitsAvailable In _cBenefitsAvailableList
                doSave = benefitsAvailable.CheckIfSaveNeeded()
                If doSave Then Exit For

            Next
        End If

        ' A pending deletion forces a save even when every live record is unchanged.
        doSave = doSave OrElse _cBenefitsAvailableDeletedList.Count > 0


        CheckIfSaveNeeded = doSave

    End Function


    Public Overridable Function RemoveUnchanged() As Boolean

        'Remove from the dataset all entities that is not changed
        '         returns true if all entities in dataset are removed

        'handles Client benefits available list
        RemoveUnchanged = True
        Dim ind As Integer = 0

        ' Count is re-read on every pass, and ind advances only when a record is kept, because
        ' RemoveAt shifts later records down. For example, with an unchanged record A followed by
        ' an edited record B, A is removed and B moves to index 0. B is then kept, so the result
        ' becomes False.
        Do While ind <= _cBenefitsAvailableList.Count - 1
            If _cBenefitsAvailableList(ind).RemoveUnchanged() Then
                Dim cBenefitsAvailable As cBenefitsAvailable = _cBenefitsAvailableList(ind)
                _cBenefitsAvailableList.RemoveAt(ind)
                cBenefitsAvailable.Dispose()
            Else
                ind += 1
                RemoveUnchanged = False
            End If
        Loop

        ind = 0

        Do While ind <= _cBenefitsAvailableDeletedList.Count - 1
            ' A deleted record that is still new never reached storage, so there is nothing to
            ' delete and it is discarded. Any other deleted record is kept and makes the result
            ' False.
            If _cBenefitsAvailableDeletedList(ind).isNew Then
                Dim cBenefitsAvailable As cBenefitsAvailable = _cBenefitsAvailableDeletedList(ind)
                _cBenefitsAvailableDeletedList.RemoveAt(ind)
                cBenefitsAvailable.Dispose()
            Else
                ind += 1
                RemoveUnchanged = False
            End If
        Loop


    End Function

End Class
