' Declares, inside the partial Form1 class, an enumeration of three status values named for
' Delivery Direto order searching.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports Integracao.IFoodMerchantAPI
Imports Integracao.NeemoPedido

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Enum StatusDeliveryDiretoParaProcuraPedidos
        StatusDeliveryDiretoWaiting
        StatusDeliveryDiretoHIDDEN
        StatusDeliveryDiretoWARNING
    End Enum
End Class
