' Defines the classes that an order payload from the merchant API is read into, with Json.NET's
' default rules. No JsonProperty attributes are applied, so each JSON key fills the public
' property or field with the same name, matched without regard to case. Order is the root. Its
' public fields hold nested objects: Merchant, customer with its phone, delivery with
' deliveryAddress and coordinates, plus lists of items (each with its own options) and
' additionalFees (each with liabilities). Scalar values sit behind properties with private backing
' fields, and no class computes or checks anything: each value is only what a deserializer or
' caller assigns.
Imports Newtonsoft.Json

Namespace IFoodMerchantAPI

    ''' <summary>
    ''' One entry of Order.items. Renaming any property changes which JSON key fills it, because
    ''' matching is by name. Besides payload values it has sequencia, IndiceAgru, IdVinculo and
    ''' Vinculo, which hold whatever is assigned and otherwise keep their declared starting values.
    ''' </summary>
    Public Class items
        Private _unitPrice As Double
        Private _quantity As Double
        Private _externalCode As String
        Private _totalPrice As Double
        Private _index As Integer
        Private _unit As String
        Private _ean As String
        Private _price As Double
        Private _observations As String
        Private _imageUrl As String
        Private _name As String
        ''' <summary>
        ''' A public field, not a property, which Json.NET fills all the same. No code here creates
        ''' the list, so it stays Nothing when the payload has no options key or sends null. Test it
        ''' before a For Each, or the loop throws a NullReferenceException.
        ''' </summary>
        Public options As List(Of options)
        Private _id As String
        Private _optionsPrice As Double
        Private _sequencia As String
        Private _IndiceAgru As String
        Private _IdVinculo As Integer
        ''' <summary>
        ''' Starts as an empty String rather than Nothing, so string calls on Vinculo work for an
        ''' item whose payload never set it. An explicit JSON null or a Nothing assignment still
        ''' replaces it.
        ''' </summary>
        Private _Vinculo As String = ""

        Public Property unitPrice As Double
            Get
                Return Me._unitPrice
            End Get
            Set(value As Double)
                Me._unitPrice = value
            End Set
        End Property

        ''' <summary>
        ''' Typed Double, so a fractional quantity such as 0.5 survives deserialization. An Integer
        ''' here would make Json.NET throw on any non-whole JSON number.
        ''' </summary>
        Public Property quantity As Double
            Get
                Return Me._quantity
            End Get
            Set(value As Double)
                ' Writes the same backing field as the getter; the missing Me. prefix changes
                ' nothing.
                _quantity = value
            End Set
        End Property

        ''' <summary>
        ''' Held as text. A code the payload sends as a JSON string keeps leading zeros, which a
        ''' numeric type would drop.
        ''' </summary>
        Public Property externalCode As String
            Get
                Return Me._externalCode
            End Get
            Set(value As String)
                _externalCode = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as received. Nothing here derives it from unitPrice, quantity or optionsPrice, so
        ''' changing one of those alone leaves totalPrice out of step.
        ''' </summary>
        Public Property totalPrice As Double
            Get
                Return Me._totalPrice
            End Get
            Set(value As Double)
                Me._totalPrice = value
            End Set
        End Property

        ''' <summary>
        ''' An Integer that reads 0 when the key is absent, so a missing index cannot be told apart
        ''' from an explicit 0.
        ''' </summary>
        Public Property index As Integer
            Get
                Return Me._index
            End Get
            Set(value As Integer)
                Me._index = value
            End Set
        End Property

        Public Property unit As String
            Get
                Return Me._unit
            End Get
            Set(value As String)
                Me._unit = value
            End Set
        End Property

        ''' <summary>
        ''' Text, not a number, so a barcode's leading zero and its full digit count are kept.
        ''' </summary>
        Public Property ean As String
            Get
                Return Me._ean
            End Get
            Set(value As String)
                Me._ean = value
            End Set
        End Property

        Public Property price As Double
            Get
                Return Me._price
            End Get
            Set(value As Double)
                Me._price = value
            End Set
        End Property

        Public Property observations As String
            Get
                Return Me._observations
            End Get
            Set(value As String)
                Me._observations = value
            End Set
        End Property

        ''' <summary>
        ''' Kept as plain text. Nothing checks that it is a well-formed address before callers use
        ''' it.
        ''' </summary>
        Public Property imageUrl As String
            Get
                Return Me._imageUrl
            End Get
            Set(value As String)
                Me._imageUrl = value
            End Set
        End Property

        Public Property name As String
            Get
                Return Me._name
            End Get
            Set(value As String)
                Me._name = value
            End Set
        End Property

        ''' <summary>
        ''' A String, so identifiers are compared as text, with ordinal or culture rules as the
        ''' caller picks.
        ''' </summary>
        Public Property id As String
            Get
                Return Me._id
            End Get
            Set(value As String)
                Me._id = value
            End Set
        End Property

        ''' <summary>
        ''' Like totalPrice, this holds only the value received. It is never summed from the prices
        ''' in options.
        ''' </summary>
        Public Property optionsPrice As Double
            Get
                Return Me._optionsPrice
            End Get
            Set(value As Double)
                Me._optionsPrice = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as Nothing until assigned. Unlike Vinculo it has no empty-string default, so
        ''' callers must allow for Nothing.
        ''' </summary>
        Public Property sequencia As String
            Get
                Return Me._sequencia
            End Get
            Set(value As String)
                Me._sequencia = value
            End Set
        End Property

        ''' <summary>
        ''' A String here and in options, while options.Indice is an Integer. Comparing the two
        ''' needs an explicit conversion.
        ''' </summary>
        Public Property IndiceAgru As String
            Get
                Return Me._IndiceAgru
            End Get
            Set(value As String)
                Me._IndiceAgru = value
            End Set
        End Property

        ''' <summary>
        ''' An Integer that defaults to 0, so 0 also means "never assigned".
        ''' </summary>
        Public Property IdVinculo As Integer
            Get
                Return Me._IdVinculo
            End Get
            Set(value As Integer)
                Me._IdVinculo = value
            End Set
        End Property

        Public Property Vinculo As String
            Get
                Return Me._Vinculo
            End Get
            Set(value As String)
                Me._Vinculo = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One option chosen for an items entry, reached through items.options. Besides payload values
    ''' it carries the Processado flag, five VendaFracao flags, four HabilitaVendaFracao flags,
    ''' IdVinculo, Vinculo, Indice and EhPizza. These start at False, 0 or empty and change only by
    ''' assignment.
    ''' </summary>
    Public Class options

        Private _unitPrice As Double
        Private _unit As String
        Private _ean As String
        Private _quantity As Double
        Private _externalCode As String
        Private _price As Double
        Private _name As String
        Private _index As Integer
        Private _id As String
        ''' <summary>
        ''' addition is stored separately from price and unitPrice. No code here adds it to either.
        ''' </summary>
        Private _addition As Double
        Private _IndiceAgru As String
        ''' <summary>
        ''' The explicit False, like those on the other Boolean fields below, equals the Boolean
        ''' default. It only makes each starting state visible.
        ''' </summary>
        Private _Processado As Boolean = False
        Private _VendaFracaoMeio As Boolean = False
        Private _VendaFracaoTerco As Boolean = False
        Private _VendaFracaoQuarto As Boolean = False
        Private _VendaFracaoQuinto As Boolean = False
        ''' <summary>
        ''' Five VendaFracao flags exist, but only four HabilitaVendaFracao flags follow. Code that
        ''' pairs each VendaFracao flag with a Habilita flag has no partner for
        ''' VendaFracao75PorCento.
        ''' </summary>
        Private _VendaFracao75PorCento As Boolean = False
        Private _HabilitaVendaFracaoMeio As Boolean = False
        Private _HabilitaVendaFracaoTerco As Boolean = False
        Private _HabilitaVendaFracaoQuarto As Boolean = False
        Private _HabilitaVendaFracaoQuinto As Boolean = False
        Private _IdVinculo As Integer
        Private _Vinculo As String = ""
        ''' <summary>
        ''' The = 0 is the Integer default. A fresh option and an option explicitly given Indice 0
        ''' look the same.
        ''' </summary>
        Private _Indice As Integer = 0
        ''' <summary>
        ''' A Boolean flag that starts False. No property here sets it from name or any other value.
        ''' </summary>
        Private _EhPizza As Boolean = False

        Public Property unitPrice As Double
            Get
                Return Me._unitPrice
            End Get
            Set(value As Double)
                Me._unitPrice = value
            End Set
        End Property

        Public Property unit As String
            Get
                Return Me._unit
            End Get
            Set(value As String)
                Me._unit = value
            End Set
        End Property

        Public Property ean As String
            Get
                Return Me._ean
            End Get
            Set(value As String)
                Me._ean = value
            End Set
        End Property

        ''' <summary>
        ''' A Double, so option quantities may be fractional, as in items.quantity.
        ''' </summary>
        Public Property quantity As Double
            Get
                Return Me._quantity
            End Get
            Set(value As Double)
                Me._quantity = value
            End Set
        End Property

        Public Property externalCode As String
            Get
                Return Me._externalCode
            End Get
            Set(value As String)
                Me._externalCode = value
            End Set
        End Property

        Public Property price As Double
            Get
                Return Me._price
            End Get
            Set(value As Double)
                Me._price = value
            End Set
        End Property

        Public Property name As String
            Get
                Return Me._name
            End Get
            Set(value As String)
                Me._name = value
            End Set
        End Property

        Public Property index As Integer
            Get
                Return Me._index
            End Get
            Set(value As Integer)
                Me._index = value
            End Set
        End Property

        Public Property id As String
            Get
                Return Me._id
            End Get
            Set(value As String)
                Me._id = value
            End Set
        End Property

        Public Property addition As Double
            Get
                Return Me._addition
            End Get
            Set(value As Double)
                Me._addition = value
            End Set
        End Property

        Public Property IndiceAgru As String
            Get
                Return Me._IndiceAgru
            End Get
            Set(value As String)
                Me._IndiceAgru = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing in the class resets it. An options instance that is reused or cached keeps True
        ''' once set, until a caller assigns False.
        ''' </summary>
        Public Property Processado As Boolean
            Get
                Return Me._Processado
            End Get
            Set(value As Boolean)
                Me._Processado = value
            End Set
        End Property

        ''' <summary>
        ''' The VendaFracao setters are independent. Setting one to True does not clear the others,
        ''' so several can be True at once unless callers keep them exclusive.
        ''' </summary>
        Public Property VendaFracaoMeio As Boolean
            Get
                Return Me._VendaFracaoMeio
            End Get
            Set(value As Boolean)
                Me._VendaFracaoMeio = value
            End Set
        End Property

        Public Property VendaFracaoTerco As Boolean
            Get
                Return Me._VendaFracaoTerco
            End Get
            Set(value As Boolean)
                Me._VendaFracaoTerco = value
            End Set
        End Property

        Public Property VendaFracaoQuarto As Boolean
            Get
                Return Me._VendaFracaoQuarto
            End Get
            Set(value As Boolean)
                Me._VendaFracaoQuarto = value
            End Set
        End Property

        Public Property VendaFracaoQuinto As Boolean
            Get
                Return Me._VendaFracaoQuinto
            End Get
            Set(value As Boolean)
                Me._VendaFracaoQuinto = value
            End Set
        End Property

        Public Property VendaFracao75PorCento As Boolean
            Get
                Return Me._VendaFracao75PorCento
            End Get
            Set(value As Boolean)
                Me._VendaFracao75PorCento = value
            End Set
        End Property

        ''' <summary>
        ''' The Habilita flags are separate fields from the VendaFracao flags. Neither setter reads
        ''' or changes the other group.
        ''' </summary>
        Public Property HabilitaVendaFracaoMeio As Boolean
            Get
                Return Me._HabilitaVendaFracaoMeio
            End Get
            Set(value As Boolean)
                Me._HabilitaVendaFracaoMeio = value
            End Set
        End Property

        Public Property HabilitaVendaFracaoTerco As Boolean
            Get
                Return Me._HabilitaVendaFracaoTerco
            End Get
            Set(value As Boolean)
                Me._HabilitaVendaFracaoTerco = value
            End Set
        End Property

        Public Property HabilitaVendaFracaoQuarto As Boolean
            Get
                Return Me._HabilitaVendaFracaoQuarto
            End Get
            Set(value As Boolean)
                Me._HabilitaVendaFracaoQuarto = value
            End Set
        End Property

        Public Property HabilitaVendaFracaoQuinto As Boolean
            Get
                Return Me._HabilitaVendaFracaoQuinto
            End Get
            Set(value As Boolean)
                Me._HabilitaVendaFracaoQuinto = value
            End Set
        End Property

        Public Property IdVinculo As Integer
            Get
                Return Me._IdVinculo
            End Get
            Set(value As Integer)
                Me._IdVinculo = value
            End Set
        End Property

        Public Property Vinculo As String
            Get
                Return Me._Vinculo
            End Get
            Set(value As String)
                Me._Vinculo = value
            End Set
        End Property

        ''' <summary>
        ''' A counter-style Integer owned by callers. The class never increments it.
        ''' </summary>
        Public Property Indice As Integer
            Get
                Return Me._Indice
            End Get
            Set(value As Integer)
                Me._Indice = value
            End Set
        End Property

        ''' <summary>
        ''' Stays False unless a caller assigns True. Deserialization sets it only if the payload
        ''' carries a matching ehPizza key.
        ''' </summary>
        Public Property EhPizza As Boolean
            Get
                Return Me._EhPizza
            End Get
            Set(value As Boolean)
                Me._EhPizza = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One extra charge on the order, listed in Order.additionalFees. Its type and description
    ''' strings are taken as received, with no fixed set of values checked here.
    ''' </summary>
    Public Class additionalFees

        Private _type As String
        Private _value As Double
        Private _description As String
        Private _fullDescription As String
        ''' <summary>
        ''' A public field left as Nothing when the fee has no liabilities key. Check it before
        ''' iterating.
        ''' </summary>
        Public liabilities As List(Of liabilities)

        Public Property type As String
            Get
                Return Me._type
            End Get
            Set(value As String)
                Me._type = value
            End Set
        End Property

        ''' <summary>
        ''' Inside the setter, value names the parameter, not this property, so Me._value = value
        ''' stores the incoming number rather than reading the property back.
        ''' </summary>
        Public Property value As Double
            Get
                Return Me._value
            End Get
            Set(value As Double)
                Me._value = value
            End Set
        End Property

        Public Property description As String
            Get
                Return Me._description
            End Get
            Set(value As String)
                Me._description = value
            End Set
        End Property

        Public Property fullDescription As String
            Get
                Return Me._fullDescription
            End Get
            Set(value As String)
                Me._fullDescription = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One share entry under an additionalFees item, pairing a name with a percentage.
    ''' </summary>
    Public Class liabilities

        Private _name As String
        Private _percentage As Double

        Public Property name As String
            Get
                Return Me._name
            End Get
            Set(value As String)
                Me._name = value
            End Set
        End Property
        ''' <summary>
        ''' Stored as given. Nothing checks its range or whether it is written as 0–1 or 0–100.
        ''' </summary>
        Public Property percentage As Double
            Get
                Return Me._percentage
            End Get
            Set(value As Double)
                Me._percentage = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Root of the payload. Nested objects are public fields that stay Nothing when their key is
    ''' missing or null. delivery, schedule, indoor and takeout are separate fields, and nothing
    ''' here ties them to orderType or stops several from being set, so callers choose which one to
    ''' read.
    ''' </summary>
    Public Class Order
        Public benefits As List(Of benefits)
        Private _orderType As String
        Public payments As payments
        ''' <summary>
        ''' VB names ignore case, so this field and the type Merchant share a name. Inside Order, an
        ''' expression such as merchant.name reaches the field.
        ''' </summary>
        Public merchant As Merchant
        Private _salesChannel As String
        Public picking As picking
        Private _orderTiming As String
        ''' <summary>
        ''' Timestamps such as createdAt and preparationStartDateTime are typed String. Any parsing
        ''' into Date, and the culture or format used, is left to callers.
        ''' </summary>
        Private _createdAt As String
        ''' <summary>
        ''' Field and type share the name total, so inside Order the bare name in an expression
        ''' means the field.
        ''' </summary>
        Public total As total
        Private _preparationStartDateTime As String
        Private _id As String
        ''' <summary>
        ''' Defaults to False, so a payload without isTest reads as a non-test order.
        ''' </summary>
        Private _isTest As Boolean
        ''' <summary>
        ''' A separate String from id. The class does not relate the two.
        ''' </summary>
        Private _displayId As String
        ''' <summary>
        ''' Nothing when the payload has no items. An order with an empty JSON array gets an empty
        ''' list instead, so callers need both checks.
        ''' </summary>
        Public items As List(Of items)
        Public customer As customer
        Private _extraInfo As String
        Public additionalFees As List(Of additionalFees)
        Public delivery As delivery
        Public schedule As schedule
        Public indoor As indoor
        Public takeout As takeout

        Public Property orderType As String
            Get
                Return Me._orderType
            End Get
            Set(value As String)
                Me._orderType = value
            End Set
        End Property

        Public Property salesChannel As String
            Get
                Return Me._salesChannel
            End Get
            Set(value As String)
                Me._salesChannel = value
            End Set
        End Property

        Public Property orderTiming As String
            Get
                Return Me._orderTiming
            End Get
            Set(value As String)
                Me._orderTiming = value
            End Set
        End Property

        Public Property createdAt As String
            Get
                Return Me._createdAt
            End Get
            Set(value As String)
                Me._createdAt = value
            End Set
        End Property

        Public Property preparationStartDateTime As String
            Get
                Return Me._preparationStartDateTime
            End Get
            Set(value As String)
                Me._preparationStartDateTime = value
            End Set
        End Property

        Public Property id As String
            Get
                Return Me._id
            End Get
            Set(value As String)
                Me._id = value
            End Set
        End Property

        Public Property isTest As Boolean
            Get
                Return Me._isTest
            End Get
            Set(value As Boolean)
                Me._isTest = value
            End Set
        End Property

        Public Property displayId As String
            Get
                Return Me._displayId
            End Get
            Set(value As String)
                Me._displayId = value
            End Set
        End Property

        Public Property extraInfo As String
            Get
                Return Me._extraInfo
            End Get
            Set(value As String)
                Me._extraInfo = value
            End Set
        End Property

    End Class

    Public Class Merchant

        Private _id As String
        Private _name As String

        Public Property id As String
            Get
                Return Me._id
            End Get
            Set(value As String)
                Me._id = value
            End Set
        End Property

        Public Property name As String
            Get
                Return Me._name
            End Get
            Set(value As String)
                Me._name = value
            End Set
        End Property

    End Class

    Public Class takeout

        Private _mode As String
        Private _takeoutDateTime As String
        Private _observations As String

        Public Property mode As String
            Get
                Return Me._mode
            End Get
            Set(value As String)
                Me._mode = value
            End Set
        End Property
        Public Property takeoutDateTime As String
            Get
                Return Me._takeoutDateTime
            End Get
            Set(value As String)
                Me._takeoutDateTime = value
            End Set
        End Property
        Public Property observations As String
            Get
                Return Me._observations
            End Get
            Set(value As String)
                Me._observations = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds the on-site details of an order: mode, deliveryDateTime, table and observations.
    ''' </summary>
    Public Class indoor

        Private _mode As Object
        Private _deliveryDateTime As String
        Private _table As String
        Private _observations As String

        ''' <summary>
        ''' Declared without an As clause, so under default options it is Object. Json.NET then
        ''' stores a JSON string as a String and a JSON object as a JObject, and callers must check
        ''' the runtime type before casting.
        ''' </summary>
        Public Property mode
            Get
                Return Me._mode
            End Get
            Set(value)
                Me._mode = value
            End Set
        End Property
        Public Property deliveryDateTime As String
            Get
                Return Me._deliveryDateTime
            End Get
            Set(value As String)
                Me._deliveryDateTime = value
            End Set
        End Property
        Public Property table As String
            Get
                Return Me._table
            End Get
            Set(value As String)
                Me._table = value
            End Set
        End Property
        Public Property observations As String
            Get
                Return Me._observations
            End Get
            Set(value As String)
                Me._observations = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A start and end pair of timestamp strings. Nothing checks that both are present or that
    ''' start comes before end.
    ''' </summary>
    Public Class schedule

        Private _deliveryDateTimeStart As String
        Private _deliveryDateTimeEnd As String

        Public Property deliveryDateTimeStart As String
            Get
                Return Me._deliveryDateTimeStart
            End Get
            Set(value As String)
                Me._deliveryDateTimeStart = value
            End Set
        End Property
        Public Property deliveryDateTimeEnd As String
            Get
                Return Me._deliveryDateTimeEnd
            End Get
            Set(value As String)
                Me._deliveryDateTimeEnd = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Delivery details of an order, with the address in a nested deliveryAddress.
    ''' </summary>
    Public Class delivery
        Private _mode As String
        Private _pickupcode As String
        Private _deliveredBy As String
        ''' <summary>
        ''' A public field, Nothing when the payload has no deliveryAddress.
        ''' </summary>
        Public deliveryAddress As deliveryAddress
        Private _deliveryDateTime As String
        Private _observations As String

        Public Property mode As String
            Get
                Return Me._mode
            End Get
            Set(value As String)
                Me._mode = value
            End Set
        End Property
        ''' <summary>
        ''' Spelled with a lower-case c. Because Json.NET's default matching ignores case, a
        ''' pickupCode key still fills it.
        ''' </summary>
        Public Property pickupcode As String
            Get
                Return Me._pickupcode
            End Get
            Set(value As String)
                Me._pickupcode = value
            End Set
        End Property
        Public Property deliveredBy As String
            Get
                Return Me._deliveredBy
            End Get
            Set(value As String)
                Me._deliveredBy = value
            End Set
        End Property
        Public Property deliveryDateTime As String
            Get
                Return Me._deliveryDateTime
            End Get
            Set(value As String)
                Me._deliveryDateTime = value
            End Set
        End Property
        Public Property observations As String
            Get
                Return Me._observations
            End Get
            Set(value As String)
                Me._observations = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Address parts are all Strings taken as received. formattedAddress is not built from
    ''' streetName, streetNumber or the other parts, so it can differ from them.
    ''' </summary>
    Public Class deliveryAddress

        Private _reference As String
        Private _country As String
        Private _streetName As String
        Private _formattedAddress As String
        Private _streetNumber As String
        Private _city As String
        Private _postalCode As String
        ''' <summary>
        ''' Nothing when the address has no coordinates key.
        ''' </summary>
        Public coordinates As coordinates
        Private _neighborhood As String
        Private _state As String
        Private _complement As String

        Public Property reference As String
            Get
                Return Me._reference
            End Get
            Set(value As String)
                Me._reference = value
            End Set
        End Property
        Public Property country As String
            Get
                Return Me._country
            End Get
            Set(value As String)
                Me._country = value
            End Set
        End Property
        Public Property streetName As String
            Get
                Return Me._streetName
            End Get
            Set(value As String)
                Me._streetName = value
            End Set
        End Property
        Public Property formattedAddress As String
            Get
                Return Me._formattedAddress
            End Get
            Set(value As String)
                Me._formattedAddress = value
            End Set
        End Property
        Public Property streetNumber As String
            Get
                Return Me._streetNumber
            End Get
            Set(value As String)
                Me._streetNumber = value
            End Set
        End Property
        Public Property city As String
            Get
                Return Me._city
            End Get
            Set(value As String)
                Me._city = value
            End Set
        End Property
        Public Property postalCode As String
            Get
                Return Me._postalCode
            End Get
            Set(value As String)
                Me._postalCode = value
            End Set
        End Property
        Public Property neighborhood As String
            Get
                Return Me._neighborhood
            End Get
            Set(value As String)
                Me._neighborhood = value
            End Set
        End Property
        Public Property state As String
            Get
                Return Me._state
            End Get
            Set(value As String)
                Me._state = value
            End Set
        End Property
        Public Property complement As String
            Get
                Return Me._complement
            End Get
            Set(value As String)
                Me._complement = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Latitude and longitude are kept as text. Parsing them with a culture whose decimal separator
    ''' is a comma misreads a value such as "-23.5", so parse with the invariant culture.
    ''' </summary>
    Public Class coordinates

        Private _latitude As String
        Private _longitude As String

        Public Property latitude As String
            Get
                Return Me._latitude
            End Get
            Set(value As String)
                Me._latitude = value
            End Set
        End Property

        Public Property longitude As String
            Get
                Return Me._longitude
            End Get
            Set(value As String)
                Me._longitude = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Customer data of an order. The phone is a nested public field that stays Nothing when the
    ''' payload has no phone.
    ''' </summary>
    Public Class customer

        Public phone As phone
        Private _documentNumber As String
        Private _name As String
        Private _ordersCountOnMerchant As String
        Private _id As String

        Public Property documentNumber As String
            Get
                Return Me._documentNumber
            End Get
            Set(value As String)
                Me._documentNumber = value
            End Set
        End Property

        Public Property name As String
            Get
                Return Me._name
            End Get
            Set(value As String)
                Me._name = value
            End Set
        End Property

        ''' <summary>
        ''' Typed String even though it holds a count. Numeric comparison needs a conversion that
        ''' may fail on empty or non-numeric text.
        ''' </summary>
        Public Property ordersCountOnMerchant As String
            Get
                Return Me._ordersCountOnMerchant
            End Get
            Set(value As String)
                Me._ordersCountOnMerchant = value
            End Set
        End Property

        Public Property id As String
            Get
                Return Me._id
            End Get
            Set(value As String)
                Me._id = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A customer's phone with number, localizer and localizerExpiration, all kept as received
    ''' strings.
    ''' </summary>
    Public Class phone

        Private _number As String
        Private _localizer As String
        Private _localizerExpiration As String

        Public Property number As String
            Get
                Return Me._number
            End Get
            Set(value As String)
                Me._number = value
            End Set
        End Property

        Public Property localizer As String
            Get
                Return Me._localizer
            End Get
            Set(value As String)
                Me._localizer = value
            End Set
        End Property

        ''' <summary>
        ''' An expiration held as text. Comparing it to a current time requires parsing it first.
        ''' </summary>
        Public Property localizerExpiration As String
            Get
                Return Me._localizerExpiration
            End Get
            Set(value As String)
                Me._localizerExpiration = value
            End Set
        End Property

    End Class

End Namespace
