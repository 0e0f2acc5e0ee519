' Works on LMC data for one user: it turns an in-progress LMC record into a new LmcBO, reads tank
' and stock data for a piping system, and starts the stock recalculation and the LMC record count.
' Each method hands its query or calculation to a collaborator (TanqueBP, EstoqueSisTubulacaoBP,
' _fechamentoDiarioBP or an ILmcDAL from FabricaDeDados) and only shapes the result. The only
' state shared across calls is BDados, which goes both into each new LmcBO and into the DAL count
' call. No method calls another here, so the methods can be called in any order, each with its own
' CdPessoaUsuaria.
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.DFe
Imports MDFe.Classes
Imports BriviLio.ValorNFe.Classes
Imports System.Xml.Serialization
Imports BriviLio.Valor.OFX
Imports BriviLio.Valor.Comum
Imports MDFe.Damdfe
Imports DFe.Classes
Imports DFe.Utils
Imports MDFe.Classes.Lote.Consulta.Recepcao
Imports MDFe.Classes.Lote.Envio
Imports MDFe.Classes.Lote.Consulta.RetornoConsulta
Imports MDFe.Classes.Retorno
Imports Newtonsoft.Json
Imports BriviLio.Valor.DAL
Imports BriviLio.ValorCTe.BP


Partial Public Class LmcBP

    ''' <summary>
    ''' The handler receives the percentage done (ByRef) and the progress description as text.
    ''' </summary>
    Public Delegate Sub AndamentoLmcEventHandler(ByRef Percentual As Integer, ByVal Mensagem As String)

    ''' <summary>
    ''' Builds a new LmcBO by copying each listed property one at a time from the in-progress
    ''' record, with no conversion or validation. If LmcEmAndamentoBO is Nothing, the first read
    ''' inside the With block throws a NullReferenceException before anything is returned. A
    ''' property that exists on both types but is not listed below is not carried over and keeps
    ''' whatever the LmcBO constructor gives it, so any new LMC column must be added to this list as
    ''' well.
    ''' </summary>
    Private Function _passarParamentoLmcBO(LmcEmAndamentoBO As LmcEmAndamentoBO) As LmcBO

        ' The new LmcBO is built with the same BDados that this class passes to its DAL, so the
        ' result works against the same database object as the rest of LmcBP.
        Dim LmcBO As New LmcBO(BDados)

        With LmcBO
            .CdPessoaUsuaria = LmcEmAndamentoBO.CdPessoaUsuaria
            .CdProduto = LmcEmAndamentoBO.CdProduto
            .DsObservacao1 = LmcEmAndamentoBO.DsObservacao1
            .DsObservacao2 = LmcEmAndamentoBO.DsObservacao2
            .DsObservacao3 = LmcEmAndamentoBO.DsObservacao3
            .DsObservacao4 = LmcEmAndamentoBO.DsObservacao4
            .DsObservacao5 = LmcEmAndamentoBO.DsObservacao5
            ' The numbered groups below follow string sort order (1, 10, 11 … 19, 2, 20, 3 …), so
            ' check the whole group before deciding that an index is missing. Each assignment
            ' stands alone, so their order has no effect here.
            .DsPrecos = LmcEmAndamentoBO.DsPrecos
            .DtLmc = LmcEmAndamentoBO.DtLmc
            .DtNF1 = LmcEmAndamentoBO.DtNF1
            .DtNF2 = LmcEmAndamentoBO.DtNF2
            .DtNF3 = LmcEmAndamentoBO.DtNF3
            .DtNF4 = LmcEmAndamentoBO.DtNF4
            .DtNF5 = LmcEmAndamentoBO.DtNF5
            .DtNF6 = LmcEmAndamentoBO.DtNF6
            .IcSincronizado = LmcEmAndamentoBO.IcSincronizado
            .NmEstAbeTanq1 = LmcEmAndamentoBO.NmEstAbeTanq1
            .NmEstAbeTanq2 = LmcEmAndamentoBO.NmEstAbeTanq2
            .NmEstAbeTanq3 = LmcEmAndamentoBO.NmEstAbeTanq3
            .NmEstAbeTanq4 = LmcEmAndamentoBO.NmEstAbeTanq4
            .NmEstAbeTanq5 = LmcEmAndamentoBO.NmEstAbeTanq5
            .NmEstAbeTanq6 = LmcEmAndamentoBO.NmEstAbeTanq6
            .NmEstFecTanq1 = LmcEmAndamentoBO.NmEstFecTanq1
            .NmEstFecTanq2 = LmcEmAndamentoBO.NmEstFecTanq2
            .NmEstFecTanq3 = LmcEmAndamentoBO.NmEstFecTanq3
            .NmEstFecTanq4 = LmcEmAndamentoBO.NmEstFecTanq4
            .NmEstFecTanq5 = LmcEmAndamentoBO.NmEstFecTanq5
            .NmEstFecTanq6 = LmcEmAndamentoBO.NmEstFecTanq6
            .NoBico1 = LmcEmAndamentoBO.NoBico1
            .NoBico10 = LmcEmAndamentoBO.NoBico10
            .NoBico11 = LmcEmAndamentoBO.NoBico11
            .NoBico12 = LmcEmAndamentoBO.NoBico12
            .NoBico13 = LmcEmAndamentoBO.NoBico13
            .NoBico14 = LmcEmAndamentoBO.NoBico14
            .NoBico15 = LmcEmAndamentoBO.NoBico15
            .NoBico16 = LmcEmAndamentoBO.NoBico16
            .NoBico17 = LmcEmAndamentoBO.NoBico17
            .NoBico18 = LmcEmAndamentoBO.NoBico18
            .NoBico19 = LmcEmAndamentoBO.NoBico19
            .NoBico2 = LmcEmAndamentoBO.NoBico2
            .NoBico20 = LmcEmAndamentoBO.NoBico20
            .NoBico3 = LmcEmAndamentoBO.NoBico3
            .NoBico4 = LmcEmAndamentoBO.NoBico4
            .NoBico5 = LmcEmAndamentoBO.NoBico5
            .NoBico6 = LmcEmAndamentoBO.NoBico6
            .NoBico7 = LmcEmAndamentoBO.NoBico7
            .NoBico8 = LmcEmAndamentoBO.NoBico8
            .NoBico9 = LmcEmAndamentoBO.NoBico9
            .NoEncAbe1 = LmcEmAndamentoBO.NoEncAbe1
            .NoEncAbe10 = LmcEmAndamentoBO.NoEncAbe10
            .NoEncAbe11 = LmcEmAndamentoBO.NoEncAbe11
            .NoEncAbe12 = LmcEmAndamentoBO.NoEncAbe12
            .NoEncAbe13 = LmcEmAndamentoBO.NoEncAbe13
            .NoEncAbe14 = LmcEmAndamentoBO.NoEncAbe14
            .NoEncAbe15 = LmcEmAndamentoBO.NoEncAbe15
            .NoEncAbe16 = LmcEmAndamentoBO.NoEncAbe16
            .NoEncAbe17 = LmcEmAndamentoBO.NoEncAbe17
            .NoEncAbe18 = LmcEmAndamentoBO.NoEncAbe18
            .NoEncAbe19 = LmcEmAndamentoBO.NoEncAbe19
            .NoEncAbe2 = LmcEmAndamentoBO.NoEncAbe2
            .NoEncAbe20 = LmcEmAndamentoBO.NoEncAbe20
            .NoEncAbe3 = LmcEmAndamentoBO.NoEncAbe3
            .NoEncAbe4 = LmcEmAndamentoBO.NoEncAbe4
            .NoEncAbe5 = LmcEmAndamentoBO.NoEncAbe5
            .NoEncAbe6 = LmcEmAndamentoBO.NoEncAbe6
            .NoEncAbe7 = LmcEmAndamentoBO.NoEncAbe7
            .NoEncAbe8 = LmcEmAndamentoBO.NoEncAbe8
            .NoEncAbe9 = LmcEmAndamentoBO.NoEncAbe9
            .NoEncFec1 = LmcEmAndamentoBO.NoEncFec1
            .NoEncFec10 = LmcEmAndamentoBO.NoEncFec10
            .NoEncFec11 = LmcEmAndamentoBO.NoEncFec11
            .NoEncFec12 = LmcEmAndamentoBO.NoEncFec12
            .NoEncFec13 = LmcEmAndamentoBO.NoEncFec13
            .NoEncFec14 = LmcEmAndamentoBO.NoEncFec14
            .NoEncFec15 = LmcEmAndamentoBO.NoEncFec15
            .NoEncFec16 = LmcEmAndamentoBO.NoEncFec16
            .NoEncFec17 = LmcEmAndamentoBO.NoEncFec17
            .NoEncFec18 = LmcEmAndamentoBO.NoEncFec18
            .NoEncFec19 = LmcEmAndamentoBO.NoEncFec19
            .NoEncFec2 = LmcEmAndamentoBO.NoEncFec2
            .NoEncFec20 = LmcEmAndamentoBO.NoEncFec20
            .NoEncFec3 = LmcEmAndamentoBO.NoEncFec3
            .NoEncFec4 = LmcEmAndamentoBO.NoEncFec4
            .NoEncFec5 = LmcEmAndamentoBO.NoEncFec5
            .NoEncFec6 = LmcEmAndamentoBO.NoEncFec6
            .NoEncFec7 = LmcEmAndamentoBO.NoEncFec7
            .NoEncFec8 = LmcEmAndamentoBO.NoEncFec8
            .NoEncFec9 = LmcEmAndamentoBO.NoEncFec9
            .NoNF1 = LmcEmAndamentoBO.NoNF1
            .NoNF2 = LmcEmAndamentoBO.NoNF2
            .NoNF3 = LmcEmAndamentoBO.NoNF3
            .NoNF4 = LmcEmAndamentoBO.NoNF4
            .NoNF5 = LmcEmAndamentoBO.NoNF5
            .NoNF6 = LmcEmAndamentoBO.NoNF6
            .NoPagina = LmcEmAndamentoBO.NoPagina
            .NoTanqDes1 = LmcEmAndamentoBO.NoTanqDes1
            .NoTanqDes2 = LmcEmAndamentoBO.NoTanqDes2
            .NoTanqDes3 = LmcEmAndamentoBO.NoTanqDes3
            .NoTanqDes4 = LmcEmAndamentoBO.NoTanqDes4
            .NoTanqDes5 = LmcEmAndamentoBO.NoTanqDes5
            .NoTanqDes6 = LmcEmAndamentoBO.NoTanqDes6
            .NoTanque1 = LmcEmAndamentoBO.NoTanque1
            .NoTanque10 = LmcEmAndamentoBO.NoTanque10
            .NoTanque11 = LmcEmAndamentoBO.NoTanque11
            .NoTanque12 = LmcEmAndamentoBO.NoTanque12
            .NoTanque13 = LmcEmAndamentoBO.NoTanque13
            .NoTanque14 = LmcEmAndamentoBO.NoTanque14
            .NoTanque15 = LmcEmAndamentoBO.NoTanque15
            .NoTanque16 = LmcEmAndamentoBO.NoTanque16
            .NoTanque17 = LmcEmAndamentoBO.NoTanque17
            .NoTanque18 = LmcEmAndamentoBO.NoTanque18
            .NoTanque19 = LmcEmAndamentoBO.NoTanque19
            .NoTanque2 = LmcEmAndamentoBO.NoTanque2
            .NoTanque20 = LmcEmAndamentoBO.NoTanque20
            .NoTanque3 = LmcEmAndamentoBO.NoTanque3
            .NoTanque4 = LmcEmAndamentoBO.NoTanque4
            .NoTanque5 = LmcEmAndamentoBO.NoTanque5
            .NoTanque6 = LmcEmAndamentoBO.NoTanque6
            .NoTanque7 = LmcEmAndamentoBO.NoTanque7
            .NoTanque8 = LmcEmAndamentoBO.NoTanque8
            .NoTanque9 = LmcEmAndamentoBO.NoTanque9
            .QtAfericoes1 = LmcEmAndamentoBO.QtAfericoes1
            .QtAfericoes10 = LmcEmAndamentoBO.QtAfericoes10
            .QtAfericoes11 = LmcEmAndamentoBO.QtAfericoes11
            .QtAfericoes12 = LmcEmAndamentoBO.QtAfericoes12
            .QtAfericoes13 = LmcEmAndamentoBO.QtAfericoes13
            .QtAfericoes14 = LmcEmAndamentoBO.QtAfericoes14
            .QtAfericoes15 = LmcEmAndamentoBO.QtAfericoes15
            .QtAfericoes16 = LmcEmAndamentoBO.QtAfericoes16
            .QtAfericoes17 = LmcEmAndamentoBO.QtAfericoes17
            .QtAfericoes18 = LmcEmAndamentoBO.QtAfericoes18
            .QtAfericoes19 = LmcEmAndamentoBO.QtAfericoes19
            .QtAfericoes2 = LmcEmAndamentoBO.QtAfericoes2
            .QtAfericoes20 = LmcEmAndamentoBO.QtAfericoes20
            .QtAfericoes3 = LmcEmAndamentoBO.QtAfericoes3
            .QtAfericoes4 = LmcEmAndamentoBO.QtAfericoes4
            .QtAfericoes5 = LmcEmAndamentoBO.QtAfericoes5
            .QtAfericoes6 = LmcEmAndamentoBO.QtAfericoes6
            .QtAfericoes7 = LmcEmAndamentoBO.QtAfericoes7
            .QtAfericoes8 = LmcEmAndamentoBO.QtAfericoes8
            .QtAfericoes9 = LmcEmAndamentoBO.QtAfericoes9
            .QtEstAbeTanq1 = LmcEmAndamentoBO.QtEstAbeTanq1
            .QtEstAbeTanq2 = LmcEmAndamentoBO.QtEstAbeTanq2
            .QtEstAbeTanq3 = LmcEmAndamentoBO.QtEstAbeTanq3
            .QtEstAbeTanq4 = LmcEmAndamentoBO.QtEstAbeTanq4
            .QtEstAbeTanq5 = LmcEmAndamentoBO.QtEstAbeTanq5
            .QtEstAbeTanq6 = LmcEmAndamentoBO.QtEstAbeTanq6
            .QtEstFecTanq1 = LmcEmAndamentoBO.QtEstFecTanq1
            .QtEstFecTanq2 = LmcEmAndamentoBO.QtEstFecTanq2
            .QtEstFecTanq3 = LmcEmAndamentoBO.QtEstFecTanq3
            .QtEstFecTanq4 = LmcEmAndamentoBO.QtEstFecTanq4
            .QtEstFecTanq5 = LmcEmAndamentoBO.QtEstFecTanq5
            .QtEstFecTanq6 = LmcEmAndamentoBO.QtEstFecTanq6
            .QtVenda1 = LmcEmAndamentoBO.QtVenda1
            .QtVenda10 = LmcEmAndamentoBO.QtVenda10
            .QtVenda11 = LmcEmAndamentoBO.QtVenda11
            .QtVenda12 = LmcEmAndamentoBO.QtVenda12
            .QtVenda13 = LmcEmAndamentoBO.QtVenda13
            .QtVenda14 = LmcEmAndamentoBO.QtVenda14
            .QtVenda15 = LmcEmAndamentoBO.QtVenda15
            .QtVenda16 = LmcEmAndamentoBO.QtVenda16
            .QtVenda17 = LmcEmAndamentoBO.QtVenda17
            .QtVenda18 = LmcEmAndamentoBO.QtVenda18
            .QtVenda19 = LmcEmAndamentoBO.QtVenda19
            .QtVenda2 = LmcEmAndamentoBO.QtVenda2
            .QtVenda20 = LmcEmAndamentoBO.QtVenda20
            .QtVenda3 = LmcEmAndamentoBO.QtVenda3
            .QtVenda4 = LmcEmAndamentoBO.QtVenda4
            .QtVenda5 = LmcEmAndamentoBO.QtVenda5
            .QtVenda6 = LmcEmAndamentoBO.QtVenda6
            .QtVenda7 = LmcEmAndamentoBO.QtVenda7
            .QtVenda8 = LmcEmAndamentoBO.QtVenda8
            .QtVenda9 = LmcEmAndamentoBO.QtVenda9
            .QtVolumeDisp = LmcEmAndamentoBO.QtVolumeDisp
            .QtVolumeRec1 = LmcEmAndamentoBO.QtVolumeRec1
            .QtVolumeRec2 = LmcEmAndamentoBO.QtVolumeRec2
            .QtVolumeRec3 = LmcEmAndamentoBO.QtVolumeRec3
            .QtVolumeRec4 = LmcEmAndamentoBO.QtVolumeRec4
            .QtVolumeRec5 = LmcEmAndamentoBO.QtVolumeRec5
            .QtVolumeRec6 = LmcEmAndamentoBO.QtVolumeRec6
            ' Totals and derived quantities are copied as stored. Nothing here recomputes them
            ' from the per-tank or per-nozzle values, so the source record must already hold
            ' consistent figures.
            .QtEstoqueEscritural = LmcEmAndamentoBO.QtEstoqueEscritural
            .QtEstoqueFechamento = LmcEmAndamentoBO.QtEstoqueFechamento
            .QtPerdasSobras = LmcEmAndamentoBO.QtPerdasSobras
            .QtTotEstAbertura = LmcEmAndamentoBO.QtTotEstAbertura
            .QtTotEstFechamento = LmcEmAndamentoBO.QtTotEstFechamento
            .QtTotVolumeRec = LmcEmAndamentoBO.QtTotVolumeRec
            .VlVendasAcuMes = LmcEmAndamentoBO.VlVendasAcuMes
            .VlVendasDia = LmcEmAndamentoBO.VlVendasDia
            .QtVendaDia = LmcEmAndamentoBO.QtVendaDia

        End With

        ' The caller gets a fresh LmcBO that this method has not saved. Saving it, if needed, is
        ' left to the caller.
        Return LmcBO

    End Function

    ''' <summary>
    ''' Tanques ligados a um sistema de tubulação
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuaria</param>
    ''' <param name="CdSisTubulacao">Código do sistema de tubulação</param>
    ''' <returns>Tanques ligados ao sistema de tubulação</returns>
    Friend Function _tanquesLigadosAoSistemaDeTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal CdSisTubulacao As Integer) As String
        ' Starts empty because the loop uses an empty result to decide whether a separator is
        ' needed before the next tank number.
        Dim oResult As String = String.Empty
        Dim Tanques As New List(Of TanqueBO)

        ' Replaces the empty list created above with the list returned for this user and piping
        ' system. Tanks appear in the order that call returns them.
        Tanques = TanqueBP._tanquesLigadosAoSistemaDeTubulacao(CdPessoaUsuaria, CdSisTubulacao)
        For Each Tanque As TanqueBO In Tanques

            ' The hyphen goes only between numbers. For example, tanks 1, 3 and 4 give "1-3-4", a
            ' single tank 2 gives "2", and no tanks give an empty string.
            If Not oResult = "" Then oResult &= "-"
            oResult &= Tanque.NoTanque.ToString

        Next

        Return oResult
    End Function

    ''' <summary>
    ''' Busca estoque do sistema de tubulação para a data de fechamento
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdSisTubulacao">Código do sistema de tubulação</param>
    ''' <param name="DtLmc">Data de fechamento</param>
    ''' <returns>Estoque do sistema de tubulação</returns>
    Friend Function _buscarEstoqueParaSistemaDeTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal CdSisTubulacao As Integer, ByVal DtLmc As Date) As Decimal
        ' Several stock rows may come back, but only the first is used. Which row that is depends
        ' on the order EstoqueSisTubulacaoBP returns them for this date.
        Dim Estoque As New List(Of EstoqueSisTubulacaoBO)

        Estoque = EstoqueSisTubulacaoBP._estoqueParaSistemaDeTubulacao(CdPessoaUsuaria, CdSisTubulacao, DtLmc)

        ' With no stock row for the date the result is 0. A caller therefore cannot tell a missing
        ' record from a recorded stock of zero.
        If Estoque.Count = 0 Then
            Return 0
        Else
            Return Estoque(0).QtEstoque
        End If
    End Function

    ''' <summary>
    ''' Buscar estoque, se possui estoque máximo envia o máximo, senão envia o mínimo
    ''' </summary>
    ''' <param name="QtEstoqueMaximo">Estoque máximo</param>
    ''' <param name="QtEstoqueMinimo">Estoque mínimo</param>
    ''' <returns>Estoque a ser preenchido</returns>
    Friend Function _buscarEstoque(ByVal QtEstoqueMaximo As Double, ByVal QtEstoqueMinimo As Double) As Double
        ' A positive maximum wins. Otherwise the minimum is used, even when the maximum is
        ' negative. Both are rounded to one decimal with Math.Round's default round-half-to-even
        ' rule: a maximum of 1234.56 gives 1234.6, a maximum of 2.25 gives 2.2, and a maximum of 0
        ' with a minimum of 500.04 gives 500.0.
        If QtEstoqueMaximo > 0 Then
            Return Math.Round(QtEstoqueMaximo, 1)
        Else
            Return Math.Round(QtEstoqueMinimo, 1)
        End If
    End Function

    ''' <summary>
    ''' Calcular Estoque do sistema de Tubulação
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuaria</param>
    ''' <param name="IcDentroDeFecDiario">Fechamento diário ou Lmc</param>
    ''' <param name="DtFechamentoDiario">Data de fechamento</param>
    ''' <returns>True</returns>
    Friend Function _calcularEstoqueSistemaTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal IcDentroDeFecDiario As Boolean, ByVal DtFechamentoDiario As Date) As Boolean
        ' The recalculation starts the day after the last managerial closing, so days that are
        ' already closed are not passed again. For example, a last closing on the 10th with
        ' DtFechamentoDiario on the 15th asks for the 11th through the 15th. If DtFechamentoDiario
        ' is on or before that closing date, the start lies after the end, and the outcome depends
        ' on how _calcularEstoqueSisTubulacao treats that range.
        Dim DtInicio As Date = _fechamentoDiarioBP._obterDataDoUltimoFechamentoGerencial(CdPessoaUsuaria).AddDays(1)
        ' IcDentroDeFecDiario is passed through unchanged, so the same calculation serves both the
        ' daily closing and the LMC path. The calculated stock is stored by EstoqueSisTubulacaoBP,
        ' not returned here. _buscarEstoqueParaSistemaDeTubulacao can read it afterwards.
        EstoqueSisTubulacaoBP._calcularEstoqueSisTubulacao(CdPessoaUsuaria, DtInicio, DtFechamentoDiario,
                                                           IcDentroDeFecDiario)
        ' The result is True whenever the call returns. Any failure reaches the caller only as an
        ' exception from the two calls above, never as False.
        Return True
    End Function

    ''' <summary>
    ''' Obter a quantidade de registros de Lmc
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuaria</param>
    ''' <param name="DtLmc">Data do Lmc</param>
    ''' <returns>Quantidade de registros</returns>
    Friend Function _obterQuantidadeDeRegistro(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) As Integer
        ' A new DAL instance is obtained from the factory on each call. The count query runs
        ' against BDados with this user and LMC date only, so records for other users or dates are
        ' not counted.
        Dim LmcDAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL
        Return LmcDAL._obterQuantidadeDeRegistro(BDados,
            CdPessoaUsuaria,
            DtLmc)
    End Function
End Class
