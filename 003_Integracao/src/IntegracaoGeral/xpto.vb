' Holds one function returning an unassigned untyped local, so Nothing.
Namespace IntegracaoGeral
Class xpto

    Function ccc()
        Dim d
        Return d
    End Function

End Class
End Namespace
