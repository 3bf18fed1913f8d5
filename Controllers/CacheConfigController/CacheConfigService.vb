Imports TALMEBEX.CacheConfigController.Interface.Services

Namespace CacheConfigController.Services

    ''' <summary>
    ''' Tells the cached serialized-inventory list that it changed. This client keeps no such list in memory,
    ''' so every reader already reads it anew and there is nothing to refresh.
    ''' </summary>
    Public Class CacheConfigService
        Implements ICacheConfigService

        Public Sub UpdateSerializedInventoryItem() Implements ICacheConfigService.UpdateSerializedInventoryItem
        End Sub

    End Class

End Namespace
