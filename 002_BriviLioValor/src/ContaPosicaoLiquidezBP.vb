Imports BriviLio.Valor.Comum


''' -----------------------------------------------------------------------------
''' <summary>
''' Interação com BO de ContaPosicaoLiquidez esta classe tem toda a parte de negocio
'''  - Criado automaticamente 
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class ContaPosicaoLiquidezBP


#Region "[PROPRIEDADES]"
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "[EVENTOS]"

    Public Event AndamentoContaPosicaoLiquidez(ByVal DsAndamento As String)

#End Region

#Region "[CONSTRUTORES]"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Construtor do Objeto de Negocio
    ''' </summary>
    ''' <remarks>
    ''' Lança erro pois precisa ter o nome do Modulo do Sistema
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContaPosicaoLiquidezBP sem informar o módulo do Sistema")
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constrói a classe de Negocio setando o modulo que ira consumir
    ''' </summary>
    ''' <param name="NoModuloSistema">Módulo que ira consumir o componente</param>
    ''' <remarks>
    ''' Este construtor instancia o Componente de acesso a dados já com o modulo de consumo
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Controlador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Controlador, "")
            Case Comum.Enumerador.ModuloSistema.Standard
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Standard, "")
            Case Comum.Enumerador.ModuloSistema.Escola
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Escola, "")
            Case Comum.Enumerador.ModuloSistema.Relatorio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Relatorio, "")
            Case Comum.Enumerador.ModuloSistema.IntegracaoBancaria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.IntegracaoBancaria, "")
            Case Comum.Enumerador.ModuloSistema.ValorNotas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorNotas, "")
            Case Comum.Enumerador.ModuloSistema.ValorTv
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorTv, "")
            Case Comum.Enumerador.ModuloSistema.ValorTvClient
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorTvClient, "")
            Case Comum.Enumerador.ModuloSistema.Condominio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Condominio, "")
            Case Comum.Enumerador.ModuloSistema.CorretorSeguros
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CorretorSeguros, "")
            Case Comum.Enumerador.ModuloSistema.OFX
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFX, "")
        End Select
        _usuarioVO = UsuarioVO

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constrói a classe de negocio recebendo um componente de acesso a dados já pronto
    ''' </summary>
    ''' <param name="BDados">Instancia de um Component de acesso a dados</param>
    ''' <remarks>
    ''' Este construtor é utilizado para "Localizar" as classes BP e fazer um CallBack ao objeto
    ''' de negocios
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "[Consultar]"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Consulta a classe de negocios e Retorna um Collections de ContaPosicaoLiquidez
    ''' </summary>
    ''' <param name="CdContaPosicaoLiquidez">Critério de pesquisa, a busca não é feita se 
    ''' este parametro é passado com zero</param>
    ''' <param name="CdPessoaUsuaria">Critério de pesquisa, a busca não é feita se 
    ''' este parametro é passado com zero</param>
    ''' <returns>Collections de ContaPosicaoLiquidez</returns>
    ''' <remarks>
    ''' Esta função é usada para consultar uma ContaPosicaoLiquidez com critérios
    ''' 	</remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Consultar(Optional ByVal CdContaPosicaoLiquidez As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ContaPosicaoLiquidezBO)

        Dim objDAL As IContaPosicaoLiquidezDAL = FabricaDeDados.FabricarContaPosicaoLiquidezDAL()
        Dim drContaPosicaoLiquidez As System.Data.Common.DbDataReader = Nothing
        Dim lstContaPosicaoLiquidezBO As New List(Of ContaPosicaoLiquidezBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drContaPosicaoLiquidez = objDAL._consultar(BDados, CdContaPosicaoLiquidez, CdPessoaUsuaria)

            While drContaPosicaoLiquidez.Read
                Dim objContaPosicaoLiquidez As New ContaPosicaoLiquidezBO(BDados)
                With objContaPosicaoLiquidez
                    If drContaPosicaoLiquidez("Cd_ContaPosicaoLiquidez") Is System.DBNull.Value Then
                        .CdContaPosicaoLiquidez = Nothing
                    Else
                        .CdContaPosicaoLiquidez = CType(drContaPosicaoLiquidez("Cd_ContaPosicaoLiquidez"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel1") Is System.DBNull.Value Then
                        .CdNivel1 = Nothing
                    Else
                        .CdNivel1 = CType(drContaPosicaoLiquidez("Cd_Nivel1"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel2") Is System.DBNull.Value Then
                        .CdNivel2 = Nothing
                    Else
                        .CdNivel2 = CType(drContaPosicaoLiquidez("Cd_Nivel2"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel3") Is System.DBNull.Value Then
                        .CdNivel3 = Nothing
                    Else
                        .CdNivel3 = CType(drContaPosicaoLiquidez("Cd_Nivel3"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = Nothing
                    Else
                        .CdPessoaUsuaria = CType(drContaPosicaoLiquidez("Cd_PessoaUsuaria"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = Nothing
                    Else
                        .IcSincronizado = CType(drContaPosicaoLiquidez("Ic_Sincronizado"), Boolean)
                    End If
                    If drContaPosicaoLiquidez("Nm_ContaPosicaoLiquidez") Is System.DBNull.Value Then
                        .NmContaPosicaoLiquidez = String.Empty
                    Else
                        .NmContaPosicaoLiquidez = CType(drContaPosicaoLiquidez("Nm_ContaPosicaoLiquidez"), String)
                    End If
                    If drContaPosicaoLiquidez("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = Nothing
                    Else
                        .NoCheckSum = CType(drContaPosicaoLiquidez("No_CheckSum"), Integer)
                    End If
                End With

                lstContaPosicaoLiquidezBO.Add(objContaPosicaoLiquidez)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' ======================================================
            ' Relaciona todos os objetos criados aqui 
            ' libera estes objetos independentemente se deu erro 
            ' fechando o DataReader ai ira fechar a conexão com o Banco
            ' ======================================================
            BDados.FecharConexao()
            If drContaPosicaoLiquidez IsNot Nothing Then
                drContaPosicaoLiquidez.Close()
            End If
            ' ======================================================
        End Try

        Return lstContaPosicaoLiquidezBO
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <project>BriviLio.Standard</project>
    ''' <class>ContaPosicaoLiquidezBP</class>
    ''' <name>Obter</name>
    ''' <access>Public</access>
    ''' <function>Retorna uma instância de ContaPosicaoLiquidez</function>
    ''' <param name="CdContaPosicaoLiquidez">Codigo da ContaPosicaoLiquidez</param>
    ''' <param name="CdPessoaUsuaria">Codigo do Usuario</param>
    ''' <returns>Retorna uma variavel tipo ContaPosicaoLiquidezBO</returns>
    ''' <remarks>
    ''' Método de Retorno
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Obter(ByRef CdContaPosicaoLiquidez As Integer,
                          ByRef CdPessoaUsuaria As Integer) As ContaPosicaoLiquidezBO


        If CdContaPosicaoLiquidez = Nothing And CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da ContaPosicaoLiquidez, não foi informado o código para pesquisa")

        Dim objDAL As IContaPosicaoLiquidezDAL = FabricaDeDados.FabricarContaPosicaoLiquidezDAL()
        Dim drContaPosicaoLiquidez As System.Data.Common.DbDataReader
        Dim objContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drContaPosicaoLiquidez = objDAL._obter(BDados, CdContaPosicaoLiquidez, CdPessoaUsuaria)

            If drContaPosicaoLiquidez.Read Then

                objContaPosicaoLiquidezBO = New ContaPosicaoLiquidezBO(BDados)
                With objContaPosicaoLiquidezBO
                    If drContaPosicaoLiquidez("Cd_ContaPosicaoLiquidez") Is System.DBNull.Value Then
                        .CdContaPosicaoLiquidez = Nothing
                    Else
                        .CdContaPosicaoLiquidez = CType(drContaPosicaoLiquidez("Cd_ContaPosicaoLiquidez"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel1") Is System.DBNull.Value Then
                        .CdNivel1 = Nothing
                    Else
                        .CdNivel1 = CType(drContaPosicaoLiquidez("Cd_Nivel1"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel2") Is System.DBNull.Value Then
                        .CdNivel2 = Nothing
                    Else
                        .CdNivel2 = CType(drContaPosicaoLiquidez("Cd_Nivel2"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel3") Is System.DBNull.Value Then
                        .CdNivel3 = Nothing
                    Else
                        .CdNivel3 = CType(drContaPosicaoLiquidez("Cd_Nivel3"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = Nothing
                    Else
                        .CdPessoaUsuaria = CType(drContaPosicaoLiquidez("Cd_PessoaUsuaria"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = Nothing
                    Else
                        .IcSincronizado = CType(drContaPosicaoLiquidez("Ic_Sincronizado"), Boolean)
                    End If
                    If drContaPosicaoLiquidez("Nm_ContaPosicaoLiquidez") Is System.DBNull.Value Then
                        .NmContaPosicaoLiquidez = String.Empty
                    Else
                        .NmContaPosicaoLiquidez = CType(drContaPosicaoLiquidez("Nm_ContaPosicaoLiquidez"), String)
                    End If
                    If drContaPosicaoLiquidez("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = Nothing
                    Else
                        .NoCheckSum = CType(drContaPosicaoLiquidez("No_CheckSum"), Integer)
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()
            If drContaPosicaoLiquidez IsNot Nothing Then
                drContaPosicaoLiquidez.Close()
            End If

        End Try

        Return objContaPosicaoLiquidezBO

    End Function

#End Region

#Region "[Consultar SEM BDADOS]"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Consulta a classe de negocios e Retorna um Collections de ContaPosicaoLiquidez
    ''' </summary>
    ''' <param name="CdContaPosicaoLiquidez">Critério de pesquisa, a busca não é feita se 
    ''' este parametro é passado com zero</param>
    ''' <param name="CdPessoaUsuaria">Critério de pesquisa, a busca não é feita se 
    ''' este parametro é passado com zero</param>
    ''' <returns>Collections de ContaPosicaoLiquidez</returns>
    ''' <remarks>
    ''' Esta função é usada para consultar uma ContaPosicaoLiquidez com critérios
    ''' 	</remarks>
    ''' -----------------------------------------------------------------------------
    Friend Function _consultar(Optional ByVal CdContaPosicaoLiquidez As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ContaPosicaoLiquidezBO)

        Dim objDAL As IContaPosicaoLiquidezDAL = FabricaDeDados.FabricarContaPosicaoLiquidezDAL()
        Dim drContaPosicaoLiquidez As System.Data.Common.DbDataReader = Nothing
        Dim lstContaPosicaoLiquidezBO As New List(Of ContaPosicaoLiquidezBO)
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")


            drContaPosicaoLiquidez = objDAL._consultar(BDados, CdContaPosicaoLiquidez, CdPessoaUsuaria)

            While drContaPosicaoLiquidez.Read

                Dim objContaPosicaoLiquidez As New ContaPosicaoLiquidezBO(BDados)
                With objContaPosicaoLiquidez
                    If drContaPosicaoLiquidez("Cd_ContaPosicaoLiquidez") Is System.DBNull.Value Then
                        .CdContaPosicaoLiquidez = Nothing
                    Else
                        .CdContaPosicaoLiquidez = CType(drContaPosicaoLiquidez("Cd_ContaPosicaoLiquidez"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel1") Is System.DBNull.Value Then
                        .CdNivel1 = Nothing
                    Else
                        .CdNivel1 = CType(drContaPosicaoLiquidez("Cd_Nivel1"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel2") Is System.DBNull.Value Then
                        .CdNivel2 = Nothing
                    Else
                        .CdNivel2 = CType(drContaPosicaoLiquidez("Cd_Nivel2"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel3") Is System.DBNull.Value Then
                        .CdNivel3 = Nothing
                    Else
                        .CdNivel3 = CType(drContaPosicaoLiquidez("Cd_Nivel3"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = Nothing
                    Else
                        .CdPessoaUsuaria = CType(drContaPosicaoLiquidez("Cd_PessoaUsuaria"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = Nothing
                    Else
                        .IcSincronizado = CType(drContaPosicaoLiquidez("Ic_Sincronizado"), Boolean)
                    End If
                    If drContaPosicaoLiquidez("Nm_ContaPosicaoLiquidez") Is System.DBNull.Value Then
                        .NmContaPosicaoLiquidez = String.Empty
                    Else
                        .NmContaPosicaoLiquidez = CType(drContaPosicaoLiquidez("Nm_ContaPosicaoLiquidez"), String)
                    End If
                    If drContaPosicaoLiquidez("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = Nothing
                    Else
                        .NoCheckSum = CType(drContaPosicaoLiquidez("No_CheckSum"), Integer)
                    End If
                End With

                lstContaPosicaoLiquidezBO.Add(objContaPosicaoLiquidez)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' ======================================================
            ' Não fecha a conexão, o chamador é que ira fechar!
            ' Ajuste feito para Correção da importação ao sincronizar
            ' ======================================================

            If drContaPosicaoLiquidez IsNot Nothing Then
                drContaPosicaoLiquidez.Close()
            End If
            ' ======================================================
        End Try

        Return lstContaPosicaoLiquidezBO
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <project>BriviLio.Standard</project>
    ''' <class>ContaPosicaoLiquidezBP</class>
    ''' <name>_Obter</name>
    ''' <access>Friend</access>
    ''' <function>S Retorna uma instância de ContaPosicaoLiquidez
    ''' Respeita a segurança (permissão de acesso ao método
    ''' </function>
    ''' <param name="CdContaPosicaoLiquidez">Codigo da ContaPosicaoLiquidez</param>
    ''' <returns>Retorna uma variavel tipo ContaPosicaoLiquidezBO</returns>
    ''' <param name="CdPessoaUsuaria">Codigo do Usuario</param>
    ''' <remarks>
    ''' Método de Retorno
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Function _obter(ByRef CdContaPosicaoLiquidez As Integer,
                           ByRef CdPessoaUsuaria As Integer) As ContaPosicaoLiquidezBO

        If CdContaPosicaoLiquidez = Nothing And CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da ContaPosicaoLiquidez, não foi informado o código para pesquisa")

        Dim objDAL As IContaPosicaoLiquidezDAL = FabricaDeDados.FabricarContaPosicaoLiquidezDAL()
        Dim drContaPosicaoLiquidez As System.Data.Common.DbDataReader = Nothing
        Dim objContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drContaPosicaoLiquidez = objDAL._obter(BDados, CdContaPosicaoLiquidez, CdPessoaUsuaria)

            If drContaPosicaoLiquidez.Read Then

                objContaPosicaoLiquidezBO = New ContaPosicaoLiquidezBO(BDados)
                With objContaPosicaoLiquidezBO
                    If drContaPosicaoLiquidez("Cd_ContaPosicaoLiquidez") Is System.DBNull.Value Then
                        .CdContaPosicaoLiquidez = Nothing
                    Else
                        .CdContaPosicaoLiquidez = CType(drContaPosicaoLiquidez("Cd_ContaPosicaoLiquidez"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel1") Is System.DBNull.Value Then
                        .CdNivel1 = Nothing
                    Else
                        .CdNivel1 = CType(drContaPosicaoLiquidez("Cd_Nivel1"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel2") Is System.DBNull.Value Then
                        .CdNivel2 = Nothing
                    Else
                        .CdNivel2 = CType(drContaPosicaoLiquidez("Cd_Nivel2"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_Nivel3") Is System.DBNull.Value Then
                        .CdNivel3 = Nothing
                    Else
                        .CdNivel3 = CType(drContaPosicaoLiquidez("Cd_Nivel3"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = Nothing
                    Else
                        .CdPessoaUsuaria = CType(drContaPosicaoLiquidez("Cd_PessoaUsuaria"), Integer)
                    End If
                    If drContaPosicaoLiquidez("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = Nothing
                    Else
                        .IcSincronizado = CType(drContaPosicaoLiquidez("Ic_Sincronizado"), Boolean)
                    End If
                    If drContaPosicaoLiquidez("Nm_ContaPosicaoLiquidez") Is System.DBNull.Value Then
                        .NmContaPosicaoLiquidez = String.Empty
                    Else
                        .NmContaPosicaoLiquidez = CType(drContaPosicaoLiquidez("Nm_ContaPosicaoLiquidez"), String)
                    End If
                    If drContaPosicaoLiquidez("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = Nothing
                    Else
                        .NoCheckSum = CType(drContaPosicaoLiquidez("No_CheckSum"), Integer)
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex

        Finally

            ' ======================================================
            ' Não fecha a conexão, o chamador é que ira fechar!
            ' Ajuste feito para Correção da importação ao sincronizar
            ' ======================================================
            If drContaPosicaoLiquidez IsNot Nothing Then
                drContaPosicaoLiquidez.Close()
            End If
            ' ======================================================

        End Try

        Return objContaPosicaoLiquidezBO

    End Function

#End Region

#Region "[Salvar]"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Salva o ContaPosicaoLiquidezBO
    ''' </summary>
    ''' <param name="ContaPosicaoLiquidezBO">Collection de ContaPosicaoLiquidezBO</param>
    ''' <remarks>
    ''' Este metodo salva todos os ContaPosicaoLiquidez pela simples razão de que fica mais
    ''' facil nas camadas de cima já que o Objeto collection esta com os objetos e só mandar
    ''' salvar o collection e não tem que ficar passando por todos os objetos
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Salvar(ByRef ContaPosicaoLiquidezBO As List(Of ContaPosicaoLiquidezBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()
            '================================================================================
            ' Usando transaction aqui para o salvar, assim ficaram todos salvos ou nenhum 
            '================================================================================
            Using control As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each objBO As ContaPosicaoLiquidezBO In ContaPosicaoLiquidezBO
                    If objBO.FoiAtualizado Then
                        objBO.DefinirBDados(BDados)
                        objBO._salvar()
                    End If
                Next
                control.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <project>BriviLio.Standard</project>
    ''' <class>ContaPosicaoLiquidezBP</class>
    ''' <name>Salvar</name>
    ''' <param name="ContaPosicaoLiquidezBO">Instância da ContaPosicaoLiquidez</param>
    ''' <access>Public</access>
    ''' <function>Salva o ContaPosicaoLiquidezBO</function>
    ''' <remarks>
    ''' Salva o ContaPosicaoLiquidezBO
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Salvar(ByRef ContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            '================================================================================
            ' Usando transaction aqui para o salvar, assim ficaram todos salvos ou nenhum 
            '================================================================================
            Using control As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ContaPosicaoLiquidezBO.DefinirBDados(BDados)
                ContaPosicaoLiquidezBO._salvar()
                control.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "[Incluir]"

    ''' -----------------------------------------------------------------------------
    ''' <project>BriviLio.Standard</project>
    ''' <class>ContaPosicaoLiquidezBP</class>
    ''' <name>Novo</name>
    ''' <access>Public</access>
    ''' <function>Retorna uma nova instância de ContaPosicaoLiquidez</function>
    ''' <remarks>
    ''' Método de Inclusão
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Novo() As ContaPosicaoLiquidezBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New ContaPosicaoLiquidezBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <project>BriviLio.Standard</project>
    ''' <class>ContaPosicaoLiquidezBP</class>
    ''' <name>Incluir</name>
    ''' <access>Public</access>
    ''' <function>Inclui uma ContaPosicaoLiquidez na base de dados</function>
    ''' <param name="ContaPosicaoLiquidez">Instância da ContaPosicaoLiquidez</param>
    ''' <remarks>
    ''' Método de Inclusão
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Incluir(ByRef ContaPosicaoLiquidez As ContaPosicaoLiquidezBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            ContaPosicaoLiquidez.DefinirBDados(BDados)
            Return ContaPosicaoLiquidez._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "[Alterar]"

    ''' -----------------------------------------------------------------------------
    ''' <project>BriviLio.Standard</project>
    ''' <class>ContaPosicaoLiquidezBP</class>
    ''' <name>Alterar</name>
    ''' <access>Public</access>
    ''' <function>Altera uma ContaPosicaoLiquidez na base de dados</function>
    ''' <param name="ContaPosicaoLiquidez">Instância da ContaPosicaoLiquidez</param>
    ''' <remarks>
    ''' Método de Alteração
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Alterar(ByRef ContaPosicaoLiquidez As ContaPosicaoLiquidezBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ContaPosicaoLiquidez.DefinirBDados(BDados)
            ContaPosicaoLiquidez._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "[Excluir]"
    ''' -----------------------------------------------------------------------------
    ''' <project>BriviLio.Standard</project>
    ''' <class>ContaPosicaoLiquidezBP</class>
    ''' <name>Excluir</name>
    ''' <access>Public</access>
    ''' <function>
    ''' Excluirn uma colletion de ContaPosicaoLiquidez via BO 
    ''' </function>
    ''' <param name="ContaPosicaoLiquidezBO">Collection de ContaPosicaoLiquidez</param>
    ''' <remarks>
    ''' Este metodo exclui uma collection de ContaPosicaoLiquidez a partir da BO
    ''' A principio esta chegando apenas um objeto mas é lista para o caso de ser necessário
    ''' uma exclusão em loop, ai só executa a base e não a cada chamada desta BP 
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Excluir(ByRef ContaPosicaoLiquidezBO As List(Of ContaPosicaoLiquidezBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            '================================================================================
            ' Usando transaction aqui para o salvar, assim ficaram todos salvos ou nenhum 
            '================================================================================
            Using control As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each objContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO In ContaPosicaoLiquidezBO
                    objContaPosicaoLiquidezBO.DefinirBDados(BDados)
                    objContaPosicaoLiquidezBO._excluir()
                Next
                control.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <project>BriviLio.Standard</project>
    ''' <class>ContaPosicaoLiquidezBP</class>
    ''' <name>Excluir</name>
    ''' <access>Public</access>
    ''' <function>Exclui uma ContaPosicaoLiquidez na base de dados</function>
    ''' <param name="ContaPosicaoLiquidezBO">Instância da ContaPosicaoLiquidez</param>
    ''' <remarks>
    ''' Método de Exclusão
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Excluir(ByRef ContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            '================================================================================
            ' Usando transaction aqui para o salvar, assim ficaram todos salvos ou nenhum 
            '================================================================================
            Using control As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ContaPosicaoLiquidezBO.DefinirBDados(BDados)
                ContaPosicaoLiquidezBO._excluir()
                control.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "[ACESSO PERMITIDO]"
    ''' -----------------------------------------------------------------------------
    ''' <project>BriviLio.Controlador</project>
    ''' <class>ContaPosicaoLiquidezBP</class>
    ''' <name>_acessoPermitido</name>
    ''' <access>Private</access>
    ''' <function>
    ''' Verifica se uma função esta permitida para o usuario
    ''' </function>
    ''' <param name="dsMetodo">Descrição do metodo que esta sendo testado</param>
    ''' <returns>Retorna True se o usuario pode executar o método</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim AcessoPermitido As Boolean = False
        Dim objUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)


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
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))

        End Select

        Return AcessoPermitido

    End Function

#End Region

End Class
