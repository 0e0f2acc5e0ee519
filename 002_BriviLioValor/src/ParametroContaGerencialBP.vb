' Reads and writes ParametroContaGerencial records for one system module and one user. The
' constructor chooses a BancoDeDados from the module. Every operation first asks _acessoPermitido,
' which looks the user up through that connection. Reads go through a DAL from FabricaDeDados and
' map each reader row into a ParametroContaGerencialBO. Writes hand the same connection to each BO
' through DefinirBDados and call the BO's own _salvar, _incluir, _alterar or _excluir. Public
' methods open BDados and close it in Finally, while the Friend _consultar and _obter leave
' opening and closing to a caller that already holds the connection.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class ParametroContaGerencialBP

    ''' <summary>
    ''' The one connection object that every method here opens and closes. It is also handed to each
    ''' ParametroContaGerencialBO, through the BO constructor or DefinirBDados, so BOs built or
    ''' written by this class work on this same connection and, in Salvar and Excluir, inside the
    ''' same transaction.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity given to Contexto._obterUsuario on each permission check; it is stored once at
    ''' construction and not replaced by any method here.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Construtor da Classe, nao informar o modulo de sistema implica que nao sera possivel 
    ''' designar uma conexao, uma vez que ela depende do modulo na qual a classe esta sendo usada
    ''' </summary>
    Public Sub New()
        ' The parameterless constructor always throws, so every instance that can actually be used
        ' comes from one of the constructors that supply a connection source.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroContaGerencialBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor da Classe, nao informar o modulo de sistema implica que nao sera possivel 
    ''' designar uma conexao, uma vez que ela depende do modulo na qual a classe esta sendo usada
    ''' </summary>
    ''' <param name="NoModuloSistema">Modulo do sistema que define a conexao</param>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, _
                   ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module gets its own BancoDeDados built from that module value with an empty
        ' second argument. A module value that matches no Case leaves _BDados as Nothing, and then
        ' no method that touches BDados can proceed.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Cte
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cte, "")
            Case Enumerador.ModuloSistema.Nfe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Nfe, "")
            Case Enumerador.ModuloSistema.Pdv
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Pdv, "")
            Case Enumerador.ModuloSistema.ValorNoPalmTop
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNoPalmTop, "")
            Case Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
            Case Enumerador.ModuloSistema.ValorNFSe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNFSe, "")
            Case Enumerador.ModuloSistema.Trib
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Trib, "")
            Case Enumerador.ModuloSistema.Ssb
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ssb, "")
            Case Enumerador.ModuloSistema.Redes
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Redes, "")
            Case Enumerador.ModuloSistema.ValorMinhamercearia
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMinhamercearia, "")
            Case Enumerador.ModuloSistema.ValorMDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMDFe, "")
        End Select
        ' The user is stored whichever branch ran, including when no Case matched.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Takes an existing BancoDeDados instead of building one, so other code in the same assembly
    ''' can make this class work on its connection. It pairs with the Friend _consultar and _obter,
    ''' which expect that connection to be open already.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, _
                   ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Returns the connection chosen at construction; the methods below all reach it through this
    ''' property, so property and field always refer to the same object.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoParametroContaGerencial(ByVal DsAndamento As String)


    ''' <summary>
    ''' Metodo responsavel por devolver todos os ParametroContaGerenciais cadastrados
    ''' </summary>
    ''' <returns>ParametroContaGerenciais</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroContaGerencialBO)
        ' A fresh DAL is obtained from the factory on every call, so the class keeps no DAL state
        ' between calls.
        Dim DAL As IParametroContaGerencialDAL = FabricaDeDados.FabricarParametroContaGerencialDAL()
        Dim DadosRetorno As Data.Common.DbDataReader = Nothing
        Dim oParametroContaGerencialBO As ParametroContaGerencialBO
        Dim lstParametroContaGerencialBO As New List(Of ParametroContaGerencialBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' CdPessoaUsuaria is passed to the DAL unchanged; what the default 0 selects is
            ' decided by the DAL query, not here.
            DadosRetorno = DAL._consultar(BDados, CdPessoaUsuaria)


            ' Each row becomes a new BO bound to BDados. A NULL column becomes 0, or False for
            ' Ic_Sincronizado, so a row whose Cd_ContaCaixa and Ic_Sincronizado are NULL yields
            ' CdContaCaixa = 0 and IcSincronizado = False while the other fields keep the stored
            ' values.
            Do While DadosRetorno.Read
                oParametroContaGerencialBO = New ParametroContaGerencialBO(BDados)
                With oParametroContaGerencialBO
                    If DadosRetorno("Cd_ContaAPagar") IsNot DBNull.Value Then .CdContaAPagar = DadosRetorno("Cd_ContaAPagar") Else .CdContaAPagar = 0
                    If DadosRetorno("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = DadosRetorno("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If DadosRetorno("Cd_ContaAReceberAFaturar") IsNot DBNull.Value Then .CdContaAReceberAFaturar = DadosRetorno("Cd_ContaAReceberAFaturar") Else .CdContaAReceberAFaturar = 0
                    If DadosRetorno("Cd_ContaAtivoImobilizado") IsNot DBNull.Value Then .CdContaAtivoImobilizado = DadosRetorno("Cd_ContaAtivoImobilizado") Else .CdContaAtivoImobilizado = 0
                    If DadosRetorno("Cd_ContaCaixa") IsNot DBNull.Value Then .CdContaCaixa = DadosRetorno("Cd_ContaCaixa") Else .CdContaCaixa = 0
                    If DadosRetorno("Cd_ContaCartaFreteAFaturar") IsNot DBNull.Value Then .CdContaCartaFreteAFaturar = DadosRetorno("Cd_ContaCartaFreteAFaturar") Else .CdContaCartaFreteAFaturar = 0
                    If DadosRetorno("Cd_ContaChequeEmCarteira") IsNot DBNull.Value Then .CdContaChequeEmCarteira = DadosRetorno("Cd_ContaChequeEmCarteira") Else .CdContaChequeEmCarteira = 0
                    If DadosRetorno("Cd_ContaChequeTrocoEmitido") IsNot DBNull.Value Then .CdContaChequeTrocoEmitido = DadosRetorno("Cd_ContaChequeTrocoEmitido") Else .CdContaChequeTrocoEmitido = 0
                    If DadosRetorno("Cd_ContaDespesaPerdaEstoque") IsNot DBNull.Value Then .CdContaDespesaPerdaEstoque = DadosRetorno("Cd_ContaDespesaPerdaEstoque") Else .CdContaDespesaPerdaEstoque = 0
                    If DadosRetorno("Cd_ContaDiferencaCaixa") IsNot DBNull.Value Then .CdContaDiferencaCaixa = DadosRetorno("Cd_ContaDiferencaCaixa") Else .CdContaDiferencaCaixa = 0
                    If DadosRetorno("Cd_ContaEstoque") IsNot DBNull.Value Then .CdContaEstoque = DadosRetorno("Cd_ContaEstoque") Else .CdContaEstoque = 0
                    If DadosRetorno("Cd_ContaHaverCliente") IsNot DBNull.Value Then .CdContaHaverCliente = DadosRetorno("Cd_ContaHaverCliente") Else .CdContaHaverCliente = 0
                    If DadosRetorno("Cd_ContaLucroAcumulado") IsNot DBNull.Value Then .CdContaLucroAcumulado = DadosRetorno("Cd_ContaLucroAcumulado") Else .CdContaLucroAcumulado = 0
                    If DadosRetorno("Cd_ContaPrejuizoAcumulado") IsNot DBNull.Value Then .CdContaPrejuizoAcumulado = DadosRetorno("Cd_ContaPrejuizoAcumulado") Else .CdContaPrejuizoAcumulado = 0
                    If DadosRetorno("Cd_ContaReceitaSobraEstoque") IsNot DBNull.Value Then .CdContaReceitaSobraEstoque = DadosRetorno("Cd_ContaReceitaSobraEstoque") Else .CdContaReceitaSobraEstoque = 0
                    If DadosRetorno("Cd_ContaValeAFaturar") IsNot DBNull.Value Then .CdContaValeAFaturar = DadosRetorno("Cd_ContaValeAFaturar") Else .CdContaValeAFaturar = 0
                    If DadosRetorno("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DadosRetorno("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DadosRetorno("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DadosRetorno("Ic_Sincronizado") Else .IcSincronizado = False
                    If DadosRetorno("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DadosRetorno("No_CheckSum") Else .NoCheckSum = 0
                End With
                ' Rows are added in the order the reader returns them; no rows leaves the list
                ' empty, and the method returns an empty list rather than Nothing.
                lstParametroContaGerencialBO.Add(oParametroContaGerencialBO)
            Loop

        Catch ex As Exception
            ' Any failure, including the permission exception, propagates to the caller only after
            ' the Finally block has run.
            Throw ex
        Finally
            ' The connection and the reader are released on every exit path. DadosRetorno is
            ' tested for Nothing because a failure before the DAL call, such as a refused
            ' permission, leaves it unset.
            BDados.FecharConexao()
            If DadosRetorno IsNot Nothing Then DadosRetorno.Close()
        End Try
        Return lstParametroContaGerencialBO
    End Function

    ''' <summary>
    ''' Metodo responsavel por devolver o ParametroContaGerencial
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CdPessoaUsuaria</param>
    ''' <returns>ParametroContaGerencial</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer) As ParametroContaGerencialBO

        ' A code of 0 is rejected before the connection is opened or permission is checked, so
        ' this exception never touches the database.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroContaGerencial, não foi informado o código para pesquisa")
        End If

        Dim DAL As IParametroContaGerencialDAL = FabricaDeDados.FabricarParametroContaGerencialDAL()
        Dim DadosRetorno As Data.Common.DbDataReader = Nothing
        Dim oParametroContaGerencialBO As ParametroContaGerencialBO = Nothing

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DadosRetorno = DAL._obter(BDados, CdPessoaUsuaria)

            ' Only the first row is read, and further rows are ignored. With no row the result
            ' stays Nothing rather than an empty BO, so callers must test for Nothing.
            If DadosRetorno.Read Then
                oParametroContaGerencialBO = New ParametroContaGerencialBO(BDados)
                With oParametroContaGerencialBO
                    If DadosRetorno("Cd_ContaAPagar") IsNot DBNull.Value Then .CdContaAPagar = DadosRetorno("Cd_ContaAPagar") Else .CdContaAPagar = 0
                    If DadosRetorno("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = DadosRetorno("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If DadosRetorno("Cd_ContaAReceberAFaturar") IsNot DBNull.Value Then .CdContaAReceberAFaturar = DadosRetorno("Cd_ContaAReceberAFaturar") Else .CdContaAReceberAFaturar = 0
                    If DadosRetorno("Cd_ContaAtivoImobilizado") IsNot DBNull.Value Then .CdContaAtivoImobilizado = DadosRetorno("Cd_ContaAtivoImobilizado") Else .CdContaAtivoImobilizado = 0
                    If DadosRetorno("Cd_ContaCaixa") IsNot DBNull.Value Then .CdContaCaixa = DadosRetorno("Cd_ContaCaixa") Else .CdContaCaixa = 0
                    If DadosRetorno("Cd_ContaCartaFreteAFaturar") IsNot DBNull.Value Then .CdContaCartaFreteAFaturar = DadosRetorno("Cd_ContaCartaFreteAFaturar") Else .CdContaCartaFreteAFaturar = 0
                    If DadosRetorno("Cd_ContaChequeEmCarteira") IsNot DBNull.Value Then .CdContaChequeEmCarteira = DadosRetorno("Cd_ContaChequeEmCarteira") Else .CdContaChequeEmCarteira = 0
                    If DadosRetorno("Cd_ContaChequeTrocoEmitido") IsNot DBNull.Value Then .CdContaChequeTrocoEmitido = DadosRetorno("Cd_ContaChequeTrocoEmitido") Else .CdContaChequeTrocoEmitido = 0
                    If DadosRetorno("Cd_ContaDespesaPerdaEstoque") IsNot DBNull.Value Then .CdContaDespesaPerdaEstoque = DadosRetorno("Cd_ContaDespesaPerdaEstoque") Else .CdContaDespesaPerdaEstoque = 0
                    If DadosRetorno("Cd_ContaDiferencaCaixa") IsNot DBNull.Value Then .CdContaDiferencaCaixa = DadosRetorno("Cd_ContaDiferencaCaixa") Else .CdContaDiferencaCaixa = 0
                    If DadosRetorno("Cd_ContaEstoque") IsNot DBNull.Value Then .CdContaEstoque = DadosRetorno("Cd_ContaEstoque") Else .CdContaEstoque = 0
                    If DadosRetorno("Cd_ContaHaverCliente") IsNot DBNull.Value Then .CdContaHaverCliente = DadosRetorno("Cd_ContaHaverCliente") Else .CdContaHaverCliente = 0
                    If DadosRetorno("Cd_ContaLucroAcumulado") IsNot DBNull.Value Then .CdContaLucroAcumulado = DadosRetorno("Cd_ContaLucroAcumulado") Else .CdContaLucroAcumulado = 0
                    If DadosRetorno("Cd_ContaPrejuizoAcumulado") IsNot DBNull.Value Then .CdContaPrejuizoAcumulado = DadosRetorno("Cd_ContaPrejuizoAcumulado") Else .CdContaPrejuizoAcumulado = 0
                    If DadosRetorno("Cd_ContaReceitaSobraEstoque") IsNot DBNull.Value Then .CdContaReceitaSobraEstoque = DadosRetorno("Cd_ContaReceitaSobraEstoque") Else .CdContaReceitaSobraEstoque = 0
                    If DadosRetorno("Cd_ContaValeAFaturar") IsNot DBNull.Value Then .CdContaValeAFaturar = DadosRetorno("Cd_ContaValeAFaturar") Else .CdContaValeAFaturar = 0
                    If DadosRetorno("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DadosRetorno("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DadosRetorno("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DadosRetorno("Ic_Sincronizado") Else .IcSincronizado = False
                    If DadosRetorno("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DadosRetorno("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Same cleanup as in Consultar: the connection and, if one was obtained, the reader
            ' are closed whether the read succeeded or threw.
            BDados.FecharConexao()
            If DadosRetorno IsNot Nothing Then DadosRetorno.Close()
        End Try
        Return oParametroContaGerencialBO
    End Function

    ''' <summary>
    ''' Runs the same query and row mapping as Consultar, but never opens or closes BDados. The
    ''' caller must open the connection first and close it afterwards, which lets this read run on a
    ''' connection, or inside a transaction, that the caller already holds.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroContaGerencialBO)
        Dim DAL As IParametroContaGerencialDAL = FabricaDeDados.FabricarParametroContaGerencialDAL()
        Dim DadosRetorno As Data.Common.DbDataReader = Nothing
        Dim oParametroContaGerencialBO As ParametroContaGerencialBO
        Dim lstParametroContaGerencialBO As New List(Of ParametroContaGerencialBO)

        Try

            ' The permission check here also runs on the caller's connection, so that connection
            ' has to be open before this method is called.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DadosRetorno = DAL._consultar(BDados, CdPessoaUsuaria)


            Do While DadosRetorno.Read
                oParametroContaGerencialBO = New ParametroContaGerencialBO(BDados)
                With oParametroContaGerencialBO
                    If DadosRetorno("Cd_ContaAPagar") IsNot DBNull.Value Then .CdContaAPagar = DadosRetorno("Cd_ContaAPagar") Else .CdContaAPagar = 0
                    If DadosRetorno("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = DadosRetorno("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If DadosRetorno("Cd_ContaAReceberAFaturar") IsNot DBNull.Value Then .CdContaAReceberAFaturar = DadosRetorno("Cd_ContaAReceberAFaturar") Else .CdContaAReceberAFaturar = 0
                    If DadosRetorno("Cd_ContaAtivoImobilizado") IsNot DBNull.Value Then .CdContaAtivoImobilizado = DadosRetorno("Cd_ContaAtivoImobilizado") Else .CdContaAtivoImobilizado = 0
                    If DadosRetorno("Cd_ContaCaixa") IsNot DBNull.Value Then .CdContaCaixa = DadosRetorno("Cd_ContaCaixa") Else .CdContaCaixa = 0
                    If DadosRetorno("Cd_ContaCartaFreteAFaturar") IsNot DBNull.Value Then .CdContaCartaFreteAFaturar = DadosRetorno("Cd_ContaCartaFreteAFaturar") Else .CdContaCartaFreteAFaturar = 0
                    If DadosRetorno("Cd_ContaChequeEmCarteira") IsNot DBNull.Value Then .CdContaChequeEmCarteira = DadosRetorno("Cd_ContaChequeEmCarteira") Else .CdContaChequeEmCarteira = 0
                    If DadosRetorno("Cd_ContaChequeTrocoEmitido") IsNot DBNull.Value Then .CdContaChequeTrocoEmitido = DadosRetorno("Cd_ContaChequeTrocoEmitido") Else .CdContaChequeTrocoEmitido = 0
                    If DadosRetorno("Cd_ContaDespesaPerdaEstoque") IsNot DBNull.Value Then .CdContaDespesaPerdaEstoque = DadosRetorno("Cd_ContaDespesaPerdaEstoque") Else .CdContaDespesaPerdaEstoque = 0
                    If DadosRetorno("Cd_ContaDiferencaCaixa") IsNot DBNull.Value Then .CdContaDiferencaCaixa = DadosRetorno("Cd_ContaDiferencaCaixa") Else .CdContaDiferencaCaixa = 0
                    If DadosRetorno("Cd_ContaEstoque") IsNot DBNull.Value Then .CdContaEstoque = DadosRetorno("Cd_ContaEstoque") Else .CdContaEstoque = 0
                    If DadosRetorno("Cd_ContaHaverCliente") IsNot DBNull.Value Then .CdContaHaverCliente = DadosRetorno("Cd_ContaHaverCliente") Else .CdContaHaverCliente = 0
                    If DadosRetorno("Cd_ContaLucroAcumulado") IsNot DBNull.Value Then .CdContaLucroAcumulado = DadosRetorno("Cd_ContaLucroAcumulado") Else .CdContaLucroAcumulado = 0
                    If DadosRetorno("Cd_ContaPrejuizoAcumulado") IsNot DBNull.Value Then .CdContaPrejuizoAcumulado = DadosRetorno("Cd_ContaPrejuizoAcumulado") Else .CdContaPrejuizoAcumulado = 0
                    If DadosRetorno("Cd_ContaReceitaSobraEstoque") IsNot DBNull.Value Then .CdContaReceitaSobraEstoque = DadosRetorno("Cd_ContaReceitaSobraEstoque") Else .CdContaReceitaSobraEstoque = 0
                    If DadosRetorno("Cd_ContaValeAFaturar") IsNot DBNull.Value Then .CdContaValeAFaturar = DadosRetorno("Cd_ContaValeAFaturar") Else .CdContaValeAFaturar = 0
                    If DadosRetorno("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DadosRetorno("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DadosRetorno("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DadosRetorno("Ic_Sincronizado") Else .IcSincronizado = False
                    If DadosRetorno("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DadosRetorno("No_CheckSum") Else .NoCheckSum = 0
                End With
                lstParametroContaGerencialBO.Add(oParametroContaGerencialBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller that owns it.
            If DadosRetorno IsNot Nothing Then DadosRetorno.Close()
        End Try
        Return lstParametroContaGerencialBO
    End Function

    ''' <summary>
    ''' Counterpart of Obter for an already open connection. It keeps the same zero-code rejection,
    ''' first-row mapping and Nothing on no match, and BDados is still open when it returns.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As ParametroContaGerencialBO

        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroContaGerencial, não foi informado o código para pesquisa")
        End If

        Dim DAL As IParametroContaGerencialDAL = FabricaDeDados.FabricarParametroContaGerencialDAL()
        Dim DadosRetorno As Data.Common.DbDataReader = Nothing
        Dim oParametroContaGerencialBO As ParametroContaGerencialBO = Nothing

        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DadosRetorno = DAL._obter(BDados, CdPessoaUsuaria)

            If DadosRetorno.Read Then
                oParametroContaGerencialBO = New ParametroContaGerencialBO(BDados)
                With oParametroContaGerencialBO
                    If DadosRetorno("Cd_ContaAPagar") IsNot DBNull.Value Then .CdContaAPagar = DadosRetorno("Cd_ContaAPagar") Else .CdContaAPagar = 0
                    If DadosRetorno("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = DadosRetorno("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If DadosRetorno("Cd_ContaAReceberAFaturar") IsNot DBNull.Value Then .CdContaAReceberAFaturar = DadosRetorno("Cd_ContaAReceberAFaturar") Else .CdContaAReceberAFaturar = 0
                    If DadosRetorno("Cd_ContaAtivoImobilizado") IsNot DBNull.Value Then .CdContaAtivoImobilizado = DadosRetorno("Cd_ContaAtivoImobilizado") Else .CdContaAtivoImobilizado = 0
                    If DadosRetorno("Cd_ContaCaixa") IsNot DBNull.Value Then .CdContaCaixa = DadosRetorno("Cd_ContaCaixa") Else .CdContaCaixa = 0
                    If DadosRetorno("Cd_ContaCartaFreteAFaturar") IsNot DBNull.Value Then .CdContaCartaFreteAFaturar = DadosRetorno("Cd_ContaCartaFreteAFaturar") Else .CdContaCartaFreteAFaturar = 0
                    If DadosRetorno("Cd_ContaChequeEmCarteira") IsNot DBNull.Value Then .CdContaChequeEmCarteira = DadosRetorno("Cd_ContaChequeEmCarteira") Else .CdContaChequeEmCarteira = 0
                    If DadosRetorno("Cd_ContaChequeTrocoEmitido") IsNot DBNull.Value Then .CdContaChequeTrocoEmitido = DadosRetorno("Cd_ContaChequeTrocoEmitido") Else .CdContaChequeTrocoEmitido = 0
                    If DadosRetorno("Cd_ContaDespesaPerdaEstoque") IsNot DBNull.Value Then .CdContaDespesaPerdaEstoque = DadosRetorno("Cd_ContaDespesaPerdaEstoque") Else .CdContaDespesaPerdaEstoque = 0
                    If DadosRetorno("Cd_ContaDiferencaCaixa") IsNot DBNull.Value Then .CdContaDiferencaCaixa = DadosRetorno("Cd_ContaDiferencaCaixa") Else .CdContaDiferencaCaixa = 0
                    If DadosRetorno("Cd_ContaEstoque") IsNot DBNull.Value Then .CdContaEstoque = DadosRetorno("Cd_ContaEstoque") Else .CdContaEstoque = 0
                    If DadosRetorno("Cd_ContaHaverCliente") IsNot DBNull.Value Then .CdContaHaverCliente = DadosRetorno("Cd_ContaHaverCliente") Else .CdContaHaverCliente = 0
                    If DadosRetorno("Cd_ContaLucroAcumulado") IsNot DBNull.Value Then .CdContaLucroAcumulado = DadosRetorno("Cd_ContaLucroAcumulado") Else .CdContaLucroAcumulado = 0
                    If DadosRetorno("Cd_ContaPrejuizoAcumulado") IsNot DBNull.Value Then .CdContaPrejuizoAcumulado = DadosRetorno("Cd_ContaPrejuizoAcumulado") Else .CdContaPrejuizoAcumulado = 0
                    If DadosRetorno("Cd_ContaReceitaSobraEstoque") IsNot DBNull.Value Then .CdContaReceitaSobraEstoque = DadosRetorno("Cd_ContaReceitaSobraEstoque") Else .CdContaReceitaSobraEstoque = 0
                    If DadosRetorno("Cd_ContaValeAFaturar") IsNot DBNull.Value Then .CdContaValeAFaturar = DadosRetorno("Cd_ContaValeAFaturar") Else .CdContaValeAFaturar = 0
                    If DadosRetorno("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DadosRetorno("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DadosRetorno("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DadosRetorno("Ic_Sincronizado") Else .IcSincronizado = False
                    If DadosRetorno("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DadosRetorno("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' As in _consultar, the reader is closed here and the connection is left to its owner.
            If DadosRetorno IsNot Nothing Then DadosRetorno.Close()
        End Try
        Return oParametroContaGerencialBO
    End Function

    ''' <summary>
    ''' Metodo responsavel por incluir ou alterar ParametroContaGerencial de
    ''' acordo com a propriedade FoiAtualizado da ParametroContaGerencialBO
    ''' </summary>
    ''' <param name="ParametroContaGerencialBO">Lista de ParametroContaGerencial</param>
    Public Sub Salvar(ByRef ParametroContaGerencialBO As List(Of ParametroContaGerencialBO))
        Try

            ' The permission check runs on an ordinary connection before any transaction exists.
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' That connection is closed so that the one reopened below is opened inside the
            ' transaction scope.
            BDados.FecharConexao()
            ' abre nova conexao dentro da transacao
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' RequiresNew starts a transaction independent of any ambient one the caller may
                ' have. Opening the connection inside the scope is what ties the saves below to
                ' that transaction.
                BDados.AbrirConexao()
                ' Each item is pointed at this class's connection before _salvar, so its write
                ' runs on the transactional connection rather than on whatever BDados it carried
                ' before.
                For Each ParametroContaGerencial In ParametroContaGerencialBO
                    ' Items whose FoiAtualizado is False are skipped. For a list of three where
                    ' only the second is flagged, exactly one _salvar runs; an empty or unflagged
                    ' list commits a transaction with no writes.
                    If ParametroContaGerencial.FoiAtualizado Then
                        ParametroContaGerencial.DefinirBDados(BDados)
                        ParametroContaGerencial._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar returned normally. An exception leaves
                ' the Using without it, and the scope rolls back every save made in this call.
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the transactional connection after the Using has ended, whether the save
            ' committed or failed.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Metodo responsavel por salvar um ParametroContaGerencial
    ''' </summary>
    ''' <param name="ParametroContaGerencialBO">ParametroContaGerencial</param>
    Public Sub Salvar(ByRef ParametroContaGerencialBO As ParametroContaGerencialBO)
        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' abre nova conexao dentro da transacao
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Unlike the list overload, this saves the item without checking FoiAtualizado,
                ' inside its own RequiresNew transaction and on the connection opened within it.
                ParametroContaGerencialBO.DefinirBDados(BDados)
                ParametroContaGerencialBO._salvar()

                ' Without this call, for instance when _salvar throws, the single save is rolled
                ' back when the scope is disposed.
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission rather than "Incluir" and returns a new, unsaved BO bound to
    ''' BDados.
    ''' </summary>
    Public Function Novo() As ParametroContaGerencialBO
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The return value is built before Finally closes the connection, so the BO refers to
            ' a closed BDados until a later call such as Salvar or Incluir rebinds and reopens it.
            Return New ParametroContaGerencialBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Metodo responsavel por incluir um ParametroContaGerencial
    ''' </summary>
    ''' <param name="ParametroContaGerencial">ParametroContaGerencial</param>
    Public Function Incluir(ByRef ParametroContaGerencial As ParametroContaGerencialBO) As Integer
        Try

            BDados.AbrirConexao()

            ' Incluir is the only method here that checks the "Incluir" permission.
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Incluir runs without a TransactionScope, directly on the connection opened above.
            ParametroContaGerencial.DefinirBDados(BDados)

            ' The Integer returned by _incluir is passed back unchanged, and the connection is
            ' closed afterwards in Finally.
            Return ParametroContaGerencial._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Metodo responsavel por alterar um ParametroContaGerencial
    ''' </summary>
    ''' <param name="ParametroContaGerencial">ParametroContaGerencial</param>
    Public Sub Alterar(ByRef ParametroContaGerencial As ParametroContaGerencialBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Like Incluir, this single _alterar call is not wrapped in a transaction, and the
            ' connection closes on every exit path.
            ParametroContaGerencial.DefinirBDados(BDados)
            ParametroContaGerencial._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, so every item passed in is
    ''' removed when the call succeeds.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroContaGerencialBO As List(Of ParametroContaGerencialBO),
                       Optional ByVal IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Uses the same close-then-reopen pattern as Salvar, so the deleting connection is
            ' opened inside the transaction scope.
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each ParametroContaGerencial In ParametroContaGerencialBO
                    ' Each item is rebound to the transactional connection before _excluir. A
                    ' failure on any item skips tx.Complete, so deletions already made for earlier
                    ' items in the list are rolled back too.
                    ParametroContaGerencial.DefinirBDados(BDados)
                    ParametroContaGerencial._excluir()
                Next
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete in its own RequiresNew transaction, with the same permission check and
    ''' connection handling as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroContaGerencialBO As ParametroContaGerencialBO,
                       Optional ByVal IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ParametroContaGerencialBO.DefinirBDados(BDados)
                ParametroContaGerencialBO._excluir()

                ' Only a normal return from _excluir reaches Complete, and the Finally below
                ' closes the connection either way.
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario on BDados before looking at the method name,
    ''' so that lookup runs on every call, even for a name that is then rejected.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim ret As Boolean = False
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' Each of the five recognised names returns True, so the permission outcome depends only
        ' on the name given and not on the user that was loaded.
        Select Case dsMetodo
            Case "Consultar"
                ret = True
            Case "Incluir"
                ret = True
            Case "Alterar"
                ret = True
            Case "Excluir"
                ret = True
            Case "Imprimir"
                ret = True
            ' Any other name throws instead of returning False. For example, "Imprimir" returns
            ' True, while "Aprovar" raises ErroGenericoException with "Aprovar" in its message.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}",
                                                              dsMetodo & " procure o suporte técnico"))
        End Select
        Return ret
    End Function

End Class
