' Order header fields, plus the coupon and status types they use; Pedido declares the same header
' members itself rather than inheriting them.
Namespace UaiRango
Public Class PedidoCabecalho
    Public Property id_estabelecimento As String
    Public Property cod_pedido As String
    Public Property data As String
    Public cupom As cupom
    Public Property tipo_entrega As String
    Public Property categoria_pagamento As String
    Public Property forma_pagamento As String
    Public Property troco As String
    Public Property valor_total As String
    Public Property observacao As String
    Public Property taxa_entrega As String
    Public Property nome_taxa_entrega As String
    ''' <summary>
    ''' Status wraps one string in an object, so reading status.status needs a Nothing check first.
    ''' </summary>
    Public status As Status
End Class

Public Class cupom
    Public Property codigo As String
    Public Property tipo As String
    Public Property valor As String
    Public Property desconto_maximo As String
    Public Property desconto_valor As String
End Class

Public Class Status
    Public Property status As String
End Class
End Namespace
