' Defines plain data classes with no behavior that model an Uber Eats order feed. Orders lists
' summary Ordernacao entries, Token holds an access token, and Order is the full record, which
' nests store, eaters, cart, payment and packaging objects. Item and ModifierGroup refer to each
' other, so a cart forms a tree of choices of any depth. Nested objects are public fields and
' scalars are properties, and Newtonsoft.Json, which the file imports, maps both kinds by name.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports RestSharp

Namespace UberEats


    ''' <summary>
    ''' The only member is the orders array, and until it is assigned it is Nothing rather than
    ''' empty.
    ''' </summary>
    Public Class Orders
        Public orders() As Ordernacao
    End Class
    ''' <summary>
    ''' A lighter counterpart of Order, holding only the id, current_state and placed_at that both
    ''' classes share.
    ''' </summary>
    Public Class Ordernacao
        Public Property id As String
        Public Property current_state As String
        Public Property placed_at As String
    End Class
    Public Class Token
        Public Property access_token As String
    End Class

    Public Class Order
        Public Property id As String
        Public Property display_id As String
        Public Property external_reference_id As String
        Public Property current_state As String
        Public Property type As String

        ''' <summary>
        ''' Order keeps both a single eater and an eaters array, and nothing here ties the two
        ''' together, so either may be filled on its own.
        ''' </summary>
        Public eater As Eater
        Public Store As Store
        Public Property placed_at As String
        Public Property estimated_ready_for_pickup_at As String
        Public eaters() As Eater
        Public cart As Cart
        Public payment As payment
        Public packaging As Packaging
        Public Property obsClient As String
    End Class
    Public Class Store
        Public Property id As String
        Public Property name As String
    End Class

    Public Class Eater
        Public Property first_name As String
        Public Property last_name As String
        Public Property phone As String
        Public Property phone_code As String
        Public Property id As String
        Public delivery As delivery
    End Class

    Public Class delivery
        Public location As location
        Public Property type As String
        Public Property notes As String
    End Class
    Public Class location
        Public Property unit_number As String
        Public Property type As String
        Public Property street_address As String
        Public Property google_place_id As String
    End Class

    ''' <summary>
    ''' Holds one monetary value: amount as a Double, currency_code beside it, and formatted_amount
    ''' as a separate display string that is not derived from amount.
    ''' </summary>
    Public Class base_price
        Public Property amount As Double
        Public Property currency_code As String
        Public Property formatted_amount As String
    End Class
    Public Class price
        Public unit_price As base_price
        Public total_price As base_price
        Public base_unit_price As base_price
        Public base_total_price As base_price
    End Class
    Public Class item
        Public Property id As String
        Public Property title As String
        Public Property external_data As String
        ''' <summary>
        ''' quantity is a Double while default_quantity is an Integer, so only quantity can hold a
        ''' fractional count such as 1.5.
        ''' </summary>
        Public Property quantity As Double
        Public Property vinculo As String
        Public Property IdVinculo As Integer
        Public price As price
        ''' <summary>
        ''' Each selected modifier group holds further item objects, which can hold their own groups
        ''' in turn, so code that walks a cart has to recurse until an array is Nothing.
        ''' </summary>
        Public selected_modifier_groups() As ModifierGroup
        Public special_requests() As SpecialRequests
        Public Property default_quantity As Integer
    End Class
    Public Class ModifierGroup
        Public Property id As String
        Public Property title As String
        Public Property external_data As String
        Public Property IdVinculo As Integer
        Public selected_items() As item
        ''' <summary>
        ''' removed_items reuses item, so a removed choice carries the same fields as a selected
        ''' one, price included.
        ''' </summary>
        Public removed_items() As item

    End Class
    Public Class SpecialRequests
        Public allergy As Allergy
    End Class
    Public Class Allergy
        Public allergens_to_exclude() As Allergen
        Public Property allergy_instructions As String
    End Class
    Public Class Allergen
        ''' <summary>
        ''' type is an array, so one allergen entry can list several types next to its free-form
        ''' text.
        ''' </summary>
        Public type() As String
        Public Property freeform_text As String
    End Class

    Public Class Cart
        Public items() As item
        Public Property special_instructions As String
        Public fulfillment_issues() As FulfillmentIssue
    End Class
    Public Class FulfillmentIssue
        Public Property fulfillment_issue_type As String
        Public Property fulfillment_action_type As String
        Public root_item As item
        Public item_availability_info As ItemAvailabilityInfo
    End Class
    Public Class ItemAvailabilityInfo
        ''' <summary>
        ''' These are counts for root_item; for example, 3 requested and 2 available leaves a
        ''' shortfall of one.
        ''' </summary>
        Public Property items_requested As Integer
        Public Property items_available As Integer
    End Class

    Public Class Packaging
        Public disposable_items As DisposableItems
    End Class
    Public Class DisposableItems
        Public Property should_include As Boolean
    End Class


    Public Class charges
        Public total As base_price
        Public sub_total As base_price
        Public tax As base_price
        Public total_fee As base_price
        Public total_fee_tax As base_price
        Public delivery_fee As base_price
        Public bag_fee As base_price
        Public cash_amount_due As base_price
    End Class

    Public Class payment
        Public charges As charges
        Public promotions As promotions
    End Class
    Public Class promotions
        Public bx() As promotion
    End Class
    Public Class promotion

        Public Property external_promotion_id As String
        Public Property promo_type As String
        Public Property promo_discount_value As Double
        Public Property promo_discount_percentage As Double
        Public Property promo_delivery_fee_value As Double

        Public discount_items() As DiscountItem

    End Class
    Public Class DiscountItem
        Public Property external_id As String
        Public Property discounted_quantity As Double
    End Class
    Public Class reason
        Public Property ir As String
    End Class

End Namespace
