Option Strict Off
Imports System.Transactions
Imports BriviLio.Valor.Controlador


Public Class ChaveLiberacaoBP

#Region "Variaveis Locais"
    Private _BDados As BancoDeDados
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#End Region

#Region "Construtores"
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ChaveLiberacaoBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ESCOLA
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ESCOLA)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.BALANCA
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.BALANCA)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SEFAZ
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SEFAZ)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CHAVE_LIBERACAO
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CHAVE_LIBERACAO)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FINANCEIRO
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FINANCEIRO)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.BANCOS
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.BANCOS)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FISCAL
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FISCAL)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTROLLER
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTROLLER)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SUPRIMENTO
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SUPRIMENTO)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.MONITOR
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.MONITOR)
        End Select

        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Construtor interno"
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Delegate e Evento acompanha Andamento"
    Public Delegate Sub AndamentoChaveLiberacaoEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoChaveLiberacao As AndamentoChaveLiberacaoEventHandler


#End Region

#Region "Métodos Public"
    ''' <summary>
    ''' Consulta de Chaves Liberacao
    ''' </summary>
    ''' <param name="DtLiberacao">Data de liberação para validade</param>
    ''' <returns>Coleção de Chaves Liberacao</returns>
    Public Function Consultar(Optional ByVal DtLiberacao As Date = Nothing,
                              Optional ByVal NoSerie As String = "") As List(Of ChaveLiberacaoBO)
        Dim IChaveLiberacaoDAL As IChaveLiberacaoDAL = FabricaDeDados.FabricarChaveLiberacaoDAL
        Dim drChaveLiberacao As Data.Common.DbDataReader = Nothing
        Dim ChaveLiberacaoBOCol As New List(Of ChaveLiberacaoBO)

        Try
            BDados.AbrirConexao()

            ' Verifica se usuário tem acesso a esse método
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Se chegou até aqui, chama o método na camada de persistencia
            drChaveLiberacao = IChaveLiberacaoDAL._consultar(BDados, DtLiberacao, NoSerie)

            ' Le os dados retornados 
            While drChaveLiberacao.Read()
                Dim ChaveLiberacaoBO As New ChaveLiberacaoBO(BDados)

                With ChaveLiberacaoBO

                    If Not drChaveLiberacao("Ds_ChaveLiberacao") Is DBNull.Value Then
                        .DsChaveLiberacao = drChaveLiberacao("Ds_ChaveLiberacao")
                    Else
                        .DsChaveLiberacao = String.Empty
                    End If

                    If Not drChaveLiberacao("Dt_Liberacao") Is DBNull.Value Then
                        .DtLiberacao = drChaveLiberacao("Dt_Liberacao")
                    Else
                        .DtLiberacao = Nothing
                    End If

                    If Not drChaveLiberacao("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drChaveLiberacao("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not drChaveLiberacao("No_Serie") Is DBNull.Value Then
                        .NoSerie = drChaveLiberacao("No_Serie")
                    Else
                        .NoSerie = String.Empty
                    End If

                    If Not drChaveLiberacao("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drChaveLiberacao("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ChaveLiberacaoBOCol.Add(ChaveLiberacaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drChaveLiberacao Is Nothing Then
                drChaveLiberacao.Close()
            End If
        End Try

        Return ChaveLiberacaoBOCol
    End Function

    ''' <summary>
    ''' A consulta de uma Chave Liberacao com todos os seus atributos
    ''' </summary>
    ''' <param name="DtLiberacao">Data de liberação para validade</param>
    ''' <param name="NoSerie">Numero de serie do computador</param>
    ''' <returns>Retorna um objeto ChaveLiberacaoBO com todos os seus valores</returns>
    Public Function Obter(ByRef DtLiberacao As Date, ByRef NoSerie As String) As ChaveLiberacaoBO

        ' Testa se passou ChaveLiberacao
        If DtLiberacao = CDate(Nothing) And NoSerie = String.Empty Then
            Throw New Exception("Erro na consulta da ChaveLiberacao, não foi informado o código para pesquisa")
        End If

        ' Declara as variavaes
        Dim IChaveLiberacaoDAL As IChaveLiberacaoDAL = FabricaDeDados.FabricarChaveLiberacaoDAL
        Dim drChaveLiberacao As Data.Common.DbDataReader
        Dim ChaveLiberacaoBO As ChaveLiberacaoBO = Nothing

        Try

            ' Abre a conexão
            BDados.AbrirConexao()

            ' Testa se o usuário tem acesso a esse método
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drChaveLiberacao = IChaveLiberacaoDAL._obter(BDados, NoSerie)

            ' Testa o retorno
            If drChaveLiberacao.Read Then
                ChaveLiberacaoBO = New ChaveLiberacaoBO(BDados)
                With ChaveLiberacaoBO
                    If Not drChaveLiberacao("Ds_ChaveLiberacao") Is DBNull.Value Then
                        .DsChaveLiberacao = CStr(drChaveLiberacao("Ds_ChaveLiberacao"))
                    Else
                        .DsChaveLiberacao = String.Empty
                    End If

                    If Not drChaveLiberacao("Dt_Liberacao") Is DBNull.Value Then
                        .DtLiberacao = CDate(drChaveLiberacao("Dt_Liberacao"))
                    Else
                        .DtLiberacao = Nothing
                    End If

                    If Not drChaveLiberacao("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drChaveLiberacao("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If Not drChaveLiberacao("No_Serie") Is DBNull.Value Then
                        .NoSerie = (drChaveLiberacao("No_Serie"))
                    Else
                        .NoSerie = String.Empty
                    End If

                    If Not drChaveLiberacao("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drChaveLiberacao("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drChaveLiberacao Is Nothing Then drChaveLiberacao.Close()
        End Try

        Return ChaveLiberacaoBO
    End Function

    ''' <summary>
    ''' Consulta de Chaves Liberacao usando a conexão já aberta
    ''' </summary>
    ''' <param name="DtLiberacao">Data de liberação para validade</param>
    ''' <returns>Coleção de Chaves Liberacao</returns>
    Friend Function _consultar(Optional ByVal DtLiberacao As Date = Nothing,
                               Optional ByVal NoSerie As String = "") As List(Of ChaveLiberacaoBO)
        Dim IChaveLiberacaoDAL As IChaveLiberacaoDAL = FabricaDeDados.FabricarChaveLiberacaoDAL
        Dim drChaveLiberacao As Data.Common.DbDataReader = Nothing
        Dim ChaveLiberacaoBOCol As New List(Of ChaveLiberacaoBO)

        Try
            ' Verifica se usuário tem acesso a esse método
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Se chegou até aqui, chama o método na camada de persistencia
            drChaveLiberacao = IChaveLiberacaoDAL._consultar(BDados, DtLiberacao, NoSerie)

            ' Le os dados retornados 
            While drChaveLiberacao.Read()
                Dim ChaveLiberacaoBO As New ChaveLiberacaoBO(BDados)

                With ChaveLiberacaoBO

                    If Not drChaveLiberacao("Ds_ChaveLiberacao") Is DBNull.Value Then
                        .DsChaveLiberacao = drChaveLiberacao("Ds_ChaveLiberacao")
                    Else
                        .DsChaveLiberacao = String.Empty
                    End If

                    If Not drChaveLiberacao("Dt_Liberacao") Is DBNull.Value Then
                        .DtLiberacao = drChaveLiberacao("Dt_Liberacao")
                    Else
                        .DtLiberacao = Nothing
                    End If

                    If Not drChaveLiberacao("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drChaveLiberacao("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not drChaveLiberacao("No_Serie") Is DBNull.Value Then
                        .NoSerie = drChaveLiberacao("No_Serie")
                    Else
                        .NoSerie = String.Empty
                    End If

                    If Not drChaveLiberacao("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drChaveLiberacao("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ChaveLiberacaoBOCol.Add(ChaveLiberacaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not drChaveLiberacao Is Nothing Then
                drChaveLiberacao.Close()
            End If
        End Try

        Return ChaveLiberacaoBOCol
    End Function

    ''' <summary>
    ''' A consulta de uma Chave Liberacao pelo numero de serie usando a conexão já aberta
    ''' </summary>
    ''' <param name="NoSerie">Numero de serie do computador</param>
    ''' <returns>Retorna um objeto ChaveLiberacaoBO com todos os seus valores</returns>
    Friend Function _obter(ByRef NoSerie As String) As ChaveLiberacaoBO

        ' Testa se passou ChaveLiberacao
        If NoSerie = String.Empty Then
            Throw New Exception("Erro na consulta da ChaveLiberacao, não foi informado o código para pesquisa")
        End If

        ' Declara as variavaes
        Dim IChaveLiberacaoDAL As IChaveLiberacaoDAL = FabricaDeDados.FabricarChaveLiberacaoDAL
        Dim drChaveLiberacao As Data.Common.DbDataReader
        Dim ChaveLiberacaoBO As ChaveLiberacaoBO = Nothing

        Try

            ' Testa se o usuário tem acesso a esse método
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drChaveLiberacao = IChaveLiberacaoDAL._obter(BDados, NoSerie)

            ' Testa o retorno
            If drChaveLiberacao.Read Then
                ChaveLiberacaoBO = New ChaveLiberacaoBO(BDados)
                With ChaveLiberacaoBO
                    If Not drChaveLiberacao("Ds_ChaveLiberacao") Is DBNull.Value Then
                        .DsChaveLiberacao = CStr(drChaveLiberacao("Ds_ChaveLiberacao"))
                    Else
                        .DsChaveLiberacao = String.Empty
                    End If

                    If Not drChaveLiberacao("Dt_Liberacao") Is DBNull.Value Then
                        .DtLiberacao = CDate(drChaveLiberacao("Dt_Liberacao"))
                    Else
                        .DtLiberacao = Nothing
                    End If

                    If Not drChaveLiberacao("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drChaveLiberacao("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If Not drChaveLiberacao("No_Serie") Is DBNull.Value Then
                        .NoSerie = CStr(drChaveLiberacao("No_Serie"))
                    Else
                        .NoSerie = String.Empty
                    End If

                    If Not drChaveLiberacao("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drChaveLiberacao("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not drChaveLiberacao Is Nothing Then drChaveLiberacao.Close()
        End Try

        Return ChaveLiberacaoBO
    End Function

    ''' <summary>
    ''' Salvamento em lote dos objetos de ChaveLiberacao
    ''' </summary>
    ''' <param name="ChaveLiberacaoBO">lista de ChaveLiberacao que terão os seus atributos salvos</param>
    Public Sub Salvar(ByRef ChaveLiberacaoBO As List(Of ChaveLiberacaoBO))

        Try
            BDados.AbrirConexao()

            ' Verifica se usuário tem acesso a esse método
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' FECHANDO CONEXÃO ABERTA PELA VERIFICAÇÃO DE SEGURANÇA
            BDados.FecharConexao()

            ' Cria um escopo de transação, todo o trabalho feito dentro desse
            ' escopo será tratado como transação. O escopo será completado no final
            ' com o método Complete. Se uma exception acontecer antes de completar
            ' o método Dispose do escopo irá efetuar o Rollback na transação
            Using tx As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                ' cria a conexão (tem que ser dentro do escopo da transação)
                BDados.AbrirConexao()

                ' Chamada do método salvar dos objetos
                For Each tChaveLiberacao As ChaveLiberacaoBO In ChaveLiberacaoBO
                    If tChaveLiberacao.FoiAtualizado Then tChaveLiberacao.DefinirBDados(BDados) : tChaveLiberacao._salvar()
                Next

                ' Se tudo funcionou completa o escopo
                tx.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            ' fecha a conexão
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Salvamento do objeto de ChaveLiberacao
    ''' </summary>
    ''' <param name="ChaveLiberacaoBO">ChaveLiberacao que terão os seus atributos salvos</param>
    Public Sub Salvar(ByRef ChaveLiberacaoBO As ChaveLiberacaoBO)

        Try
            BDados.AbrirConexao()

            ' Verifica se usuário tem acesso a esse método
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' FECHANDO CONEXÃO ABERTA PELA VERIFICAÇÃO DE SEGURANÇA
            BDados.FecharConexao()

            ' Cria um escopo de transação, todo o trabalho feito dentro desse
            ' escopo será tratado como transação. O escopo será completado no final
            ' com o método Complete. Se uma exception acontecer antes de completar
            ' o método Dispose do escopo irá efetuar o Rollback na transação
            Using tx As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                ' cria a conexão (tem que ser dentro do escopo da transação)
                BDados.AbrirConexao()

                ' Chamada do método salvar dos objetos
                ChaveLiberacaoBO.DefinirBDados(BDados)
                ChaveLiberacaoBO._salvar()

                ' Se tudo funcionou completa o escopo
                tx.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally

            ' fecha a conexão
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Cria uma nova inserção de Chave Liberacao
    ''' </summary>
    ''' <returns>A Chave Liberacao criada</returns>
    ''' <remarks>Pode ser criado uma nova Chave Liberacao, atribuir valores aos campos do objeto 
    ''' e chamar o método ChaveLiberacaoBO.Salvar para salvar a Chave Liberacao na base de dados.</remarks>
    Public Function Novo() As ChaveLiberacaoBO
        Try

            BDados.AbrirConexao()
            '' verifica se usuário tem acesso a esse método
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ChaveLiberacaoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inclusão do objeto de ChaveLiberacao
    ''' </summary>
    ''' <param name="ChaveLiberacao">ChaveLiberacao que terão os seus atributos salvos</param>
    Public Function Incluir(ByRef ChaveLiberacao As ChaveLiberacaoBO) As Integer
        Try
            BDados.AbrirConexao()
            '' verifica se usuário tem acesso a esse método
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ChaveLiberacao.DefinirBDados(BDados)
            Return ChaveLiberacao._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Alterações do objeto de ChaveLiberacao
    ''' </summary>
    ''' <param name="ChaveLiberacao">ChaveLiberacao que terão os seus atributos salvos</param>
    Public Sub Alterar(ByRef ChaveLiberacao As ChaveLiberacaoBO)
        Try

            BDados.AbrirConexao()
            '' verifica se usuário tem acesso a esse método
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ChaveLiberacao.DefinirBDados(BDados)
            ChaveLiberacao._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclusão em lote de uma coleção de objetos de ChaveLiberacao
    ''' </summary>
    ''' <param name="ChaveLiberacaoBO">Coleção de objetos que serão excluídos</param>
    Public Sub Excluir(ByRef ChaveLiberacaoBO As List(Of ChaveLiberacaoBO),
                       Optional ByVal IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            ' Verifica se usuário tem acesso a esse método
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' FECHANDO CONEXÃO ABERTA PELA VERIFICAÇÃO DE SEGURANÇA
            BDados.FecharConexao()

            ' Cria um escopo de transação, todo o trabalho feito dentro desse
            ' escopo será tratado como transação. O escopo será completado no final
            ' com o método Complete. Se uma exception acontecer antes de completar
            ' o método Dispose do escopo irá efetuar o Rollback na transação
            Using tx As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                ' cria a conexão (tem que ser dentro do escopo da transação)
                BDados.AbrirConexao()

                ' Chamada do método excluir dos objetos
                For Each tChaveLiberacao As ChaveLiberacaoBO In ChaveLiberacaoBO
                    tChaveLiberacao.DefinirBDados(BDados)
                    tChaveLiberacao._excluir()
                Next

                ' Se tudo funcionou completa o escopo
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Exclusão do objeto de ChaveLiberacao
    ''' </summary>
    ''' <param name="ChaveLiberacaoBO">ChaveLiberacao que terão os seus atributos salvos</param>
    Public Sub Excluir(ByRef ChaveLiberacaoBO As ChaveLiberacaoBO,
                       Optional ByVal IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            ' Verifica se usuário tem acesso a esse método
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' FECHANDO CONEXÃO ABERTA PELA VERIFICAÇÃO DE SEGURANÇA
            BDados.FecharConexao()

            ' Cria um escopo de transação, todo o trabalho feito dentro desse
            ' escopo será tratado como transação. O escopo será completado no final
            ' com o método Complete. Se uma exception acontecer antes de completar
            ' o método Dispose do escopo irá efetuar o Rollback na transação
            Using tx As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                ' cria a conexão (tem que ser dentro do escopo da transação)
                BDados.AbrirConexao()

                ' Chamada do método excluir dos objetos
                ChaveLiberacaoBO.DefinirBDados(BDados)
                ChaveLiberacaoBO._excluir()

                ' Se tudo funcionou completa o escopo
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region

#Region "Métodos Private"
    ''' <summary>
    ''' teste se o usuário tem acesso á esse método e 
    ''' o tipo de acesso Consulta, Inclusão, Alteração, Exclusão
    ''' </summary>
    ''' <param name="dsMetodo">Consulta,Incluir,Alterar,Excluir</param>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False

        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Impremir"
                _acessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return _acessoPermitido
    End Function
#End Region

End Class
