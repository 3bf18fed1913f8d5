Namespace [Interface].BusinessEntities

    ''' <summary>
    ''' A lower and an upper bound.
    ''' </summary>
    Public Class MinMaxPair(Of T)
        Public Property MinValue As T
        Public Property MaxValue As T
    End Class

    ''' <summary>
    ''' Conversions between the imperial units the records hold and the metric units of the growth charts.
    ''' </summary>
    Public NotInheritable Class MetricConvertor

        Private Sub New()
        End Sub

        Public Shared Function ToCMs(ByVal inches As Decimal) As Decimal
            Return inches * 2.54D
        End Function

        Public Shared Function ToKGs(ByVal pounds As Decimal) As Decimal
            Return pounds * 0.45359237D
        End Function

        Public Shared Function ToPounds(ByVal kilograms As Decimal) As Decimal
            Return kilograms / 0.45359237D
        End Function

    End Class

    ''' <summary>
    ''' Code categories of the clinic services code tables.
    ''' </summary>
    Public Enum WIC_Code_Category_ClinicServices_Code As Integer
        App_Type_cd = 30
    End Enum

End Namespace

Namespace [Interface].BusinessEntities.Workflow

    ''' <summary>
    ''' Base of records that take part in an activity's actions.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class cWICActivitySpecificActionable
        Inherits cWICBusinessObject
    End Class

End Namespace
