' Plain data classes describe pending orders, with no behaviour of their own. A container holds a
' list of orders. Each order carries one customer, an array of line items, and flattened delivery,
' shipping-type and payment values. Every value is a string, so code that reads them must parse
' amounts, dates and counts itself.
Imports System.Runtime.InteropServices.ComTypes
Imports Integracao.Valvonex
Imports MySql.Data.Types
Imports Newtonsoft.Json

Namespace Valvonex
''' <summary>
''' Pedidos is a public field, not a property, and it starts as Nothing until a list is assigned.
''' </summary>
Public Class PedidosPendentes
    Public Pedidos As List(Of Pedido)
End Class

Public Class Pedido
    ''' <summary>
    ''' Totals, dates and installment counts are kept as raw strings, and no format is enforced
    ''' here.
    ''' </summary>
    Public Property orderId As String
    Public Property OrderDate As String
    Public Property OrderEmail As String
    Public Property OrderTotalItens As String
    Public Property OrderTotal As String
    Public Property OrderTotalFrete As String
    Public Property OrderQtyInstallments As String

    ''' <summary>
    ''' These are public fields rather than properties, and both start as Nothing. ItensDoPedido is
    ''' an array of the class of the same name.
    ''' </summary>
    Public Customer As Customer
    Public ItensDoPedido As ItensDoPedido()

    ''' <summary>
    ''' The delivery address and phone are stored apart from the Customer's own address, so the two
    ''' can differ.
    ''' </summary>
    Public Property deliveryId As String
    Public Property deliveryType As String
    Public Property deliveryName As String
    Public Property deliveryLegalDocument1 As String
    Public Property deliveryAddressStreet As String
    Public Property deliveryAddressNumber As String
    Public Property deliveryAddressCounty As String
    Public Property deliveryAddressCity As String
    Public Property deliveryAddressState As String
    Public Property deliveryAddressZipCode As String
    Public Property deliveryPhonetype As String
    Public Property deliveryPhoneDDD As String
    Public Property deliveryPhoneNumber As String

    Public Property TipoEntregaDescricao As String
    Public Property TipoEntregaTransportadora As String

    Public Property paymentDate As String
    Public Property paymentAmount As String
    Public Property paymentTypeId As String
    Public Property Pagamento_PaymentType As String
    ''' <summary>
    ''' This installment count is held separately from OrderQtyInstallments, and nothing here keeps
    ''' the two in step.
    ''' </summary>
    Public Property paymentQtyInstallments As String


    Public Property status As String
End Class

''' <summary>
''' The address and phone are flattened into single properties, so a customer holds only one phone.
''' </summary>
Public Class Customer
    Public Property id As String
    Public Property type As String
    Public Property legalDocument1 As String
    Public Property legalDocument2 As String
    Public Property name As String
    Public Property adressStreet As String
    Public Property addressNumber As String
    Public Property addressCountry As String
    Public Property addressCity As String
    Public Property addressState As String
    Public Property addressZipCode As String
    Public Property phonesPhoneType As String
    Public Property phonesPhoneDDD As String
    Public Property phonesPhoneNumber As String
    Public Property genre As String
    Public Property birthDate As String
    Public Property InscEstadual As String
    Public Property InfoTributario As String
    Public Property Consumo As String

End Class

''' <summary>
''' This holds one order line. Price and quantity are strings, so a line total must be computed
''' after parsing them.
''' </summary>
Public Class ItensDoPedido
    Public Property Id_Produto As String
    Public Property NomeProduto As String
    Public Property Preco_Unitario As String
    Public Property Quantidade As String
    Public Property sellerSKU As String
    Public Property sellerID As String
    Public Property Imposto As String


End Class

End Namespace
