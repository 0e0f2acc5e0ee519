Public Class TipoRecebimentoECFBP

#Region " Construtores "

    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Crie uma instância de TipoRecebimentoECFBP
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoRecebimentoECFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Crie uma instância de TipoRecebimentoECFBP
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Acesso : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Acesso, "")
            Case Comum.Enumerador.ModuloSistema.Folha : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Folha, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Comercial : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial, "")
            Case Comum.Enumerador.ModuloSistema.Varejo : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Varejo, "")
            Case Comum.Enumerador.ModuloSistema.NFe : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.NFCe : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCe, "")
            Case Comum.Enumerador.ModuloSistema.CTe : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.MDFe : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.Agroneg : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Agroneg, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Crie uma instância de TipoRecebimentoECFBP
    ''' </summary>
    ''' <param name="BDados">Defina uma instância de BancoDeDados para TipoRecebimentoECFBP</param>
    ''' <param name="UsuarioVO">Defina uma instância de UsuarioVO para TipoRecebimentoECFBP</param>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Obtém uma instancia de BancoDeDados
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Obtém uma instância de UsuarioVO
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region " Métodos de Negócio "

#Region " Sobre o Método Consultar "

    'Os parâmetros opcionais devem ser listados no final da lista de parâmetros que determinariam o bojo de um método.
    'Um parâmetro é opcional quando tem um valor padrão. Para encontrar um método, todos os parâmetros obrigatórios
    'devem ser fornecidos. Se um valor não for definido explicitamente para um parâmetro opcional, o padrão será usado
    'como placeholder na invocação do método.

    'Os parâmetros devem ser listados sempre nesta ordem: os obrigatórios, os opocionais sem valor padrão e os opcionais com valor padrão.

#End Region

    ''' <summary>
    ''' Se conecta à estrutura de dados para fazer uma consulta de todos os(s) registro(s) da tabela correspondente.
    ''' </summary>
    ''' <param name="CdTipoRecebimentoECF">Código da TipoRecebimentoECF.</param>
    ''' <exception cref="ErroGenericoException">Ocorre quando o usuário não tem permissão para consultar.</exception>
    ''' <exception cref="System.Exception">Erro na consulta da TipoRecebimentoECF.</exception>
    ''' <returns>Um conjunto de TipoRecebimentoECFBO, caso não encontre retorna um conjunto vazio.</returns>
    Public Function Consultar( _
                               Optional ByVal CdTipoRecebimentoECF As Integer = 0 _
                              ) As List(Of TipoRecebimentoECFBO)

        Dim DAL As ITipoRecebimentoECFDAL = FabricaDeDados.FabricarTipoRecebimentoECFDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim Lista As New List(Of TipoRecebimentoECFBO)

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = DAL._consultar(BDados, CdTipoRecebimentoECF)

            Do While Dr.Read = True
                Dim tipoRecebimentoECFBO As New TipoRecebimentoECFBO(BDados)
                With tipoRecebimentoECFBO

                    If Dr("Cd_TipoRecebimentoECF") IsNot DBNull.Value Then
                        .CdTipoRecebimentoECF = Dr("Cd_TipoRecebimentoECF")
                    Else
                        .CdTipoRecebimentoECF = Nothing
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Dr("Nm_TipoRecebimentoECF") IsNot DBNull.Value Then
                        .NmTipoRecebimentoECF = Dr("Nm_TipoRecebimentoECF")
                    Else
                        .NmTipoRecebimentoECF = String.Empty
                    End If
                    If Dr("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = Dr("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                Lista.Add(tipoRecebimentoECFBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return Lista
    End Function

    ''' <summary>
    ''' Se conecta à estrutura de dados do BancoDeDados para fazer uma consulta do(s) registro(s) da tabela correspondente.
    ''' </summary>
    ''' <param name="CdTipoRecebimentoECF">Código da TipoRecebimentoECF.</param>
    ''' <exception cref="ErroGenericoException">Ocorre quando o usuário não tem permissão para consultar.</exception>
    ''' <exception cref="System.Exception">Erro na consulta da TipoRecebimentoECF... .</exception>
    ''' <returns>Um conjunto de TipoRecebimentoECFBO.</returns>
    Public Function Obter(ByRef CdTipoRecebimentoECF As Integer) As TipoRecebimentoECFBO

        If CdTipoRecebimentoECF = Nothing Then
            Throw New System.Exception("Erro na consulta da TipoRecebimentoECF, não foi informado o código para pesquisa")
        End If

        Dim DAL As ITipoRecebimentoECFDAL = FabricaDeDados.FabricarTipoRecebimentoECFDAL
        Dim Dr As Common.DbDataReader
        Dim TipoRecebimentoECFBO As TipoRecebimentoECFBO = Nothing

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = DAL._obter(BDados, CdTipoRecebimentoECF)

            If Dr.Read = True Then
                TipoRecebimentoECFBO = New TipoRecebimentoECFBO(BDados)
                With TipoRecebimentoECFBO
                    If Dr("Cd_TipoRecebimentoECF") IsNot DBNull.Value Then
                        .CdTipoRecebimentoECF = Dr("Cd_TipoRecebimentoECF")
                    Else
                        .CdTipoRecebimentoECF = Nothing
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Dr("Nm_TipoRecebimentoECF") IsNot DBNull.Value Then
                        .NmTipoRecebimentoECF = Dr("Nm_TipoRecebimentoECF")
                    Else
                        .NmTipoRecebimentoECF = String.Empty
                    End If
                    If Dr("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = Dr("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return TipoRecebimentoECFBO
    End Function

#Region " Métodos Sobrecarregados "

    ''' <summary>
    ''' Se conecta a estrutura de dados para fazer uma consulta de todos os(s) registro(s) da tabela correspondente.
    ''' </summary>
    ''' <param name="CdTipoRecebimentoECF">Código da TipoRecebimentoECF.</param>
    ''' <exception cref="ErroGenericoException">Ocorre quando o usuário não tem permissão para consultar.</exception>
    ''' <exception cref="System.Exception">Erro na consulta da TipoRecebimentoECF.</exception>
    ''' <returns>Um conjunto de TipoRecebimentoECFBO, caso não encontre retorna um conjunto vazio.</returns>
    ''' <remarks>Este método serve apenas para uso interno do projeto, poupando logs de acesso à Dados.</remarks>
    Friend Function _consultar( _
                               Optional ByVal CdTipoRecebimentoECF As Integer = 0 _
                              ) As List(Of TipoRecebimentoECFBO)

        Dim DAL As ITipoRecebimentoECFDAL = FabricaDeDados.FabricarTipoRecebimentoECFDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim Lista As New List(Of TipoRecebimentoECFBO)

        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = DAL._consultar(BDados, CdTipoRecebimentoECF)

            Do While Dr.Read = True
                Dim tipoRecebimentoECFBO As New TipoRecebimentoECFBO(BDados)
                With tipoRecebimentoECFBO

                    If Dr("Cd_TipoRecebimentoECF") IsNot DBNull.Value Then
                        .CdTipoRecebimentoECF = Dr("Cd_TipoRecebimentoECF")
                    Else
                        .CdTipoRecebimentoECF = Nothing
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Dr("Nm_TipoRecebimentoECF") IsNot DBNull.Value Then
                        .NmTipoRecebimentoECF = Dr("Nm_TipoRecebimentoECF")
                    Else
                        .NmTipoRecebimentoECF = String.Empty
                    End If
                    If Dr("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = Dr("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                Lista.Add(tipoRecebimentoECFBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return Lista
    End Function

    ''' <summary>
    ''' Se conecta à estrutura de dados do BancoDeDados para fazer uma consulta do(s) registro(s) da tabela correspondente.
    ''' </summary>
    ''' <param name="CdTipoRecebimentoECF">Código da TipoRecebimentoECF.</param>
    ''' <exception cref="ErroGenericoException">Ocorre quando o usuário não tem permissão para consultar.</exception>
    ''' <exception cref="System.Exception">Erro na consulta da TipoRecebimentoECF... .</exception>
    ''' <returns>Um conjunto de TipoRecebimentoECFBO.</returns>
    ''' <remarks>Este método serve apenas para uso interno do projeto, poupando logs de acesso à Dados.</remarks>
    Friend Function _obter(ByRef CdTipoRecebimentoECF As Integer) As TipoRecebimentoECFBO

        If CdTipoRecebimentoECF = Nothing Then
            Throw New System.Exception("Erro na consulta da TipoRecebimentoECF, não foi informado o código para pesquisa")
        End If

        Dim DAL As ITipoRecebimentoECFDAL = FabricaDeDados.FabricarTipoRecebimentoECFDAL
        Dim Dr As Common.DbDataReader
        Dim TipoRecebimentoECFBO As TipoRecebimentoECFBO = Nothing

        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = DAL._obter(BDados, CdTipoRecebimentoECF)

            If Dr.Read = True Then
                TipoRecebimentoECFBO = New TipoRecebimentoECFBO(BDados)
                With TipoRecebimentoECFBO
                    If Dr("Cd_TipoRecebimentoECF") IsNot DBNull.Value Then
                        .CdTipoRecebimentoECF = Dr("Cd_TipoRecebimentoECF")
                    Else
                        .CdTipoRecebimentoECF = Nothing
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Dr("Nm_TipoRecebimentoECF") IsNot DBNull.Value Then
                        .NmTipoRecebimentoECF = Dr("Nm_TipoRecebimentoECF")
                    Else
                        .NmTipoRecebimentoECF = String.Empty
                    End If
                    If Dr("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = Dr("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return TipoRecebimentoECFBO
    End Function

#End Region

    ''' <summary>
    ''' Se conecta à estrutura de dados para salvar alterações em um conjunto de objetos da tabela correspondente.
    ''' </summary>
    ''' <param name="TipoRecebimentoECFBO">Instância de TipoRecebimentoECFBO.</param>
    ''' <exception>Ocorre quando o usuário não tem permissão para alterar.</exception>
    ''' <remarks>É atualizado apenas o(s) registro(s) alterado(s), inalterado(s) é ignorado e excluido(s) pode ser reativado(s).</remarks>
    Public Sub Salvar(ByRef TipoRecebimentoECFBO As List(Of TipoRecebimentoECFBO))

        Dim obj As TipoRecebimentoECFBO

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each obj In TipoRecebimentoECFBO
                    If obj.FoiAtualizado = True Then
                        obj.DefinirBDados(BDados)
                        obj._salvar()
                    End If
                Next

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Se conecta à estrutura de dados para salvar alterações em um conjunto de objetos da tabela correspondente.
    ''' </summary>
    ''' <param name="TipoRecebimentoECFBO">Instância de TipoRecebimentoECFBO.</param>
    ''' <exception>Ocorre quando o usuário não tem permissão para alterar.</exception>
    ''' <remarks>É atualizado apenas o(s) registro(s) alterado(s), inalterado(s) é ignorado e excluido(s) pode ser reativado(s).</remarks>
    Public Sub Salvar(ByRef TipoRecebimentoECFBO As TipoRecebimentoECFBO)

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                TipoRecebimentoECFBO.DefinirBDados(BDados)
                TipoRecebimentoECFBO._salvar()

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#Region " Sobre o Método novo "

    'Precisa verificar se o User tem permissão para o insert no Banco.
    'Cria uma instância de TipoRecebimentoECFBO

#End Region

    ''' <summary>
    ''' Cria uma instância de TipoRecebimentoECFBO
    ''' </summary>
    ''' <returns></returns>
    Public Function Novo() As TipoRecebimentoECFBO

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New TipoRecebimentoECFBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#Region " Sobre o Método incluir "

    'Os parametros devem ser listados sempre nesta ordem: Passa uma instância de TipoRecebimentoECFBO para o .Net gravar no banco.

#End Region
    ''' <summary>
    ''' Inclui um novo registro associado ao objeto instanciado de TipoRecebimentoECFBO.
    ''' </summary>
    ''' <param name="TipoRecebimentoECF"></param>
    ''' <returns></returns>
    Public Function Incluir(ByRef TipoRecebimentoECF As TipoRecebimentoECFBO) As Integer

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TipoRecebimentoECF.DefinirBDados(BDados)

            Return TipoRecebimentoECF._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Altera o(s) registro(s) associado(s) ao objeto instanciado de TipoRecebimentoECFBO.
    ''' </summary>
    ''' <param name="TipoRecebimentoECF">Instância de TipoRecebimentoECFBO.</param>
    ''' <exception cref="ErroGenericoException">Ocorre quando o usuário não tem permissão para alterar.</exception>
    Public Sub Alterar(ByRef TipoRecebimentoECF As TipoRecebimentoECFBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TipoRecebimentoECF.DefinirBDados(BDados)
            TipoRecebimentoECF._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    'Chama o método excluir do DAL que cuida de fazer as instruções SQL
    '''<summary>
    '''Exclui um conjunto de objetos da estrutura de dados.
    '''</summary>
    '''<param name="TipoRecebimentoECFBO">Conjunto de instâncias de TipoRecebimentoECFBO.</param>
    '''<exception cref="ErroGenericoException">O usuário não possui permissão para excluir.</exception>
    Public Sub Excluir(ByRef TipoRecebimentoECFBO As List(Of TipoRecebimentoECFBO), Optional ByVal IcSincronizando As Boolean = False)
        Dim obj As TipoRecebimentoECFBO
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each obj In TipoRecebimentoECFBO
                    obj.DefinirBDados(BDados)
                    obj._excluir()
                Next

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    'Chama o método excluir do DAL que cuida de fazer a instrução SQL

    '''<summary>
    '''Exclui um objeto da estrutura de dados.
    '''</summary>
    '''<param name="TipoRecebimentoECFBO">Uma instância de TipoRecebimentoECFBO.</param>
    '''<exception cref="ErroGenericoException">O usuário não possui permissão para excluir.</exception>
    ''' 
    Public Sub Excluir(ByRef TipoRecebimentoECFBO As TipoRecebimentoECFBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                TipoRecebimentoECFBO.DefinirBDados(BDados)
                TipoRecebimentoECFBO._excluir()

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    '''<summary>
    '''Verifica se o usuário tem permissão via telas do BriviLio para consultar.
    '''</summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim Acessar As Boolean = False

        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar" : Acessar = True
            Case "Incluir" : Acessar = True
            Case "Alterar" : Acessar = True
            Case "Excluir" : Acessar = True
            Case "Impremir" : Acessar = True
            Case Else : Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return Acessar

    End Function

#End Region

#Region " Eventos "

    '''<summary>
    ''' Determina qual evento deve ser manipulado no momento em que ele acontecer para exibir o progresso.
    ''' </summary>
    ''' <param name="DsAndamento"></param>
    Public Event AndamentoTipoRecebimentoECF(ByVal DsAndamento As String)

#End Region

End Class
