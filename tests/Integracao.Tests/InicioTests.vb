Imports System.IO

' The start (JOBS.md A1 and G): the program finds its SQL Server in TALTATIX.UDL beside its executable.
Public Class InicioTests

    Private ReadOnly Udl As String = Path.Combine(Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), "TALTATIX.UDL")

    <Fact>
    Public Sub PegaServidorUdl_TakesDataSourceOfTheProviderLine()
        Dim Guardado As String = File.ReadAllText(Udl)
        Try
            File.WriteAllText(Udl, "[oledb]" & vbCrLf & "; initstring" & vbCrLf &
                              "Provider=SQLOLEDB.1;User ID=sa;Initial Catalog=x;Data Source=SRV01\SQL")
            Assert.Equal("SRV01\SQL", PegaServidorUdl())
            Assert.Equal("server=SRV01\SQL; user id=SA; password=<senha>; database=taltatix2005", cnmySQL)
            Assert.Equal("server=SRV01\SQL; user id=SA; password=<senha>; database=PreVendaConfianca", cxmySQL)
        Finally
            File.WriteAllText(Udl, Guardado)
            PegaServidorUdl()
        End Try
    End Sub

End Class
