' Holds the contents of an order as plain data classes with no behavior: ordinary items, pizzas
' and combos. Items, pizza sizes and pizza flavors each carry a list of complement categories, and
' each category lists its complements, so complements sit two levels below their owner. A pizza
' order splits into size, crust and flavor lists, and a combo lists its component items.
' Quantities, prices and totals are kept as strings that start empty, so any arithmetic needs
' conversion by the caller.
Namespace NeemoPedido

    Public Class ItemOrder
        Public Property title As String = ""
        Public Property quantity As String = ""
        Public Property name As String = ""
        Public Property price As String = ""
        Public Property total As String = ""
        Public Property notes As String = ""
        Public Property ref As String = ""
        Public Property variacao_ref As String = ""
        Public Property IndiceAgru As String = ""
        ''' <summary>
        ''' Integer, so it starts at 0 rather than the empty string used by the text properties.
        ''' </summary>
        Public Property IdVinculo As Integer

        ''' <summary>
        ''' Every nested list in this namespace is a public field with no initializer, so it is
        ''' Nothing until a list is assigned.
        ''' </summary>
        Public ComplementCategories As List(Of ComplementCategories)

        'Campos Auxiliares
        Public Property QtdeDescritaSubItemAuxilioIntegracao As String
        Public Property CodSubProdutosQtdeDescritaAuxilioIntegracao As String
    End Class


    Public Class ComplementCategories
        Public Property title As String = ""
        ''' <summary>
        ''' Starts at 0 when no value is set.
        ''' </summary>
        Public Property NumeroPartesPizza As Integer = 0
        Public Complements As List(Of Complements)

    End Class


    Public Class Complements
        Public Property quantity As String = ""
        Public Property title As String = ""
        Public Property price_un As String = ""
        Public Property total As String = ""
        Public Property ref As String = ""
        Public Property IndiceAgru As String = ""
        ''' <summary>
        ''' Defaults to False, so a complement counts as not free unless set otherwise.
        ''' </summary>
        Public Property Gratis As Boolean = False
        Public Property Vinculo As String = ""
        ''' <summary>
        ''' Unlike the string Vinculo above, this one is an Integer that starts at 0.
        ''' </summary>
        Public Property IdVinculo As Integer
        Public Property QuantidadeAuxiliar As String = ""

    End Class

    '-----------------------------------------------PIZZAS
    Public Class PizzaOrders
        Public Property quantity As String = ""
        Public Property total_un As String = ""
        Public Property notes As String = ""
        Public Property pizza_maior_valor As String = ""
        Public PizzaTamanho As List(Of PizzaTamanho)

        Public PizzaMassa As List(Of PizzaMassa)
        Public PizzaSabor As List(Of PizzaSabor)
    End Class

    Public Class PizzaTamanho
        Public Property title As String = ""
        ''' <summary>
        ''' Kept as a string like the other numeric values, so a caller must convert it before
        ''' counting flavors.
        ''' </summary>
        Public Property qtd_sabor As String = ""
        Public Property ref As String = ""
        Public ComplementCategories As List(Of ComplementCategories)
    End Class

    Public Class PizzaMassa
        Public Property title As String = ""
        Public Property price As String = ""
        Public Property ref As String = ""

    End Class

    Public Class PizzaSabor
        Public Property title As String = ""
        Public Property price As String = ""
        Public Property ref As String = ""
        Public Property ref_sabor_tamanho As String = ""
        Public Property ObsSabor As String = ""
        Public Property ValorObsSabor As String = ""

        Public ComplementCategories As List(Of ComplementCategories)
    End Class

    '-----------------------------------------------PIZZAS


    '-----------------------------------------------------------COMBOS
    Public Class ComboOrders
        Public quantity As String = ""
        Public Property total_un As String = ""
        Public Property combo_title As String = ""
        Public Property ref As String = ""
        Public ComboItens As List(Of ComboItens)
    End Class


    Public Class ComboItens
        Public Property price As String = ""
        Public Property item_name As String = ""
        Public Property price_name As String = ""
        Public Property ref As String = ""
        Public Property variacao_ref As String = ""
    End Class

    '-----------------------------------------------------------COMBOS


End Namespace
