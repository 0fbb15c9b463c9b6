' Plain record pairing an integer store code (Codloja) with an integer count (NumeroLojas); both
' default to zero and the class has no behaviour of its own.
Namespace IFoodMerchantAPI
Public Class CodLojasComMaisDeUmaLojaIFoodMerchant
    Private _Codloja As Integer
    Private _NumeroLojas As Integer
    Property Codloja() As Integer
        Get
            Return _Codloja
        End Get
        Set(value As Integer)
            _Codloja = value
        End Set
    End Property
    Property NumeroLojas() As Integer
        Get
            Return _NumeroLojas
        End Get
        Set(value As Integer)
            _NumeroLojas = value
        End Set
    End Property
End Class
End Namespace
