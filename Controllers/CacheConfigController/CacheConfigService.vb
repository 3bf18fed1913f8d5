Imports TALMEBEX.CacheConfigController.Interface.Services

Namespace CacheConfigController.Services

    ''' <summary>
    ''' Keeps when the serialized-inventory list was last marked changed and how often, for the
    ''' screens that read the list to know they must read it again.
    ''' </summary>
    Public Class CacheConfigService
        Implements ICacheConfigService

        Private _serializedInventoryItemUpdates As Integer
        Private _serializedInventoryItemUpdatedAt As DateTime?

        ''' <summary>
        ''' How many times the serialized-inventory list was marked changed.
        ''' </summary>
        Public ReadOnly Property SerializedInventoryItemUpdates() As Integer
            Get
                Return _serializedInventoryItemUpdates
            End Get
        End Property

        ''' <summary>
        ''' When the serialized-inventory list was last marked changed; Nothing if never.
        ''' </summary>
        Public ReadOnly Property SerializedInventoryItemUpdatedAt() As DateTime?
            Get
                Return _serializedInventoryItemUpdatedAt
            End Get
        End Property

        Public Sub UpdateSerializedInventoryItem() Implements ICacheConfigService.UpdateSerializedInventoryItem
            _serializedInventoryItemUpdates += 1
            _serializedInventoryItemUpdatedAt = DateTime.Now
        End Sub

    End Class

End Namespace
