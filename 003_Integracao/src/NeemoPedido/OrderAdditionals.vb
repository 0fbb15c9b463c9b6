' Small data classes hold the parts of an order that sit beside its items: groups of additionals
' with their entries, a loyalty award, payment status and method, and voucher codes with their
' discounts. Most values are strings that default to "".
Namespace NeemoPedido
Public Class OrderAdditionals
    ''' <summary>
    ''' title has no initializer and starts as Nothing. Additionals likewise stays Nothing until
    ''' assigned.
    ''' </summary>
    Property title As String
    Property text_input As Boolean = False
    Public Additionals As Additionals()
End Class
End Namespace
Namespace NeemoPedido
Public Class Additionals
    Property ref As String = ""
    Property quantity As String = ""
    Property price_un As String = ""
    ''' <summary>
    ''' text_input is a String here but a Boolean on OrderAdditionals.
    ''' </summary>
    Property text_input As String = ""
    Property title As String = ""

End Class
End Namespace
Namespace NeemoPedido
Public Class FidelityProgram
    Property award As String = ""
    Property award_item As String = ""
    Property ref As String = ""
End Class
End Namespace
Namespace NeemoPedido
Public Class Payments
    Property status_id As String = ""
    Property status_name As String = ""
    Property method As String = ""
    Property method_name As String = ""

End Class
End Namespace
Namespace NeemoPedido
Public Class Vouchers
    Property voucher_discount As String = ""
    Property voucher_code As String = ""
    Property voucher_brinde As String = ""
    Property voucher_brinde_ref As String = ""

End Class
End Namespace
