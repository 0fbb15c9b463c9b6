' Keeps a contact's name, email and phone and writes them to the Contatos table of a MySQL
' database only if no row already has that email. InsereDados opens its own connection, looks up
' the email, and then either returns True at once or runs a guarded insert; the connection is
' closed on every path.
Namespace Cadastro
Public Class Dados

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            _Nome = value
        End Set
    End Property
    Private _email As String
    Public Property email As String
        Get
            Return _email
        End Get
        Set(value As String)
            _email = value
        End Set
    End Property
    Private _Telefone As String
    Public Property Telefone As String
        Get
            Return _Telefone
        End Get
        Set(value As String)
            _Telefone = value
        End Set
    End Property

    ''' <summary>
    ''' The values come from the Dados argument, not from this instance. Returns True if the email
    ''' already exists or the insert added a row, and False if the insert added none.
    ''' </summary>
    Public Function InsereDados(Dados As Dados) As Boolean

        Dim vcomando As New MySql.Data.MySqlClient.MySqlCommand
        vcomando.Connection = New MySql.Data.MySqlClient.MySqlConnection("server=203.0.113.10; USER=<db_user>; password=<db_password>; database=Contatos")
        vcomando.Connection.Open()
        Try
            vcomando.CommandText = "Select Nome From Contatos Where Email=@Email"
            vcomando.Parameters.Clear()
            ' Each value is cut to its column length before trimming, so a 105-character email
            ' keeps only its first 100 characters, minus any outer spaces.
            vcomando.Parameters.Add("@Email", MySql.Data.MySqlClient.MySqlDbType.String).Value = Mid(Dados.email, 1, 100).Trim
            Using vreadercli As MySql.Data.MySqlClient.MySqlDataReader = vcomando.ExecuteReader
                If vreadercli.HasRows = False Then
                    ' The reader must be closed before the same command and connection can run the
                    ' insert.
                    vreadercli.Close()
                    ' The Not Exists guard repeats the lookup inside the insert. If a row with
                    ' this email appears between the select and this statement, zero rows are
                    ' affected and the result is False, with no duplicate row.
                    vcomando.CommandText = "Insert Into Contatos (Nome,Email,Telefone) Select @Nome,@Email,@Telefone From Dual Where Not Exists (Select 1 From Contatos Where Email=@Email)"
                    vcomando.Parameters.Clear()
                    vcomando.Parameters.Add("@Nome", MySql.Data.MySqlClient.MySqlDbType.String).Value = Mid(Dados.Nome, 1, 100).Trim
                    vcomando.Parameters.Add("@Email", MySql.Data.MySqlClient.MySqlDbType.String).Value = Mid(Dados.email, 1, 100).Trim
                    vcomando.Parameters.Add("@Telefone", MySql.Data.MySqlClient.MySqlDbType.String).Value = Mid(Dados.Telefone, 1, 20).Trim
                    If vcomando.ExecuteNonQuery > 0 Then
                        InsereDados = True
                    Else
                        InsereDados = False
                    End If
                Else
                    vreadercli.Close()
                    Return True
                End If
            End Using

        Catch ex As Exception
            ' Only the message passes into the new exception, and the Finally block still closes
            ' the connection.
            Throw New Exception(ex.Message)
        Finally
            vcomando.Connection.Close()
        End Try
    End Function
End Class
End Namespace
