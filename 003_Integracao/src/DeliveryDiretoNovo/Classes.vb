Namespace DeliveryDiretoNovo
    ''' <summary>
    ''' Customer record; every member, birthDate included, is a String, so any date parsing or
    ''' format check is left to the code that reads it.
    ''' </summary>
    Public Class customer
        Public Property birthDate As String
        Public Property document As String
        Public Property email As String
        Public Property id As String
        Public Property firstName As String
        Public Property lastName As String
        Public Property telephone As String
    End Class

    ''' <summary>
    ''' Holds the monetary totals of an order; each entry is a ValorCorrente, so an amount always
    ''' travels with its currency.
    ''' </summary>
    Public Class total
        ''' <summary>
        ''' These are public fields, not properties like the scalar members elsewhere, so code that
        ''' reflects only over properties will not see them.
        ''' </summary>
        Public deliveryFee As ValorCorrente
        Public discount As ValorCorrente
        Public requiredChange As ValorCorrente
        Public serviceFee As ValorCorrente
        Public subtotal As ValorCorrente
        Public aw As ValorCorrente
    End Class
    ''' <summary>
    ''' Money as a value and currency pair; value is a String, so arithmetic needs an explicit
    ''' conversion, and an empty or malformed value fails only at that point.
    ''' </summary>
    Public Class ValorCorrente
        Public Property value As String
        Public Property currency As String
    End Class

    ''' <summary>
    ''' Paging counters, also strings; convert currentOffset and limit to numbers before computing
    ''' the next offset.
    ''' </summary>
    Public Class pagination
        Public Property currentOffset As String
        Public Property limit As String
        Public Property totalItems As String
    End Class

    ''' <summary>
    ''' Store order envelope: a status next to the order body held in data.
    ''' </summary>
    Public Class pedStore
        Public Property status As String
        Public data As dataStore

    End Class

    ''' <summary>
    ''' Order body; the nested objects (payment, values, requiredChange, items) are reference-type
    ''' fields and stay Nothing until something assigns them.
    ''' </summary>
    Public Class dataStore
        Public Property status As String
        Public payment As paymentMethodStore
        Public Property createdAt As String
        Public Property expectedTime As String
        Public Property source As String
        Public Property id As String
        Public Property statusReason As String
        Public values As total
        Public Property approvedAt As String
        ''' <summary>
        ''' requiredChange exists here and inside values, and nothing ties the two together, so code
        ''' reading the change amount should use one source consistently.
        ''' </summary>
        Public requiredChange As ValorCorrente
        Public items As List(Of itemsStore)
    End Class

    ''' <summary>
    ''' One ordered line: amount is the quantity as text, properties are the chosen options, item is
    ''' the catalog entry and pizzaItems holds the pizza parts.
    ''' </summary>
    Public Class itemsStore
        Public Property itemId As String
        Public Property amount As String
        Public properties As List(Of propertiesStore)
        Public totalPrice As ValorCorrente
        Public item As itemStore
        Public pizzaItems As List(Of pizzaItemsStore)
    End Class

    ''' <summary>
    ''' Pizza part: a size id, its quantity, the chosen flavors by id and its own selected options.
    ''' </summary>
    Public Class pizzaItemsStore
        Public Property pizzaSizeId As String
        Public Property amount As String
        Public flavors As List(Of flavorsStore)
        Public properties As List(Of propertiesStore)
    End Class

    Public Class flavorsStore
        Public Property pizzaFlavorId As String
    End Class

    ''' <summary>
    ''' Catalog entry; only hiddenWhenUnavailable and showAtCheckout are typed Boolean, so flags
    ''' such as isFractional are still strings.
    ''' </summary>
    Public Class itemStore
        Public Property description As String
        Public Property hiddenWhenUnavailable As Boolean
        Public Property customCode As String
        Public promotionalOldPrice As ValorCorrente
        Public Property showAtCheckout As Boolean
        Public Property dayLimitWithTheBadge As String
        Public Property name As String
        Public price As ValorCorrente
        Public Property type As String
        Public Property status As String
        Public Property viewOrder As String
        Public Property isFractional As String
        Public Property id As String
        Public Property encodedName As String
        Public Property image As String
        Public itemProperties As List(Of itemPropertiesStore)
    End Class

    ''' <summary>
    ''' Option group definition; comboMinChoices and comboMaxChoices are strings and must be
    ''' converted before checking a selection count.
    ''' </summary>
    Public Class itemPropertiesStore
        Public Property name As String
        Public Property description As String
        Public Property priceCalculationType As String
        Public Property choiceType As String
        Public Property isFractional As String
        Public Property id As String
        Public Property comboMinChoices As String
        Public Property comboMaxChoices As String
        Public Property viewOrder As String
        Public Property itemPropertyOptions As List(Of itemPropertyOptionsStore)
    End Class

    Public Class itemPropertyOptionsStore
        Public Property id As String
        Public basePrice As ValorCorrente
        Public Property status As String
        Public Property name As String
        Public Property description As String
        Public Property customCode As String
    End Class

    ''' <summary>
    ''' Options chosen for one property, linked to its definition through propertyId.
    ''' </summary>
    Public Class propertiesStore
        Public Property propertyId As String
        Public options As List(Of optionsStore)
    End Class

    ''' <summary>
    ''' price belongs to a single option; amount is its quantity as text.
    ''' </summary>
    Public Class optionsStore
        Public price As ValorCorrente
        Public Property optionId As String
        Public Property amount As String
    End Class

    Public Class paymentMethodStore
        Public Property type As String
        Public paymentDetails As paymentDetails
    End Class

    Public Class paymentDetails
        Public Property type As String
        Public Property creditcardId As String
    End Class
End Namespace
