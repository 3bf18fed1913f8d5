Namespace CacheConfigController.Interface.Services

    ''' <summary>
    ''' The client's cached reference lists.
    ''' </summary>
    Public Interface ICacheConfigService

        ''' <summary>
        ''' Marks the cached serialized-inventory list (breast pumps and other issued items) as
        ''' changed, after an item was issued, recalled or retired.
        ''' </summary>
        Sub UpdateSerializedInventoryItem()

    End Interface

End Namespace
