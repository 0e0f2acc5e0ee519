Imports System.Data.SqlClient
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' The log of a POS Sitef transaction, saved as the web app saves it (LogSitefPosBP.Salvar,
''' a TransactionScope around the sequencer and the insert of LogSitefPosDALSqlServer).
''' </summary>
<Collection("Banco")>
Public Class LogSitefPosBPTestes

    Private Shared Function Log(ByVal BP As LogSitefPosBP) As LogSitefPosBO
        Dim LogBO As LogSitefPosBO = BP.Novo()
        With LogBO
            .CdPessoaUsuaria = BancoFixture.CdPessoaUsuaria
            .TERMINAL = "SE000001"
            .NSUSITEF = "000123"
            .CODAUTORIZACAO = "A1B2C3"
            .DATAHORASITEF = "20240510143000"
            .TIPOTRN = 3
            .NUMPARC = 2
            .VALOR = 150.75D
            .VLTROCO = 0.25D
        End With
        Return LogBO
    End Function

    ''' <summary>
    ''' The key comes from SequenciadorGeral ('No_LogSitefPos' then Parametro.No_BD: 1 and 1 give 11)
    ''' inside the transaction, and the committed row reads back with its types.
    ''' </summary>
    <Fact>
    Public Sub SalvarNaTransacaoEObter()
        Dim BP As New LogSitefPosBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario())
        Dim LogBO As LogSitefPosBO = Log(BP)

        BP.Salvar(LogBO)

        Assert.Equal(11, LogBO.NoLogSitefPos)
        Dim Lido As LogSitefPosBO = BP.Obter(BancoFixture.CdPessoaUsuaria, 11)
        Assert.Equal("SE000001", Lido.TERMINAL)
        Assert.Equal("000123", Lido.NSUSITEF)
        Assert.Equal("20240510143000", Lido.DATAHORASITEF)
        Assert.Equal(3, Lido.TIPOTRN)
        Assert.Equal(2, Lido.NUMPARC)
        Assert.Equal(150.75D, Lido.VALOR)
        Assert.Equal(0.25D, Lido.VLTROCO)
    End Sub

    ''' <summary>
    ''' Two logs under one key in one Salvar: the engine refuses the second insert, the caller gets the
    ''' DAL's ExecuteSqlException over SqlClient's SqlException with the engine's message, and the
    ''' first insert is rolled back with the transaction.
    ''' </summary>
    <Fact>
    Public Sub ChaveRepetidaDesfazATransacao()
        Dim BP As New LogSitefPosBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario())
        Dim Logs As New List(Of LogSitefPosBO) From {Log(BP), Log(BP)}
        For Each LogBO As LogSitefPosBO In Logs
            LogBO.NoLogSitefPos = 600
            LogBO.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo
        Next

        Dim Erro As ExecuteSqlException = Assert.Throws(Of ExecuteSqlException)(Sub() BP.Salvar(Logs))

        Dim ErroSql As SqlException = Assert.IsType(Of SqlException)(Erro.InnerException)
        Assert.Equal(2627, ErroSql.Number)
        Assert.StartsWith("Violation of PRIMARY KEY constraint", ErroSql.Message)
        Assert.StartsWith(ErroSql.Message, Erro.Message)
        Assert.Null(BP.Obter(BancoFixture.CdPessoaUsuaria, 600))
    End Sub

End Class
