' Log in: FrmLogin is the start, as the program runs it, on the seed's operator.
<Collection("Programa")>
Public Class LoginTests

    ''' <summary>
    ''' Logs in from the start-up config. It returns the last open Form1, or Nothing when the login
    ''' is refused and no main window opened.
    ''' </summary>
    Private Function Login(Codigo As String, Senha As String, Optional Marcar As Func(Of FrmLogin, CheckBox) = Nothing) As Form1
        ' Resets Config as the program reads it at start, so one test's settings do not reach the
        ' next login.
        Programa.ConfigDoInicio()
        Dim Frm As New FrmLogin
        Frm.Show()
        Programa.Espera(300)
        Frm.TxLogin.Text = Codigo
        Frm.TxSenha.Text = Senha
        If Marcar IsNot Nothing Then Marcar(Frm).Checked = True
        Frm.Button1.PerformClick()
        Programa.Espera(300)
        Return Application.OpenForms.OfType(Of Form1).LastOrDefault
    End Function

    <Fact>
    Public Sub RightPasswordOpensTheMainWindow()
        ' Disposes any main window left open. Otherwise LastOrDefault could return an older Form1,
        ' and the refusal tests could not assert Null.
        For Each F In Application.OpenForms.OfType(Of Form1).ToList : F.Dispose() : Next
        Dim Principal = Login("1", "123")
        Assert.NotNull(Principal)
        Assert.Equal("1", Operador)
        Assert.Equal(2300, VCodLoja)
        Principal.Dispose()
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        For Each F In Application.OpenForms.OfType(Of Form1).ToList : F.Dispose() : Next
        Assert.Null(Login("1", "999"))
        Assert.True(Programa.Viu("Senha Incorreta"))
    End Sub

    ' The login window names the machine that Equipamento gives for this machine's MAC.
    <Fact>
    Public Sub MachineNumberComesFromEquipamentoByThisMachinesMac()
        ' Maps each adapter that is up to machine 7, so whichever MAC the login reads finds a row.
        For Each Mac In InicioTests.MacsDaMaquina() : Programa.Executa("Insert Into Equipamento (Mac, NroMaquina) Values (@p0, '7')", Mac) : Next
        Dim Guardado = VMaquina
        Try
            ' An empty VMaquina makes the login look the machine up. The Finally puts the old
            ' value back and empties Equipamento.
            VMaquina = ""
            Programa.ConfigDoInicio()
            Using Frm As New FrmLogin
                Frm.Show()
                Programa.Espera(300)
                Assert.Equal("Maquina » 7", Frm.Label8.Text)
                ' No message may be shown while the machine is found.
                Assert.Empty(Programa.Mensagens)
            End Using
        Finally
            VMaquina = Guardado
            Programa.Executa("Delete From Equipamento")
        End Try
    End Sub

    ' The seed licenses no integration (Config.SqlServer empty), so a ticked platform is refused.
    <Fact>
    Public Sub TickedPlatformIsRefusedByTheLicenceCheck()
        For Each F In Application.OpenForms.OfType(Of Form1).ToList : F.Dispose() : Next
        ' Ticks CheckWabiz before Button1, which the licence check must refuse.
        Assert.Null(Login("1", "123", Function(F) F.CheckWabiz))
        Assert.True(Programa.Viu("Maior que Integrações Homologadas"))
    End Sub

End Class
