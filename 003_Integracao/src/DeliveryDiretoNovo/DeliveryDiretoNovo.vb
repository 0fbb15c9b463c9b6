' Plain data classes with no behavior of their own: they describe an order's composite items,
' items, property groups and options, plus loyalty rewards, delivery areas with fee rules,
' addresses, scheduling and payment method. Items, property groups and options nest into a tree
' that any code reading these objects has to walk recursively.
Namespace DeliveryDiretoNovo
    Public Class compositeItems
        Public Property priceCalculationType As String
        Public propertiesPrice As ValorCorrente
        Public total As ValorCorrente
        ''' <summary>
        ''' Quantities such as amount are kept as text, so callers must parse them before doing
        ''' arithmetic.
        ''' </summary>
        Public Property amount As String
        Public Property customCode As String
        Public Property description As String
        Public Property comments As String
        Public Property id As String
        Public items As List(Of item)
        Public Property name As String
        ''' <summary>
        ''' This is an Integer here but a String in item, so copying the value between the two
        ''' classes needs a conversion.
        ''' </summary>
        Public Property ordersItemsId As Integer
        Public properties As List(Of properties)
        Public Property sequence As Integer
    End Class

    ''' <summary>
    ''' An item is also the base of options, so its properties list can hold options that carry
    ''' their own prices and properties, and so on to any depth.
    ''' </summary>
    Public Class item
        Public price As ValorCorrente
        Public propertiesPrice As ValorCorrente
        Public total As ValorCorrente
        Public Property amount As String
        Public Property customCode As String
        Public Property description As String
        Public Property comments As String
        Public Property id As String
        Public Property name As String
        Public Property ordersItemsId As String
        Public properties As List(Of properties)
        Public Property sequence As Integer
    End Class

    Public Class properties
        Public Property priceCalculationType As String
        Public Property description As String
        Public Property id As String
        ''' <summary>
        ''' This is the only Boolean flag in the namespace; isActive on deliveryArea is held as a
        ''' String instead.
        ''' </summary>
        Public Property isFractional As Boolean
        Public Property name As String
        Public options As List(Of options)
        Public Property ordersPropertiesId As String
        Public Property sequence As Integer
    End Class

    ''' <summary>
    ''' Options add no members, so an option has exactly the price, total, properties and identifier
    ''' fields of an item.
    ''' </summary>
    Public Class options
        Inherits item
    End Class

    Public Class loyaltyprogramReward
        Public Property id As String
        Public Property loyaltyprogramId As String
        Public Property benefitValue As String
        Public Property customCode As String
    End Class

    Public Class deliveryArea
        Public inactivationPeriod As inactivationPeriod
        Public Property id As String
        Public Property type As String
        Public Property minimumWaitingMinutes As String
        Public Property maximumWaitingMinutes As String
        Public deliveryFeePricingRule As deliveryFeePricingRule
        Public Property isActive As String
        Public Property name As String
    End Class

    Public Class deliveryFeePricingRule
        Public Property type As String
        ''' <summary>
        ''' Fixed price and free-delivery minimum use ValorCorrente, while the dynamic range and
        ''' price values below stay as Strings.
        ''' </summary>
        Public Property fixedPrice As ValorCorrente
        Public Property dynamicPriceStart As String
        Public Property dynamicPriceEnd As String
        Public Property dynamicPrice As String
        Public Property freeDeliveryMinimumOrder As ValorCorrente
        Public Property freeDeliveryTimeout As String
    End Class

    Public Class inactivationPeriod
        Public Property inactivationStart As String
        Public Property inactivationEnd As String
    End Class

    Public Class address
        Public Property city As String
        Public Property complement As String
        Public Property reference_point As String
        Public Property id As String
        Public Property neighborhood As String
        Public Property number As String
        Public Property state As String
        Public Property street As String
        Public Property zipcode As String
        ''' <summary>
        ''' Coordinates are kept as text and must be parsed before any distance or area check.
        ''' </summary>
        Public Property lat As String
        Public Property lng As String
    End Class


    Public Class scheduledOrder
        ''' <summary>
        ''' Both dates are plain strings, so any comparison or time arithmetic depends on whoever
        ''' reads them parsing them first.
        ''' </summary>
        Public Property appearDate As String
        Public Property scheduledDate As String
    End Class

    Public Class paymentMethod
        Public Property paymentsId As String
        Public Property name As String
    End Class

End Namespace
