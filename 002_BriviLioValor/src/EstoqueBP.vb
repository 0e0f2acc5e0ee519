Imports System.Transactions

''' <summary>
''' Implementa os métodos de acesso e persistencia de dados da classe Estoque </summary>
Public Class EstoqueBP


#Region " Propriedades "

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to _acessoPermitido to load the user on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region " Construtor "
    ''' <summary>
    ''' Construtor, recebe um objeto BD e um objeto UsuarioVO que serão utilizados
    ''' no acesso a banco de dados e na idendificação do usuario que esta utilizando
    ''' a aplicação/método
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can only be built with a module or an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EstoqueBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets a BancoDeDados for that module. A value outside these cases
        ' leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.PontoDeVenda
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoDeVenda)
            Case Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro)
            Case Comum.Enumerador.ModuloSistema.Geral
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Geral)
            Case Comum.Enumerador.ModuloSistema.PDV
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV)
            Case Comum.Enumerador.ModuloSistema.Bancario
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Bancario)
            Case Comum.Enumerador.ModuloSistema.Patrimonio
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Patrimonio)
            Case Comum.Enumerador.ModuloSistema.ObrigacoesFiscaisEletronicas
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ObrigacoesFiscaisEletronicas)
            Case Comum.Enumerador.ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque)
            Case Comum.Enumerador.ModuloSistema.DRE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DRE)
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' The caller's BancoDeDados is shared, not copied, so this object uses the same connection,
    ''' and opening or closing it here affects the caller as well.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region


#Region " Métodos "
    ''' <summary>
    ''' Consulta no banco de dados e retorna uma coleção de objetos Estoque
    ''' </summary>
    ''' <returns>Coleção de objetos Estoque</returns>
    ''' <remarks>Coleção de objetos Estoque</remarks>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProduto As Int32 = 0, Optional ByVal CdTipoKardex As Int32 = 0, Optional ByVal DtMovimento As DateTime = Nothing) As List(Of EstoqueBO)

        'Variáveis ADO e Objetos de DAL
        Dim EstoqueDAL As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL
        Dim drEstoque As Common.DbDataReader = Nothing
        'Coleção de Objetos Estoque para retorno
        Dim EstoqueBO As New List(Of EstoqueBO)

        ' The connection is opened before the permission check because _acessoPermitido loads the
        ' user through Me.BDados.
        Try
            'Abre conexão
            Me.BDados.AbrirConexao()
            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Cria datareader com resultado da consulta
            drEstoque = EstoqueDAL._consultar(Me.BDados, CdPessoaUsuaria, CdProduto, CdTipoKardex, DtMovimento)

            'Itera colcetcao do datareader
            While drEstoque.Read()
                'Cria um objeto EstoqueBO e agrega em coleção de retorno
                Dim Estoque As New EstoqueBO(Me.BDados)
                With Estoque
                    ' A NULL column becomes the type's default value, not Nothing: CInt(Nothing)
                    ' is 0, CDec(Nothing) is 0, CBool(Nothing) is False and CDate(Nothing) is
                    ' #1/1/0001#. A NULL Cd_Produto therefore reads as product 0, and callers
                    ' cannot tell it apart from a stored 0.
                    If drEstoque.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drEstoque.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = CInt(Nothing)
                    If drEstoque.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(drEstoque.Item("Cd_Produto")) Else .CdProduto = CInt(Nothing)
                    If drEstoque.Item("Cd_TipoKardex") IsNot DBNull.Value Then .CdTipoKardex = CInt(drEstoque.Item("Cd_TipoKardex")) Else .CdTipoKardex = CInt(Nothing)
                    If drEstoque.Item("Dt_Movimento") IsNot DBNull.Value Then .DtMovimento = CDate(drEstoque.Item("Dt_Movimento")) Else .DtMovimento = CDate(Nothing)
                    If drEstoque.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(drEstoque.Item("Ic_Sincronizado")) Else .IcSincronizado = CBool(Nothing)
                    If drEstoque.Item("Qt_Entradas") IsNot DBNull.Value Then .QtEntradas = CDec(drEstoque.Item("Qt_Entradas")) Else .QtEntradas = CDec(Nothing)
                    If drEstoque.Item("Qt_EstoqueFinal") IsNot DBNull.Value Then .QtEstoqueFinal = CDec(drEstoque.Item("Qt_EstoqueFinal")) Else .QtEstoqueFinal = CDec(Nothing)
                    If drEstoque.Item("Qt_EstoqueInicial") IsNot DBNull.Value Then .QtEstoqueInicial = CDec(drEstoque.Item("Qt_EstoqueInicial")) Else .QtEstoqueInicial = CDec(Nothing)
                    If drEstoque.Item("Qt_Saidas") IsNot DBNull.Value Then .QtSaidas = CDec(drEstoque.Item("Qt_Saidas")) Else .QtSaidas = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioEntrada") IsNot DBNull.Value Then .VlCustoMedioEntrada = CDec(drEstoque.Item("Vl_CustoMedioEntrada")) Else .VlCustoMedioEntrada = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioFinal") IsNot DBNull.Value Then .VlCustoMedioFinal = CDec(drEstoque.Item("Vl_CustoMedioFinal")) Else .VlCustoMedioFinal = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioInicial") IsNot DBNull.Value Then .VlCustoMedioInicial = CDec(drEstoque.Item("Vl_CustoMedioInicial")) Else .VlCustoMedioInicial = CDec(Nothing)
                    If drEstoque.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drEstoque.Item("No_CheckSum")) Else .NoCheckSum = CInt(Nothing)

                End With
                EstoqueBO.Add(Estoque)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão
            Me.BDados.FecharConexao()
            'Fecha o DataReader
            If drEstoque IsNot Nothing Then drEstoque.Close()
        End Try
        'Retorna coleção de objetos Estoque
        Return EstoqueBO
    End Function


    ''' <summary>
    ''' Consulta no banco de dados e retorna um objeto Estoque espeficico
    ''' </summary>
    ''' <returns>Um objeto Estoque</returns>
    ''' <remarks></remarks>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef CdTipoKardex As Int32, ByRef DtMovimento As DateTime) As EstoqueBO


        'Valida e identificados de Objeto
        If CdPessoaUsuaria = 0 And CdProduto = 0 And CdTipoKardex = 0 And DtMovimento = Nothing Then
            ' Thrown only when all four keys are empty at once: 0 for the codes and
            ' DateTime.MinValue for the date, which is what Nothing means for a DateTime. Passing
            ' any single non-empty key is enough to reach the query.
            Throw New Exception("Erro na consulta da Estoque, não foi informado o código para pesquisa")
        End If

        'Variaveis de Objetos Ados e Dal
        Dim EstoqueDal As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL
        Dim drEstoque As Common.DbDataReader
        Dim EstoqueBO As EstoqueBO = Nothing

        Try
            'Abre conexão
            Me.BDados.AbrirConexao()

            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Cria data reader com o resultado da pesquisa
            drEstoque = EstoqueDal._obter(Me.BDados, CdPessoaUsuaria, CdProduto, CdTipoKardex, DtMovimento)


            'Lê resultados
            If drEstoque.Read() Then
                'Cria instancia de objeto de retorno
                Dim EstoqueRetorno As New EstoqueBO(Me.BDados)
                With EstoqueRetorno
                    If drEstoque.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drEstoque.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = CInt(Nothing)
                    If drEstoque.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(drEstoque.Item("Cd_Produto")) Else .CdProduto = CInt(Nothing)
                    If drEstoque.Item("Cd_TipoKardex") IsNot DBNull.Value Then .CdTipoKardex = CInt(drEstoque.Item("Cd_TipoKardex")) Else .CdTipoKardex = CInt(Nothing)
                    If drEstoque.Item("Dt_Movimento") IsNot DBNull.Value Then .DtMovimento = CDate(drEstoque.Item("Dt_Movimento")) Else .DtMovimento = CDate(Nothing)
                    If drEstoque.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(drEstoque.Item("Ic_Sincronizado")) Else .IcSincronizado = CBool(Nothing)
                    If drEstoque.Item("Qt_Entradas") IsNot DBNull.Value Then .QtEntradas = CDec(drEstoque.Item("Qt_Entradas")) Else .QtEntradas = CDec(Nothing)
                    If drEstoque.Item("Qt_EstoqueFinal") IsNot DBNull.Value Then .QtEstoqueFinal = CDec(drEstoque.Item("Qt_EstoqueFinal")) Else .QtEstoqueFinal = CDec(Nothing)
                    If drEstoque.Item("Qt_EstoqueInicial") IsNot DBNull.Value Then .QtEstoqueInicial = CDec(drEstoque.Item("Qt_EstoqueInicial")) Else .QtEstoqueInicial = CDec(Nothing)
                    If drEstoque.Item("Qt_Saidas") IsNot DBNull.Value Then .QtSaidas = CDec(drEstoque.Item("Qt_Saidas")) Else .QtSaidas = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioEntrada") IsNot DBNull.Value Then .VlCustoMedioEntrada = CDec(drEstoque.Item("Vl_CustoMedioEntrada")) Else .VlCustoMedioEntrada = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioFinal") IsNot DBNull.Value Then .VlCustoMedioFinal = CDec(drEstoque.Item("Vl_CustoMedioFinal")) Else .VlCustoMedioFinal = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioInicial") IsNot DBNull.Value Then .VlCustoMedioInicial = CDec(drEstoque.Item("Vl_CustoMedioInicial")) Else .VlCustoMedioInicial = CDec(Nothing)
                    If drEstoque.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drEstoque.Item("No_CheckSum")) Else .NoCheckSum = CInt(Nothing)

                End With
                ' Only the first row is read; any further rows the DAL returns are ignored. With
                ' no rows, the method returns Nothing rather than an empty object.
                EstoqueBO = EstoqueRetorno
            End If
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha conexão
            Me.BDados.FecharConexao()
            'Fecha o DataReader
            If drEstoque IsNot Nothing Then drEstoque.Close()
        End Try
        'Retorna o objeto Estoque obtido na pesquisa
        Return EstoqueBO
    End Function

    ''' <summary>
    ''' Consulta no banco de dados e retorna uma coleção de objetos Estoque
    ''' </summary>
    ''' <returns>Coleção de objetos Estoque</returns>
    ''' <remarks>Coleção de objetos Estoque</remarks>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProduto As Int32 = 0, Optional ByVal CdTipoKardex As Int32 = 0, Optional ByVal DtMovimento As DateTime = Nothing) As List(Of EstoqueBO)

        'Variáveis ADO e Objetos de DAL
        Dim EstoqueDAL As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL
        Dim drEstoque As Common.DbDataReader = Nothing
        'Coleção de Objetos Estoque para retorno
        Dim EstoqueBO As New List(Of EstoqueBO)

        ' This Friend variant neither opens nor closes the connection. It runs on whatever state
        ' the caller left Me.BDados in, so the caller must open the connection first and close it
        ' afterwards.
        Try
            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Cria datareader com resultado da consulta
            drEstoque = EstoqueDAL._consultar(Me.BDados, CdPessoaUsuaria, CdProduto, CdTipoKardex, DtMovimento)

            'Itera colcetcao do datareader
            While drEstoque.Read()
                'Cria um objeto EstoqueBO e agrega em coleção de retorno
                Dim Estoque As New EstoqueBO(Me.BDados)
                With Estoque
                    If drEstoque.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drEstoque.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = CInt(Nothing)
                    If drEstoque.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(drEstoque.Item("Cd_Produto")) Else .CdProduto = CInt(Nothing)
                    If drEstoque.Item("Cd_TipoKardex") IsNot DBNull.Value Then .CdTipoKardex = CInt(drEstoque.Item("Cd_TipoKardex")) Else .CdTipoKardex = CInt(Nothing)
                    If drEstoque.Item("Dt_Movimento") IsNot DBNull.Value Then .DtMovimento = CDate(drEstoque.Item("Dt_Movimento")) Else .DtMovimento = CDate(Nothing)
                    If drEstoque.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(drEstoque.Item("Ic_Sincronizado")) Else .IcSincronizado = CBool(Nothing)
                    If drEstoque.Item("Qt_Entradas") IsNot DBNull.Value Then .QtEntradas = CDec(drEstoque.Item("Qt_Entradas")) Else .QtEntradas = CDec(Nothing)
                    If drEstoque.Item("Qt_EstoqueFinal") IsNot DBNull.Value Then .QtEstoqueFinal = CDec(drEstoque.Item("Qt_EstoqueFinal")) Else .QtEstoqueFinal = CDec(Nothing)
                    If drEstoque.Item("Qt_EstoqueInicial") IsNot DBNull.Value Then .QtEstoqueInicial = CDec(drEstoque.Item("Qt_EstoqueInicial")) Else .QtEstoqueInicial = CDec(Nothing)
                    If drEstoque.Item("Qt_Saidas") IsNot DBNull.Value Then .QtSaidas = CDec(drEstoque.Item("Qt_Saidas")) Else .QtSaidas = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioEntrada") IsNot DBNull.Value Then .VlCustoMedioEntrada = CDec(drEstoque.Item("Vl_CustoMedioEntrada")) Else .VlCustoMedioEntrada = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioFinal") IsNot DBNull.Value Then .VlCustoMedioFinal = CDec(drEstoque.Item("Vl_CustoMedioFinal")) Else .VlCustoMedioFinal = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioInicial") IsNot DBNull.Value Then .VlCustoMedioInicial = CDec(drEstoque.Item("Vl_CustoMedioInicial")) Else .VlCustoMedioInicial = CDec(Nothing)
                    If drEstoque.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drEstoque.Item("No_CheckSum")) Else .NoCheckSum = CInt(Nothing)

                End With
                EstoqueBO.Add(Estoque)
            End While
        Catch ex As Exception
            Throw ex
        Finally

            'Fecha o DataReader
            If drEstoque IsNot Nothing Then drEstoque.Close()
        End Try
        'Retorna coleção de objetos Estoque
        Return EstoqueBO
    End Function


    ''' <summary>
    ''' Consulta no banco de dados e retorna um objeto Estoque espeficico
    ''' </summary>
    ''' <returns>Um objeto Estoque</returns>
    ''' <remarks></remarks>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef CdTipoKardex As Int32, ByRef DtMovimento As DateTime) As EstoqueBO


        'Valida e identificados de Objeto
        If CdPessoaUsuaria = 0 And CdProduto = 0 And CdTipoKardex = 0 And DtMovimento = Nothing Then
            Throw New Exception("Erro na consulta da Estoque, não foi informado o código para pesquisa")
        End If

        'Variaveis de Objetos Ados e Dal
        Dim EstoqueDal As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL
        Dim drEstoque As Common.DbDataReader
        Dim EstoqueBO As EstoqueBO = Nothing

        ' Like _consultar, this variant leaves connection handling to the caller; only the reader
        ' is closed here.
        Try
            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Cria data reader com o resultado da pesquisa
            drEstoque = EstoqueDal._obter(Me.BDados, CdPessoaUsuaria, CdProduto, CdTipoKardex, DtMovimento)


            'Lê resultados
            If drEstoque.Read() Then
                'Cria instancia de objeto de retorno
                Dim EstoqueRetorno As New EstoqueBO(Me.BDados)
                With EstoqueRetorno
                    If drEstoque.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drEstoque.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = CInt(Nothing)
                    If drEstoque.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(drEstoque.Item("Cd_Produto")) Else .CdProduto = CInt(Nothing)
                    If drEstoque.Item("Cd_TipoKardex") IsNot DBNull.Value Then .CdTipoKardex = CInt(drEstoque.Item("Cd_TipoKardex")) Else .CdTipoKardex = CInt(Nothing)
                    If drEstoque.Item("Dt_Movimento") IsNot DBNull.Value Then .DtMovimento = CDate(drEstoque.Item("Dt_Movimento")) Else .DtMovimento = CDate(Nothing)
                    If drEstoque.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(drEstoque.Item("Ic_Sincronizado")) Else .IcSincronizado = CBool(Nothing)
                    If drEstoque.Item("Qt_Entradas") IsNot DBNull.Value Then .QtEntradas = CDec(drEstoque.Item("Qt_Entradas")) Else .QtEntradas = CDec(Nothing)
                    If drEstoque.Item("Qt_EstoqueFinal") IsNot DBNull.Value Then .QtEstoqueFinal = CDec(drEstoque.Item("Qt_EstoqueFinal")) Else .QtEstoqueFinal = CDec(Nothing)
                    If drEstoque.Item("Qt_EstoqueInicial") IsNot DBNull.Value Then .QtEstoqueInicial = CDec(drEstoque.Item("Qt_EstoqueInicial")) Else .QtEstoqueInicial = CDec(Nothing)
                    If drEstoque.Item("Qt_Saidas") IsNot DBNull.Value Then .QtSaidas = CDec(drEstoque.Item("Qt_Saidas")) Else .QtSaidas = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioEntrada") IsNot DBNull.Value Then .VlCustoMedioEntrada = CDec(drEstoque.Item("Vl_CustoMedioEntrada")) Else .VlCustoMedioEntrada = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioFinal") IsNot DBNull.Value Then .VlCustoMedioFinal = CDec(drEstoque.Item("Vl_CustoMedioFinal")) Else .VlCustoMedioFinal = CDec(Nothing)
                    If drEstoque.Item("Vl_CustoMedioInicial") IsNot DBNull.Value Then .VlCustoMedioInicial = CDec(drEstoque.Item("Vl_CustoMedioInicial")) Else .VlCustoMedioInicial = CDec(Nothing)
                    If drEstoque.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drEstoque.Item("No_CheckSum")) Else .NoCheckSum = CInt(Nothing)

                End With
                EstoqueBO = EstoqueRetorno
            End If
        Catch ex As Exception
            Throw ex
        Finally

            'Fecha o DataReader
            If drEstoque IsNot Nothing Then drEstoque.Close()
        End Try
        'Retorna o objeto Estoque obtido na pesquisa
        Return EstoqueBO
    End Function


    ''' <summary>
    ''' Salva uma coleção de objetos Estoque
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef EstoqueBO As List(Of EstoqueBO))
        ' The permission check runs on its own connection, which is closed before the
        ' TransactionScope is created and reopened inside it. The connection has to be opened
        ' inside the scope to enlist in its transaction, and one left open from before the scope
        ' would not join it. RequiresNew starts a transaction independent of any ambient one the
        ' caller holds, so a caller's rollback does not undo these saves. If any item throws,
        ' Complete is never reached and disposing the scope rolls back every item saved so far. An
        ' empty list commits an empty transaction.
        Try
            'Abre Conexão
            Me.BDados.AbrirConexao()

            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Fecha Conexao
            Me.BDados.FecharConexao()

            'Cria controle transacional
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)

                'Abre Conexão
                Me.BDados.AbrirConexao()

                ' Salva coleção de objetos Estoque
                For Each Estoque In EstoqueBO
                    ' Only items reporting changes are written; unchanged items in the list cost
                    ' no database call.
                    If Estoque.FoiAtualizado() Then
                        ' Each item is rebound to this instance's BancoDeDados before saving,
                        ' because it may have been created or loaded with another one; saving
                        ' through that other connection would fall outside this scope's
                        ' transaction.
                        Estoque.DefinirBDados(Me.BDados)
                        Estoque._salvar()
                    End If

                Next

                ''Marca transação como completa
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha Conexao
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salva um objeto Estoque
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef EstoqueBO As EstoqueBO)

        ' Same sequence as the list overload: check permission, close the connection, then reopen
        ' it inside a RequiresNew scope so the single save runs in its own transaction.
        Try
            'Abre Conexão
            Me.BDados.AbrirConexao()

            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Fecha Conexao
            Me.BDados.FecharConexao()

            'Cria controle transacional
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)


                'Abre Conexão
                Me.BDados.AbrirConexao()

                'Salva objeto Estoque
                EstoqueBO.DefinirBDados(Me.BDados)
                EstoqueBO._salvar()


                ''Marca scope transação como completa
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha Conexao
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Cria um novo objeto Estoque
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Novo() As EstoqueBO
        ' Creating a new object is gated by the "Alterar" permission, not "Incluir". The
        ' connection is closed once the object is returned, but the object keeps a reference to
        ' this BancoDeDados.
        Try
            'Abreconexao
            Me.BDados.AbrirConexao()

            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            'Cria um novo objeto Estoque
            Return New EstoqueBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha conexão
            Me.BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Inclui um objeto Estoque, retorna o Estoque criado
    ''' </summary>
    ''' <returns>Número. Novo código de Estoque</returns>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef Estoque As EstoqueBO) As Int32
        ' Unlike Salvar and Excluir, the insert runs on the plain connection without its own
        ' TransactionScope. The return value is whatever _incluir produces.
        Try
            'Abre Conexão
            Me.BDados.AbrirConexao()

            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            'Identifica banco de dados para o objeto Estoque
            Estoque.DefinirBDados(Me.BDados)

            'Inclui objeto Estoque, retorna códigos e retorna objeto Estoque
            Return Estoque._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha conexão
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Altera um objeto Estoque
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef Estoque As EstoqueBO)
        ' Runs without its own TransactionScope. The object is rebound to this BancoDeDados before
        ' the update.
        Try
            'Abre Conexão
            Me.BDados.AbrirConexao()

            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            'Identifica banco de dados para o objeto Estoque
            Estoque.DefinirBDados(Me.BDados)
            'Altera objeto Estoque
            Estoque._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha Conexão
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma coleção objetos Estoque no banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef EstoqueBO As List(Of EstoqueBO), Optional ByVal IcSincronizando As Boolean = False)
        ' All items are deleted in one RequiresNew transaction: either every item is removed or,
        ' on the first exception, none are. The connection is closed after the permission check
        ' and reopened inside the scope so that it enlists. IcSincronizando is accepted but not
        ' read here.
        Try
            'Abre Conexão
            Me.BDados.AbrirConexao()

            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Fecha Conexao
            Me.BDados.FecharConexao()

            'Cria controle transacional
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                'Abre Conexão
                Me.BDados.AbrirConexao()

                'Exclui objetos Estoque
                For Each Estoque In EstoqueBO
                    ' Unlike Salvar, there is no FoiAtualizado filter; every item in the list is
                    ' deleted.
                    Estoque.DefinirBDados(Me.BDados)
                    Estoque._excluir()
                Next

                ''Marca transaçãoo scope como completa
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha Conexão
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um objeto Estoque no banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef EstoqueBO As EstoqueBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Same sequence as the list overload, for one item in its own RequiresNew transaction.
        Try
            'Abre Conexão
            Me.BDados.AbrirConexao()

            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Fecha Conexao
            Me.BDados.FecharConexao()

            'Cria controle transacional
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                'Abre Conexão
                Me.BDados.AbrirConexao()

                'Exclui objeto Estoque
                EstoqueBO.DefinirBDados(Me.BDados)
                EstoqueBO._excluir()

                ''Marca transaçãoo scope como completa
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha Conexão
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' A known method name always yields True. The user is loaded through Me.BDados before the
    ''' decision, which is why callers open the connection before checking.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        'Inicia variável de retorno
        Dim AcessoPermitido As Boolean = False

        'Obitnen permissoes de acesso
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        'Verifica Acesso
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Imprimir"
                AcessoPermitido = True
            ' An unrecognised name throws instead of returning False, so a misspelled method
            ' string fails loudly at the call.
            Case Else
                'Caso o método não seja encontrado na lista laça a exceção abaixo
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select


        'Retornar se acessopermitido = true
        Return AcessoPermitido
    End Function

    ''' <summary>
    ''' Consulta no banco de dados para gerar o registro 88STES (Estoque no Final do mes selecionados)
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">codigo da pessoa que usa o sistema</param>
    ''' <param name="DtEstoque">Data do Estoque</param>
    ''' <returns>retorna uma coleção de objetos Estoque</returns>
    Public Function Registro88STES(ByVal CdPessoaUsuaria As Int32, DtEstoque As DateTime) As List(Of EstoqueBO)

        'Variáveis ADO e Objetos de DAL
        Dim EstoqueDAL As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL
        Dim drEstoque As Common.DbDataReader = Nothing
        'Coleção de Objetos Estoque para retorno
        Dim EstoqueBO As New List(Of EstoqueBO)

        ' The result depends only on the user and DtEstoque; how that date selects the stock rows
        ' is decided by the DAL.
        Try
            'Abre conexão
            Me.BDados.AbrirConexao()
            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Cria datareader com resultado da consulta
            drEstoque = EstoqueDAL._registro88STES(Me.BDados, CdPessoaUsuaria, DtEstoque)

            'Itera colcetcao do datareader
            While drEstoque.Read()
                'Cria um objeto EstoqueBO e agrega em coleção de retorno
                Dim Estoque As New EstoqueBO(Me.BDados)
                ' Only product, initial quantity and initial ICMS ST value are filled; every other
                ' property keeps the EstoqueBO default.
                With Estoque
                    If drEstoque.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(drEstoque.Item("Cd_Produto")) Else .CdProduto = CInt(Nothing)
                    If drEstoque.Item("Qt_EstoqueInicial") IsNot DBNull.Value Then .QtEstoqueInicial = CDec(drEstoque.Item("Qt_EstoqueInicial")) Else .QtEstoqueInicial = CDec(Nothing)
                    If drEstoque.Item("Vl_IcmsStInicial") IsNot DBNull.Value Then .VlIcmsStInicial = CDec(drEstoque.Item("Vl_IcmsStInicial")) Else .VlIcmsStInicial = CDec(Nothing)
                End With
                EstoqueBO.Add(Estoque)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão
            Me.BDados.FecharConexao()
            'Fecha o DataReader
            If drEstoque IsNot Nothing Then drEstoque.Close()
        End Try
        Return EstoqueBO
    End Function

    ''' <summary>
    ''' Consulta no banco de dados para gerar o registro 88EAN (inventario)
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">codigo da pessoa que usa o sistema</param>
    ''' <param name="DtInicial">Data do Estoque Inicial</param>
    ''' <param name="DtFinal">Data do estoque final</param>
    ''' <returns>retorna uma coleção de objetos Estoque</returns>
    Public Function Registro88EAN(ByVal CdPessoaUsuaria As Int32, DtInicial As DateTime, DtFinal As DateTime) As List(Of EstoqueBO)

        'Variáveis ADO e Objetos de DAL
        Dim EstoqueDAL As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL
        Dim drEstoque As Common.DbDataReader = Nothing
        'Coleção de Objetos Estoque para retorno
        Dim EstoqueBO As New List(Of EstoqueBO)

        Try
            'Abre conexão
            Me.BDados.AbrirConexao()
            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Cria datareader com resultado da consulta
            drEstoque = EstoqueDAL._registro88EAN(Me.BDados, CdPessoaUsuaria, DtInicial, DtFinal)

            'Itera colcetcao do datareader
            While drEstoque.Read()
                'Cria um objeto EstoqueBO e agrega em coleção de retorno
                Dim Estoque As New EstoqueBO(Me.BDados)
                With Estoque
                    If drEstoque.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(drEstoque.Item("Cd_Produto")) Else .CdProduto = CInt(Nothing)
                    ' NULL text columns become String.Empty rather than Nothing, so report code
                    ' can use them without null checks.
                    If drEstoque.Item("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CStr(drEstoque.Item("Nm_Produto")) Else .NmProduto = String.Empty
                    If drEstoque.Item("Cd_Unidade") IsNot DBNull.Value Then .CdUnidade = CStr(drEstoque.Item("Cd_Unidade")) Else .CdUnidade = String.Empty
                    If drEstoque.Item("Cd_CodBarras") IsNot DBNull.Value Then .CdCodBarras = CStr(drEstoque.Item("Cd_CodBarras")) Else .CdCodBarras = String.Empty

                End With
                EstoqueBO.Add(Estoque)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão
            Me.BDados.FecharConexao()
            'Fecha o DataReader
            If drEstoque IsNot Nothing Then drEstoque.Close()
        End Try
        Return EstoqueBO
    End Function


    ''' <summary>
    ''' Consulta no banco de dados para gerar o registro 1300
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">codigo da pessoa que usa o sistema</param>
    ''' <param name="DtInicial">Data do Estoque Inicial</param>
    ''' <param name="DtFinal">Data do estoque final</param>
    ''' <returns>retorna uma coleção de objetos Estoque</returns>
    Public Function RegisIcmsStdoEstoque(ByVal CdPessoaUsuaria As Int32, DtInicial As DateTime, DtFinal As DateTime) As List(Of EstoqueBO)

        'Variáveis ADO e Objetos de DAL
        Dim EstoqueDAL As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL
        Dim drEstoque As Common.DbDataReader = Nothing
        'Coleção de Objetos Estoque para retorno
        Dim EstoqueBO As New List(Of EstoqueBO)

        Try
            'Abre conexão
            Me.BDados.AbrirConexao()
            'Verifica Permissão de Acesso
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Cria datareader com resultado da consulta
            drEstoque = EstoqueDAL._regisIcmsStdoEstoque(Me.BDados, CdPessoaUsuaria, DtInicial, DtFinal)

            'Itera colcetcao do datareader
            While drEstoque.Read()

                'Cria um objeto EstoqueBO e agrega em coleção de retorno
                Dim Estoque As New EstoqueBO(Me.BDados)
                ' Only code, name and unit are filled; quantities and values keep the EstoqueBO
                ' defaults.
                With Estoque
                    'COD_ITEM
                    If drEstoque.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(drEstoque.Item("Cd_Produto")) Else .CdProduto = CInt(Nothing)
                    'DESCR_ITEM
                    If drEstoque.Item("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CStr(drEstoque.Item("Nm_Produto")) Else .NmProduto = String.Empty
                    'UNID
                    If drEstoque.Item("Cd_Unidade") IsNot DBNull.Value Then .CdUnidade = CStr(drEstoque.Item("Cd_Unidade")) Else .CdUnidade = String.Empty

                End With
                EstoqueBO.Add(Estoque)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão
            Me.BDados.FecharConexao()
            'Fecha o DataReader
            If drEstoque IsNot Nothing Then drEstoque.Close()
        End Try
        Return EstoqueBO
    End Function

    ''' <summary>
    ''' Opens and closes the connection around _contultarEstoquePorProduto, which expects it to be
    ''' open already.
    ''' </summary>
    Public Function ContultarEstoquePorProduto(CdPessoaUsuaria As Int32, CdProduto As Int32) As Decimal
        Try
            Me.BDados.AbrirConexao()

            Return Me._contultarEstoquePorProduto(CdPessoaUsuaria, CdProduto)
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha conexão
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' The connection is not opened here; callers outside this class must open Me.BDados first or
    ''' use ContultarEstoquePorProduto.
    ''' </summary>
    Public Function _contultarEstoquePorProduto(CdPessoaUsuaria As Int32, CdProduto As Int32) As Decimal

        'Variáveis ADO e Objetos de DAL
        Dim EstoqueDAL As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL

        Return EstoqueDAL._contultarEstoquePorProduto(Me.BDados, CdPessoaUsuaria, CdProduto)

    End Function

#End Region


    Public Event AndamentoEstoque(ByVal DsAndamento As String)



End Class
