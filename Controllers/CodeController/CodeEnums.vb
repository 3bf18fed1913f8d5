' The code categories the callers name. Each member's value is its code category number, so a
' member can be passed wherever GetCodeDescription takes a category.

Namespace CodeController.Enums

    ''' <summary>
    ''' Code categories by table name.
    ''' </summary>
    Public Enum CodeTableName
        ParticipantCategory = 1
        WICChangeReason = 154
        WICStatus = 155
    End Enum

End Namespace

Namespace CodeController.Services

    ''' <summary>
    ''' Code categories by code name.
    ''' </summary>
    Public Enum CodeNames
        PARTICIPANT_TYPE = 1
        FULL_MONTH_BENEFIT = 57
        SEX = 133
        WIC_ACTION = 155
    End Enum

    ''' <summary>
    ''' Code categories by table.
    ''' </summary>
    Public Enum CodeTableEnum
        ParticipantType = 1
        BFAction = 34
        WICStatus = 155
    End Enum

    ''' <summary>
    ''' Code categories by the column they code.
    ''' </summary>
    Public Enum CodeIdentifier
        Participant_Type_Code = 1
        WIC_Status_Code = 155
    End Enum

End Namespace
