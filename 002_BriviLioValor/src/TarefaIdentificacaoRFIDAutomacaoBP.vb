' Business-process layer for RFID identification task records: it turns database rows into
' TarefaIdentificacaoRFIDAutomacaoBO objects and hands those objects back to their own methods to
' be saved, inserted, changed or deleted. Each public method opens the shared BancoDeDados
' connection, runs the _acessoPermitido check, does its work and closes the connection in a
' Finally block. The _consultar and _obter variants skip opening and closing, so they can run
' inside a connection the caller already holds. Batch saves and deletes close the connection after
' the check and reopen it inside a new TransactionScope, so that the whole batch commits or rolls
' back as one unit.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class TarefaIdentificacaoRFIDAutomacaoBP

#Region "Construtores"

    ''' <summary>
    ''' # [Bloqueado] - criar instância de BP, para que a mesma tenha acesso a conexão com BD do módulo informado previamente
    ''' </summary>
    Public Sub New()
        ' The parameterless constructor always throws, so every instance is bound to a module's
        ' database or to an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TarefaIdentificacaoRFIDAutomacaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' # criar uma nova instância de BP, para que a mesma tenha acesso a conexão com BD do módulo Informado
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Each listed module gets its own BancoDeDados for that module; a value not listed here
        ' leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Is = Enumerador.ModuloSistema.Loja : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Loja)
            Case Is = Enumerador.ModuloSistema.Abastecimento : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Abastecimento)
            Case Is = Enumerador.ModuloSistema.Retaguarda : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Retaguarda)
            Case Is = Enumerador.ModuloSistema.Troca : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Troca)
            Case Is = Enumerador.ModuloSistema.Relatorio : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Relatorio)
            Case Is = Enumerador.ModuloSistema.BaseGenerica : _BDados = New BancoDeDados(Enumerador.ModuloSistema.BaseGenerica)
            Case Is = Enumerador.ModuloSistema.DFe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.DFe)
            Case Is = Enumerador.ModuloSistema.Financeiro : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro)
            Case Is = Enumerador.ModuloSistema.Contabil : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil)
            Case Is = Enumerador.ModuloSistema.Arrendamento : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Arrendamento)
        End Select

        ' The user is kept so that _acessoPermitido can look up the profile on every call.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    '''  # criar uma nova instância de BP, para que a mesma tenha acesso a conexão com BD do módulo Informado
    '''  # NÃO utiliza Transação
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        ' Shares the caller's BancoDeDados instance rather than creating a new one, so this object
        ' works on the same connection the caller opens and closes.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Set only by the constructors; every query, permission lookup and BO created here is given
    ''' this same instance.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' User context passed to Contexto._obterUsuario by _acessoPermitido.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos"
    ''' <summary>
    ''' Handler signature for progress notices, which carry a single descriptive string.
    ''' </summary>
    Public Delegate Sub AndamentoTarefaIdentificacaoRFIDAutomacaoEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoTarefaIdentificacaoRFIDAutomacao As AndamentoTarefaIdentificacaoRFIDAutomacaoEventHandler
#End Region

#Region "Métodos Públicos" 'Seção obrigatória em todas as classes BO

    ''' <summary>
    ''' # Retorna um List(Of TarefaIdentificacaoRFIDAutomacaoBO) a partir de todos os TarefaIdentificacaoRFIDAutomacaoBO que fizerem match com os parametros informados, se nenhum parâmetro for informado, todos os registros serão retornados.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAutomacaoBomba As Int32 = 0,
                                        Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                        Optional ByVal DsIdentificadorCartao As String = "",
                                        Optional ByVal IcConcluido As Int32 = -1,
                                        Optional ByVal NoTarefa As Int32 = 0,
                                        Optional ByVal NoTarefaIdentificacaoRFIDAutomacao As Int64 = 0) As List(Of TarefaIdentificacaoRFIDAutomacaoBO)

        ' The DAL comes from the factory and returns an open DbDataReader; this method maps the
        ' rows and closes the reader.
        Dim oMyDal As ITarefaIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarTarefaIdentificacaoRFIDAutomacaoDAL()
        Dim odrTarefaIdentificacaoRFIDAutomacao As Common.DbDataReader = Nothing
        Dim oListaTarefaIdentificacaoRFIDAutomacaoBO As New List(Of TarefaIdentificacaoRFIDAutomacaoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido also
            ' queries through BDados.
            Me.BDados.AbrirConexao()

            'Verifica se o Método pode ser acessado
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The filters go to the DAL unchanged; the defaults (0, empty string, -1 for
            ' IcConcluido) are the values the summary treats as no filter.
            odrTarefaIdentificacaoRFIDAutomacao = oMyDal._consultar(Me.BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao, IcConcluido, NoTarefa, NoTarefaIdentificacaoRFIDAutomacao)

            ' Each row becomes a new BO that shares this BDados, so the objects returned can later
            ' be saved through the same connection object.
            While odrTarefaIdentificacaoRFIDAutomacao.Read()
                Dim oTarefaIdentificacaoRFIDAutomacaoBO As New TarefaIdentificacaoRFIDAutomacaoBO(Me.BDados)

                'popula oTarefaIdentificacaoRFIDAutomacaoBO com valores do DataReader
                With oTarefaIdentificacaoRFIDAutomacaoBO
                    ' Each column is checked against DBNull before assignment; a NULL key or
                    ' number becomes 0, so a row with NULL Cd_AutomacaoBomba cannot be told apart
                    ' from one holding 0.
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba") Is System.DBNull.Value Then
                        .CdAutomacaoBomba = odrTarefaIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba")
                    Else
                        .CdAutomacaoBomba = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = odrTarefaIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    ' A NULL card identifier becomes String.Empty, never Nothing, so callers can
                    ' compare it without a null check.
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao") Is System.DBNull.Value Then
                        .DsIdentificadorCartao = odrTarefaIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao")
                    Else
                        .DsIdentificadorCartao = String.Empty
                    End If
                    ' The column is filtered above as an Int32 (default -1), but a NULL here is
                    ' stored as False.
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Ic_Concluido") Is System.DBNull.Value Then
                        .IcConcluido = odrTarefaIdentificacaoRFIDAutomacao("Ic_Concluido")
                    Else
                        .IcConcluido = False
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_Tarefa") Is System.DBNull.Value Then
                        .NoTarefa = odrTarefaIdentificacaoRFIDAutomacao("No_Tarefa")
                    Else
                        .NoTarefa = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_TarefaIdentificacaoRFIDAutomacao") Is System.DBNull.Value Then
                        .NoTarefaIdentificacaoRFIDAutomacao = odrTarefaIdentificacaoRFIDAutomacao("No_TarefaIdentificacaoRFIDAutomacao")
                    Else
                        .NoTarefaIdentificacaoRFIDAutomacao = 0
                    End If
                    ' No_CheckSum is read back into the BO but is not one of the filter
                    ' parameters.
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = odrTarefaIdentificacaoRFIDAutomacao("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' When the reader has no rows the list stays empty; Nothing is never returned.
                oListaTarefaIdentificacaoRFIDAutomacaoBO.Add(oTarefaIdentificacaoRFIDAutomacaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection is closed and the reader released
            ' even when the permission check throws.
            Me.BDados.FecharConexao()
            If Not odrTarefaIdentificacaoRFIDAutomacao Is Nothing Then
                odrTarefaIdentificacaoRFIDAutomacao.Close()
            End If
        End Try

        ' The list is returned only after the Finally block has run, so the caller receives
        ' objects whose connection is already closed.
        Return oListaTarefaIdentificacaoRFIDAutomacaoBO
    End Function

    ''' <summary>
    ''' # Retorna uma instância de TarefaIdentificacaoRFIDAutomacaoBO referente ao TarefaIdentificacaoRFIDAutomacao informado por Parâmetro
    ''' </summary>
    Public Function Obter(ByRef CdAutomacaoBomba As Int32,
                                   ByRef CdPessoaUsuaria As Int32,
                                   ByRef NoTarefaIdentificacaoRFIDAutomacao As Int64) As TarefaIdentificacaoRFIDAutomacaoBO


        ' The And operators require all three keys to be zero for this to throw; for example (5,
        ' 0, 0) passes and goes to the DAL with two zero keys.
        If CdAutomacaoBomba = 0 And
           CdPessoaUsuaria = 0 And
           NoTarefaIdentificacaoRFIDAutomacao = 0 Then Throw New System.Exception("Erro na consulta da TarefaIdentificacaoRFIDAutomacao, não foi informado o código para pesquisa")

        Dim oMyDal As ITarefaIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarTarefaIdentificacaoRFIDAutomacaoDAL()
        Dim odrTarefaIdentificacaoRFIDAutomacao As Common.DbDataReader
        Dim oTarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            'Verifica se o Método pode ser acessado
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Same permission name as Consultar, so reading a single record needs no separate
            ' right.
            odrTarefaIdentificacaoRFIDAutomacao = oMyDal._obter(Me.BDados, CdAutomacaoBomba, CdPessoaUsuaria, NoTarefaIdentificacaoRFIDAutomacao)

            ' Only the first row is read; if the DAL returns none, the result stays Nothing.
            If odrTarefaIdentificacaoRFIDAutomacao.Read() Then

                oTarefaIdentificacaoRFIDAutomacaoBO = New TarefaIdentificacaoRFIDAutomacaoBO(Me.BDados)

                'popula oTarefaIdentificacaoRFIDAutomacaoBO com valores do DataReader
                With oTarefaIdentificacaoRFIDAutomacaoBO
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba") Is System.DBNull.Value Then
                        .CdAutomacaoBomba = odrTarefaIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba")
                    Else
                        .CdAutomacaoBomba = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = odrTarefaIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao") Is System.DBNull.Value Then
                        .DsIdentificadorCartao = odrTarefaIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao")
                    Else
                        .DsIdentificadorCartao = String.Empty
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Ic_Concluido") Is System.DBNull.Value Then
                        .IcConcluido = odrTarefaIdentificacaoRFIDAutomacao("Ic_Concluido")
                    Else
                        .IcConcluido = False
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_Tarefa") Is System.DBNull.Value Then
                        .NoTarefa = odrTarefaIdentificacaoRFIDAutomacao("No_Tarefa")
                    Else
                        .NoTarefa = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_TarefaIdentificacaoRFIDAutomacao") Is System.DBNull.Value Then
                        .NoTarefaIdentificacaoRFIDAutomacao = odrTarefaIdentificacaoRFIDAutomacao("No_TarefaIdentificacaoRFIDAutomacao")
                    Else
                        .NoTarefaIdentificacaoRFIDAutomacao = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = odrTarefaIdentificacaoRFIDAutomacao("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not odrTarefaIdentificacaoRFIDAutomacao Is Nothing Then
                odrTarefaIdentificacaoRFIDAutomacao.Close()
            End If
        End Try

        ' Nothing means no matching record; callers must check before using the result.
        Return oTarefaIdentificacaoRFIDAutomacaoBO
    End Function

    ''' <summary>
    ''' # faz o mesmo que Consultar, porém não abre e fecha a conexão com o banco de dados
    ''' </summary>	
    Friend Function _consultar(Optional ByVal CdAutomacaoBomba As Int32 = 0,
                                        Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                        Optional ByVal DsIdentificadorCartao As String = "",
                                        Optional ByVal IcConcluido As Int32 = -1,
                                        Optional ByVal NoTarefa As Int32 = 0,
                                        Optional ByVal NoTarefaIdentificacaoRFIDAutomacao As Int64 = 0) As List(Of TarefaIdentificacaoRFIDAutomacaoBO)

        ' Uses the DAL and mapping of Consultar without opening or closing BDados; the caller must
        ' have opened the connection first.
        Dim oMyDal As ITarefaIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarTarefaIdentificacaoRFIDAutomacaoDAL()
        Dim odrTarefaIdentificacaoRFIDAutomacao As Common.DbDataReader = Nothing
        Dim oListaTarefaIdentificacaoRFIDAutomacaoBO As New List(Of TarefaIdentificacaoRFIDAutomacaoBO)

        ' Since no connection is opened here, the caller's connection stays open after this
        ' returns and remains the caller's to close.
        Try

            'Verifica se o Método pode ser acessado
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The reader runs on the caller's BDados, so inside a caller's TransactionScope it
            ' reads through that transaction.
            odrTarefaIdentificacaoRFIDAutomacao = oMyDal._consultar(Me.BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao, IcConcluido, NoTarefa, NoTarefaIdentificacaoRFIDAutomacao)

            While odrTarefaIdentificacaoRFIDAutomacao.Read()
                Dim oTarefaIdentificacaoRFIDAutomacaoBO As New TarefaIdentificacaoRFIDAutomacaoBO(Me.BDados)

                'popula oTarefaIdentificacaoRFIDAutomacaoBO com valores do DataReader
                With oTarefaIdentificacaoRFIDAutomacaoBO
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba") Is System.DBNull.Value Then
                        .CdAutomacaoBomba = odrTarefaIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba")
                    Else
                        .CdAutomacaoBomba = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = odrTarefaIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao") Is System.DBNull.Value Then
                        .DsIdentificadorCartao = odrTarefaIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao")
                    Else
                        .DsIdentificadorCartao = String.Empty
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Ic_Concluido") Is System.DBNull.Value Then
                        .IcConcluido = odrTarefaIdentificacaoRFIDAutomacao("Ic_Concluido")
                    Else
                        .IcConcluido = False
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_Tarefa") Is System.DBNull.Value Then
                        .NoTarefa = odrTarefaIdentificacaoRFIDAutomacao("No_Tarefa")
                    Else
                        .NoTarefa = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_TarefaIdentificacaoRFIDAutomacao") Is System.DBNull.Value Then
                        .NoTarefaIdentificacaoRFIDAutomacao = odrTarefaIdentificacaoRFIDAutomacao("No_TarefaIdentificacaoRFIDAutomacao")
                    Else
                        .NoTarefaIdentificacaoRFIDAutomacao = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = odrTarefaIdentificacaoRFIDAutomacao("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                oListaTarefaIdentificacaoRFIDAutomacaoBO.Add(oTarefaIdentificacaoRFIDAutomacaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; closing the connection here would break callers that go
            ' on to use it.
            If Not odrTarefaIdentificacaoRFIDAutomacao Is Nothing Then
                odrTarefaIdentificacaoRFIDAutomacao.Close()
            End If
        End Try

        Return oListaTarefaIdentificacaoRFIDAutomacaoBO
    End Function

    ''' <summary>
    ''' # faz o mesmo que Obter, porém não abre e fecha a conexão com o banco de dados
    ''' </summary>	
    Friend Function _obter(ByRef CdAutomacaoBomba As Int32,
                                   ByRef CdPessoaUsuaria As Int32,
                                   ByRef NoTarefaIdentificacaoRFIDAutomacao As Int64) As TarefaIdentificacaoRFIDAutomacaoBO


        ' Same guard as Obter: it throws only when every key is zero.
        If CdAutomacaoBomba = 0 And
           CdPessoaUsuaria = 0 And
           NoTarefaIdentificacaoRFIDAutomacao = 0 Then Throw New System.Exception("Erro na consulta da TarefaIdentificacaoRFIDAutomacao, não foi informado o código para pesquisa")

        Dim oMyDal As ITarefaIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarTarefaIdentificacaoRFIDAutomacaoDAL()
        Dim odrTarefaIdentificacaoRFIDAutomacao As Common.DbDataReader
        Dim oTarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO = Nothing

        Try
            'Verifica se o Método pode ser acessado
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Runs on the connection the caller already opened; nothing here opens or closes it.
            odrTarefaIdentificacaoRFIDAutomacao = oMyDal._obter(Me.BDados, CdAutomacaoBomba, CdPessoaUsuaria, NoTarefaIdentificacaoRFIDAutomacao)

            ' Reads at most one row; with no match the method returns Nothing without error.
            If odrTarefaIdentificacaoRFIDAutomacao.Read() Then

                oTarefaIdentificacaoRFIDAutomacaoBO = New TarefaIdentificacaoRFIDAutomacaoBO(Me.BDados)

                'popula oTarefaIdentificacaoRFIDAutomacaoBO com valores do DataReader
                With oTarefaIdentificacaoRFIDAutomacaoBO
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba") Is System.DBNull.Value Then
                        .CdAutomacaoBomba = odrTarefaIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba")
                    Else
                        .CdAutomacaoBomba = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = odrTarefaIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao") Is System.DBNull.Value Then
                        .DsIdentificadorCartao = odrTarefaIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao")
                    Else
                        .DsIdentificadorCartao = String.Empty
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("Ic_Concluido") Is System.DBNull.Value Then
                        .IcConcluido = odrTarefaIdentificacaoRFIDAutomacao("Ic_Concluido")
                    Else
                        .IcConcluido = False
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_Tarefa") Is System.DBNull.Value Then
                        .NoTarefa = odrTarefaIdentificacaoRFIDAutomacao("No_Tarefa")
                    Else
                        .NoTarefa = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_TarefaIdentificacaoRFIDAutomacao") Is System.DBNull.Value Then
                        .NoTarefaIdentificacaoRFIDAutomacao = odrTarefaIdentificacaoRFIDAutomacao("No_TarefaIdentificacaoRFIDAutomacao")
                    Else
                        .NoTarefaIdentificacaoRFIDAutomacao = 0
                    End If
                    If Not odrTarefaIdentificacaoRFIDAutomacao("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = odrTarefaIdentificacaoRFIDAutomacao("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not odrTarefaIdentificacaoRFIDAutomacao Is Nothing Then
                odrTarefaIdentificacaoRFIDAutomacao.Close()
            End If
        End Try

        ' The BO keeps this BDados, so it can be saved later on the caller's connection.
        Return oTarefaIdentificacaoRFIDAutomacaoBO
    End Function


    ''' <summary>
    ''' # Grava os dados com base em cada elemento da lista de TarefaIdentificacaoRFIDAutomacaoBO
    ''' </summary>
    Public Sub Salvar(ByRef TarefaIdentificacaoRFIDAutomacaoBO As List(Of TarefaIdentificacaoRFIDAutomacaoBO))

        Try
            ' Opened only for the permission lookup and closed again before the transaction
            ' starts.
            Me.BDados.AbrirConexao()

            'Verifica se o Método pode ser acessado
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closed so that the next open happens inside the new TransactionScope, where the
            ' connection runs under that scope's transaction and not any outer one.
            Me.BDados.FecharConexao()

            ' Atualizações executadas com TransactionScopeOption.RequiresNew para ser ignorada Transações existentes
            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Salva a alteração feita
                Me.BDados.AbrirConexao()

                ' Every element goes through the same connection and the same transaction; an
                ' exception on any element skips Complete, so disposing the scope rolls back the
                ' elements already saved.
                For Each oTarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO In TarefaIdentificacaoRFIDAutomacaoBO
                    'verifica se o registro deve ser atualizado
                    If oTarefaIdentificacaoRFIDAutomacaoBO.FoiAtualizado() Then
                        ' Each BO is pointed at this connection first, since a BO built elsewhere
                        ' may hold a different BancoDeDados.
                        oTarefaIdentificacaoRFIDAutomacaoBO.DefinirBDados(Me.BDados)
                        ' Elements not reporting FoiAtualizado are skipped, so an unchanged list
                        ' writes nothing but still commits an empty transaction.
                        oTarefaIdentificacaoRFIDAutomacaoBO._salvar()
                    End If
                Next

                ' Complete must be the last step inside the Using block; without it, disposing the
                ' scope rolls back every save made in the loop.
                oTrans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'fecha conexão com o banco de dados
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' # Grava os dados de novas instâncias de TarefaIdentificacaoRFIDAutomacaoBO e também altera os que foram modificados
    ''' </summary>
    Public Sub Salvar(ByRef TarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO)

        Try
            ' The open, check and close sequence is the same as in the list overload: the
            ' permission lookup runs outside the transaction.
            Me.BDados.AbrirConexao()

            'Verifica se o Método pode ser acessado
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Closing before the scope makes the reopen below happen under the new transaction.
            Me.BDados.FecharConexao()

            ' Atualizações executadas com TransactionScopeOption.RequiresNew para ser ignorada Transações existentes
            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)

                'Salva a alteração feita
                Me.BDados.AbrirConexao()

                ' Unlike the list overload, FoiAtualizado is not checked; _salvar is always called
                ' for this single object.
                TarefaIdentificacaoRFIDAutomacaoBO.DefinirBDados(Me.BDados)
                TarefaIdentificacaoRFIDAutomacaoBO._salvar()

                ' If _salvar throws, this line is skipped and the scope's disposal rolls the write
                ' back.
                oTrans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'fecha conexão com o banco de dados
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty BO bound to this BDados, so it can go straight to Salvar or Incluir; it
    ''' needs the Alterar right, not Incluir.
    ''' </summary>
    Public Function Novo() As TarefaIdentificacaoRFIDAutomacaoBO
        Try
            ' The connection is opened only so the permission lookup can run; the new BO does not
            ' use it here.
            Me.BDados.AbrirConexao()

            'Verifica se o Método pode ser acessado
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ' Finally still runs after this Return, so the connection is closed before the caller
            ' gets the object.
            Return New TarefaIdentificacaoRFIDAutomacaoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection in both outcomes, including when the check throws.
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' # REalizar a Inclusão
    ''' </summary>
    Public Function Incluir(ByRef TarefaIdentificacaoRFIDAutomacao As TarefaIdentificacaoRFIDAutomacaoBO) As Int32

        Try
            ' No TransactionScope is used here, so the insert joins whatever ambient transaction
            ' the caller has, unlike Salvar and Excluir.
            Me.BDados.AbrirConexao()

            'Verifica se o Método pode ser acessado
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            ' Rebinds the BO to this connection before inserting, so an object created by another
            ' BP writes through this one.
            TarefaIdentificacaoRFIDAutomacao.DefinirBDados(Me.BDados)
            ' The Int32 from _incluir is passed to the caller unchanged; the connection closes in
            ' Finally after this value is taken.
            Return TarefaIdentificacaoRFIDAutomacao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' # Realizar a Alteração
    ''' </summary>
    Public Sub Alterar(ByRef TarefaIdentificacaoRFIDAutomacao As TarefaIdentificacaoRFIDAutomacaoBO)

        Try
            ' As with Incluir, there is no new scope, so the update runs inside any transaction
            ' the caller already has.
            Me.BDados.AbrirConexao()

            'Verifica se o Método pode ser acessado
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ' Rebinding first ensures _alterar runs on the connection opened just above.
            TarefaIdentificacaoRFIDAutomacao.DefinirBDados(Me.BDados)
            TarefaIdentificacaoRFIDAutomacao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' # Exclusão a partir da lista passada por parametro
    ''' </summary>
    Public Sub Excluir(ByRef TarefaIdentificacaoRFIDAutomacaoBO As List(Of TarefaIdentificacaoRFIDAutomacaoBO), Optional IcSincronizando As Boolean = False)

        Try
            ' Opened for the permission lookup only; it is closed again before the delete
            ' transaction begins.
            Me.BDados.AbrirConexao()

            'Verifica se o Método pode ser acessado
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            ' Closing here lets the reopen below take place under the RequiresNew scope, so the
            ' deletes are kept apart from any outer transaction.
            Me.BDados.FecharConexao()

            ' Deletes executados com TransactionScopeOption.RequiresNew para ser ignorado Transações existentes
            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' This open happens inside the scope, so every delete in the loop shares one
                ' transaction.
                Me.BDados.AbrirConexao()

                ' Every element is deleted with no FoiAtualizado filter; IcSincronizando is
                ' accepted but not read in this method.
                For Each oTarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO In TarefaIdentificacaoRFIDAutomacaoBO
                    oTarefaIdentificacaoRFIDAutomacaoBO.DefinirBDados(Me.BDados)
                    oTarefaIdentificacaoRFIDAutomacaoBO._excluir()
                Next

                ' If any _excluir throws, Complete is skipped and all deletes already made in this
                ' batch are rolled back.
                oTrans.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' # Exclusão do TarefaIdentificacaoRFIDAutomacaoBO passado por parametro
    ''' </summary>
    Public Sub Excluir(ByRef TarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO, Optional IcSincronizando As Boolean = False)

        Try
            ' Same sequence as the list overload: open, check, close, then reopen inside a new
            ' scope.
            Me.BDados.AbrirConexao()

            'Verifica se o Método pode ser acessado
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            ' Deletes executados com TransactionScopeOption.RequiresNew para ser ignorado Transações existentes
            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened under the new scope so the single delete commits or rolls back
                ' independently of the caller's transaction.
                Me.BDados.AbrirConexao()

                ' Binds the BO to this BP's connection before deleting, since the object may carry
                ' a BancoDeDados from elsewhere.
                TarefaIdentificacaoRFIDAutomacaoBO.DefinirBDados(Me.BDados)
                TarefaIdentificacaoRFIDAutomacaoBO._excluir()

                oTrans.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' # Verifica se o usuário logado (apartir do contexto - usuarioVO) pode ser acessado o método em execução
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Loads the user profile through BDados, which is why every public caller opens the
        ' connection before calling this.
        Dim pode As Boolean = False

        'Pego o Usuário para fazer a Validação de método se pode acessar
        Dim oPerfilUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        'efetuar os tratamentos necessários para permitir ou não o acesso ao método que este sendo invocado
        Select Case dsMetodo
            'Com base no "dsMetodo" que é o nome do método que está sendo executado verificar se ele pode ter o acesso concedido.
            Case "Consultar"
                ' Each recognised method name grants access without consulting the profile loaded
                ' above; for example "Imprimir" returns True.
                pode = True
            Case "Incluir"
                pode = True
            Case "Alterar"
                pode = True
            Case "Excluir"
                pode = True
            Case "Imprimir"
                pode = True
            ' An unrecognised name such as "Exportar" throws here instead of returning False, so
            ' the caller's own "no permission" message is never reached for it.
            Case Else
                'caso o método não esteja previsto no select o acesso será negado.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Reached only for the five listed names, and in each of them pode is True.
        Return pode
    End Function

#End Region

End Class
