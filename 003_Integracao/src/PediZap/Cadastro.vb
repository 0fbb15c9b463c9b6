' Holds one registration record as plain string properties with no logic, validation or
' conversion. Dates, phone numbers, postal codes and document numbers stay as raw text, so any
' parsing or formatting belongs to whoever reads them.
Namespace PediZap
Public Class Cadastro
    Public Property id As String
    Public Property mktplace_reference As String
    Public Property vendedor_id As String
    Public Property cadastro_tipo As String
    Public Property pricetable_id As String
    Public Property tipo_pessoa As String
    Public Property nome As String
    Public Property razao_social As String
    Public Property cpfcnpj As String
    Public Property rgie As String
    ''' <summary>
    ''' Birth date and the timestamps below are text, so no date format is enforced.
    ''' </summary>
    Public Property data_nascimento As String
    Public Property sexo As String
    ''' <summary>
    ''' Area code and number are split, so a full phone needs both parts joined.
    ''' </summary>
    Public Property fone_ddd As String
    Public Property fone As String
    Public Property celular_ddd As String
    Public Property celular As String
    Public Property endereco As String
    Public Property numero As String
    Public Property bairro As String
    Public Property complemento As String
    Public Property cep As String
    Public Property cidade As String
    Public Property uf As String
    Public Property pais As String
    Public Property email As String
    Public Property usuario As String
    Public Property created As String
    Public Property lastupdate As String
    Public Property observacao As String
    Public Property facebook_userid As String
    Public Property last_login As String
End Class
End Namespace
