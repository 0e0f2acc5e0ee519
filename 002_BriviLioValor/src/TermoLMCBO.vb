''' <summary>
''' Esta classe abstrair os dados de TermoLMC de forma que possamos manipular um objeto completo.
''' </summary>
''' <remarks></remarks>
Public Class TermoLMCBO

    ''' <summary>
    ''' Backing fields for the record's columns. _consultar fills them from reader columns of the
    ''' same names (Cd_CgcCpf, Ds_Termo and so on). DsTermo is the key passed to every DAL lookup,
    ''' existence check and delete in this class.
    ''' </summary>
    Private _cdCgcCpf As String
    Private _cdIEstRg As String
    Private _dsDataExtenso As String
    Private _dsEndereco As String
    Private _dsTermo As String
    Private _icSincronizado As Boolean
    Private _nmCidade As String
    Private _nmCombustivel As String
    Private _nmDistribuidora As String
    Private _nmPessoa As String
    Private _nmUF As String
    Private _noLivro As Int32
    Private _noPaginaFinal As Int32
    Private _noPaginaInicial As Int32
    Private _qtCapacidadeTanque As Decimal
    Private _qtPaginas As Int32
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Chooses the branch taken in _salvar. Nothing in this class assigns it, so callers set it
    ''' before saving.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Connection handed to every DAL call. It is set by the constructor or DefinirBDados and
    ''' passed to clones, so they query the same database.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. It starts False (Nothing on a Boolean) and is set True by any change-tracked
    ''' setter. Only the end of _consultar resets it to False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#Region "GET/SET"

    ''' <summary>
    ''' CNPJ do revendedor que comercializou o combustível.
    ''' </summary>    
    Public Property CdCgcCpf() As String
        Get
            Return _cdCgcCpf
        End Get
        Set(value As String)
            ' Marks the object dirty only when the value really differs. VB string comparison
            ' treats Nothing and String.Empty as equal, so assigning "" to a never-set field
            ' leaves FoiAtualizado False. Every data property below repeats this pattern.
            If _cdCgcCpf <> value Then
                _cdCgcCpf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Inscrição Estadual do revendedor que comercializou o combustível.
    ''' </summary>    
    Public Property CdIEstRg() As String
        Get
            Return _cdIEstRg
        End Get
        Set(value As String)
            If _cdIEstRg <> value Then
                _cdIEstRg = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Por extenso, a data de aquisição do combustível, no formato “AAAA”, de acordo com o documento fiscal de aquisição ou equipamento emissor de cupom fiscal ou nota fiscal de venda a consumidor emitida pela própria revendedora
    ''' </summary>    
    Public Property DsDataExtenso() As String
        Get
            Return _dsDataExtenso
        End Get
        Set(value As String)
            If _dsDataExtenso <> value Then
                _dsDataExtenso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Endereço completo do estabelecimento ou local da distribuidora ou revendedora do combustível.
    ''' </summary>    
    Public Property DsEndereco() As String
        Get
            Return _dsEndereco
        End Get
        Set(value As String)
            If _dsEndereco <> value Then
                _dsEndereco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Texto que faz referência as autorizações dos documentos fiscais.
    ''' </summary>    
    Public Property DsTermo() As String
        Get
            Return _dsTermo
        End Get
        Set(value As String)
            If _dsTermo <> value Then
                _dsTermo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indica se o registro foi sincronizado ou não, com o portal.
    ''' </summary>    
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nome da cidade do estabelecimento ou local da distribuidora ou revendedora do combustível.
    ''' </summary>    
    Public Property NmCidade() As String
        Get
            Return _nmCidade
        End Get
        Set(value As String)
            If _nmCidade <> value Then
                _nmCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nome do Combustivel
    ''' </summary>    
    Public Property NmCombustivel() As String
        Get
            Return _nmCombustivel
        End Get
        Set(value As String)
            If _nmCombustivel <> value Then
                _nmCombustivel = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nome da distribuidora ou revendedora que forneceu o combustível.
    ''' </summary>    
    Public Property NmDistribuidora() As String
        Get
            Return _nmDistribuidora
        End Get
        Set(value As String)
            If _nmDistribuidora <> value Then
                _nmDistribuidora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nome completo da pessoa.
    ''' </summary>    
    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(value As String)
            If _nmPessoa <> value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unidade de Federaçao UF Código da Unidade da Federação do estabelecimento ou local do distribuidor ou revendedor do combustível.
    ''' </summary>    
    Public Property NmUF() As String
        Get
            Return _nmUF
        End Get
        Set(value As String)
            If _nmUF <> value Then
                _nmUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Número de ordem do livro: atribuída pela Secretaria da Fazenda.
    ''' </summary>    
    Public Property NoLivro() As Int32
        Get
            Return _noLivro
        End Get
        Set(value As Int32)
            ' An unset Int32 field holds 0. Assigning 0 to a fresh object therefore counts as no
            ' change, while assigning 5 sets the dirty flag.
            If _noLivro <> value Then
                _noLivro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Página final do formulário: informar o número da última página do livro.
    ''' </summary>    
    Public Property NoPaginaFinal() As Int32
        Get
            Return _noPaginaFinal
        End Get
        Set(value As Int32)
            If _noPaginaFinal <> value Then
                _noPaginaFinal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Página inicial do formulário: informar o número da primeira página do livro.
    ''' </summary>    
    Public Property NoPaginaInicial() As Int32
        Get
            Return _noPaginaInicial
        End Get
        Set(value As Int32)
            If _noPaginaInicial <> value Then
                _noPaginaInicial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Capacidade de armazenamento do estabelecimento.
    ''' </summary>    
    Public Property QtCapacidadeTanque() As Decimal
        Get
            Return _qtCapacidadeTanque
        End Get
        Set(value As Decimal)
            If _qtCapacidadeTanque <> value Then
                _qtCapacidadeTanque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Número de páginas do livro.
    ''' </summary>    
    Public Property QtPaginas() As Int32
        Get
            Return _qtPaginas
        End Get
        Set(value As Int32)
            If _qtPaginas <> value Then
                _qtPaginas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' CheckSum utilizado na validação do update, verificação do banco de dados
    ''' </summary>    
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            ' The checksum, edit mode and synchronizing flag are stored without touching the dirty
            ' flag. Loading or assigning them never makes FoiAtualizado True.
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Indica o tipo de edição do registro, ele será utilizado internamente para selecionar o tipo de sql.
    ''' </summary>    
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Indica ao DAO se estamos executando uma sincronização.
    ''' </summary>    
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Objeto da conexão atual.
    ''' </summary>    
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region


#Region "NewPublic"

    ''' <summary>
    ''' Only code in the same assembly can create instances, and each one starts bound to a
    ''' connection. Every data field starts at its type default.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Limpar"
    ''' <summary>
    ''' Limpa os dados da classe rotina de limpar os dados em memória, para ser reutilizado um objeto.
    ''' </summary>    
    Public Sub Limpar()

        ' Writes the backing fields directly, bypassing the setters. Text becomes empty, the flag
        ' False and numbers 0. The dirty flag, edit mode, synchronizing flag and connection keep
        ' their values.
        _cdCgcCpf = String.Empty
        _cdIEstRg = String.Empty
        _dsDataExtenso = String.Empty
        _dsEndereco = String.Empty
        _dsTermo = String.Empty
        _icSincronizado = False
        _nmCidade = String.Empty
        _nmCombustivel = String.Empty
        _nmDistribuidora = String.Empty
        _nmPessoa = String.Empty
        _nmUF = String.Empty
        _noLivro = Nothing
        _noPaginaFinal = Nothing
        _noPaginaInicial = Nothing
        _qtCapacidadeTanque = Nothing
        _qtPaginas = Nothing
        _noCheckSum = Nothing

    End Sub
#End Region

#Region "FoiAtualizado"

    ''' <summary>
    ''' Indica se o registro foi atualizado, ou seja se sofreu alguma modificação.
    ''' </summary>    
    ''' <returns>Returna um valor booleano indicando se os dados foram atualizados</returns>    
    Public Function FoiAtualizado() As Boolean

        ' Reports the flag as last left by a setter or by _consultar. It does not consult the
        ' database; _registroFoiAlterado does that.
        Return _icFoiAtualizado
    End Function

#End Region

#Region "DefinirBancoDeDados"

    ''' <summary>
    ''' Define a conexão que este objeto ira trabalhar.
    ''' </summary>    
    ''' <param name="BDados">Objeto de conexão com o banco de dados.</param>    
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Replaces the connection for later DAL calls. Clones made afterwards receive the new one.
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Públicos"


#Region "Consultar"

    Friend Sub _consultar()

        ' DsTermo is the lookup key and must be filled first. Because VB's = treats Nothing as
        ' empty, a Nothing DsTermo also throws here.
        If DsTermo = String.Empty Then
            Throw New Exception("Erro na consulta da TermoLMC, não foi informado o código para pesquisa")
        End If

        Dim dal As ITermoLMCDAL = FabricaDeDados.FabricarTermoLMCDAL()
        Dim dr As Common.DbDataReader = Nothing

        Try
            ' Only the first row the reader returns is used.
            dr = dal._consultar(Me.BDados, DsTermo)

            ' When no row matches, every field keeps its current value and no exception is raised.
            ' Callers can only tell a miss from a hit by inspecting the fields.
            If dr.Read() Then

                ' Each column goes through the public setter. DBNull becomes String.Empty for
                ' text, False for the flag and 0 (Nothing) for numbers. The setters raise the
                ' dirty flag while loading, which is why it is reset afterwards.
                If dr("Cd_CgcCpf") IsNot DBNull.Value Then
                    Me.CdCgcCpf = dr("Cd_CgcCpf")
                Else
                    Me.CdCgcCpf = String.Empty
                End If

                If dr("Cd_IEstRg") IsNot DBNull.Value Then
                    Me.CdIEstRg = dr("Cd_IEstRg")
                Else
                    Me.CdIEstRg = String.Empty
                End If

                If dr("Ds_DataExtenso") IsNot DBNull.Value Then
                    Me.DsDataExtenso = dr("Ds_DataExtenso")
                Else
                    Me.DsDataExtenso = String.Empty
                End If

                If dr("Ds_Endereco") IsNot DBNull.Value Then
                    Me.DsEndereco = dr("Ds_Endereco")
                Else
                    Me.DsEndereco = String.Empty
                End If

                If dr("Ds_Termo") IsNot DBNull.Value Then
                    Me.DsTermo = dr("Ds_Termo")
                Else
                    Me.DsTermo = String.Empty
                End If

                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If

                If dr("Nm_Cidade") IsNot DBNull.Value Then
                    Me.NmCidade = dr("Nm_Cidade")
                Else
                    Me.NmCidade = String.Empty
                End If

                If dr("Nm_Combustivel") IsNot DBNull.Value Then
                    Me.NmCombustivel = dr("Nm_Combustivel")
                Else
                    Me.NmCombustivel = String.Empty
                End If

                If dr("Nm_Distribuidora") IsNot DBNull.Value Then
                    Me.NmDistribuidora = dr("Nm_Distribuidora")
                Else
                    Me.NmDistribuidora = String.Empty
                End If

                If dr("Nm_Pessoa") IsNot DBNull.Value Then
                    Me.NmPessoa = dr("Nm_Pessoa")
                Else
                    Me.NmPessoa = String.Empty
                End If

                If dr("Nm_UF") IsNot DBNull.Value Then
                    Me.NmUF = dr("Nm_UF")
                Else
                    Me.NmUF = String.Empty
                End If

                If dr("No_Livro") IsNot DBNull.Value Then
                    Me.NoLivro = dr("No_Livro")
                Else
                    Me.NoLivro = Nothing
                End If

                If dr("No_PaginaFinal") IsNot DBNull.Value Then
                    Me.NoPaginaFinal = dr("No_PaginaFinal")
                Else
                    Me.NoPaginaFinal = Nothing
                End If

                If dr("No_PaginaInicial") IsNot DBNull.Value Then
                    Me.NoPaginaInicial = dr("No_PaginaInicial")
                Else
                    Me.NoPaginaInicial = Nothing
                End If

                If dr("Qt_CapacidadeTanque") IsNot DBNull.Value Then
                    Me.QtCapacidadeTanque = dr("Qt_CapacidadeTanque")
                Else
                    Me.QtCapacidadeTanque = Nothing
                End If

                If dr("Qt_Paginas") IsNot DBNull.Value Then
                    Me.QtPaginas = dr("Qt_Paginas")
                Else
                    Me.QtPaginas = Nothing
                End If

                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            ' Runs whether or not a row was found. After any query that does not throw, the object
            ' counts as unchanged.
            _icFoiAtualizado = False

        Catch e As Exception
            Throw e
        Finally
            ' Closes the reader on success and on failure. The reader stays Nothing only when the
            ' DAL call threw before returning one.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

#End Region

#Region "Salvar"

    Friend Sub _salvar()

        Try

            ' An explicit edit mode decides without asking the database: Inclusao inserts and
            ' Alteracao updates.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.pstrInclusao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.pstrAlteracao Then
                Me._alterar()
            Else

                ' With any other edit mode, the DAL is asked whether a row with this DsTermo
                ' exists. An existing row is updated; otherwise a new one is inserted.
                Dim dal As ITermoLMCDAL = FabricaDeDados.FabricarTermoLMCDAL()

                If dal._existe(Me.BDados, Me.DsTermo) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If

            End If

        Catch e As Exception
            Throw e
        End Try

    End Sub

#End Region

#Region "Incluir/Alterar/Excluir"

#Region "Incluir"

    Friend Function _incluir() As Int32

        Try
            Dim dal As ITermoLMCDAL

            dal = FabricaDeDados.FabricarTermoLMCDAL()

            ' Validation runs before the insert, so a validation exception leaves the database
            ' untouched.
            Me._validar()

            dal._incluir(Me.BDados, Me)

        Catch e As Exception
            Throw e
        End Try

    End Function

#End Region

#Region "Alterar"

    Friend Function _alterar()

        Try

            ' Validation runs before any database comparison.
            Me._validar()
            Dim dal As ITermoLMCDAL = FabricaDeDados.FabricarTermoLMCDAL()

            ' The update is sent only when the stored row differs from this object in one of the
            ' compared fields. A difference in NoCheckSum alone causes no write, because the
            ' comparison ignores it.
            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch e As Exception
            Throw e
        End Try

    End Function

#End Region

#Region "Excluir"

#Region "Comum"

    Friend Sub _excluir()

        Try

            Dim dal As ITermoLMCDAL = FabricaDeDados.FabricarTermoLMCDAL()

            ' Deletes by DsTermo alone; no other field in memory plays a part.
            dal._excluir(Me.BDados, Me.DsTermo)

        Catch e As Exception
            Throw e
        End Try

    End Sub

#End Region

#End Region

#End Region

#End Region

#Region "Métodos Privados"

#Region "_registroFoiAlterado"

    Friend Function _registroFoiAlterado() As Boolean

        ' The clone shares the connection and the DsTermo key, and its _consultar overwrites its
        ' fields with the stored row. Comparing it with Me therefore compares memory against the
        ' database. If no row exists, the clone keeps the copied values, compares equal, and no
        ' update is sent. An empty DsTermo makes the clone's _consultar throw.
        Dim termoLMC As TermoLMCBO = _clonarObjeto()

        termoLMC._consultar()

        Return Not _objetoEIgual(termoLMC)

    End Function

#End Region

#Region "_clonarObjeto"

    Friend Function _clonarObjeto() As TermoLMCBO

        ' Copies the sixteen data properties through the setters. NoCheckSum, edit mode and the
        ' synchronizing flag are not copied.
        Dim termoLMC As New TermoLMCBO(Me.BDados)

        With termoLMC
            .CdCgcCpf = Me.CdCgcCpf
            .CdIEstRg = Me.CdIEstRg
            .DsDataExtenso = Me.DsDataExtenso
            .DsEndereco = Me.DsEndereco
            .DsTermo = Me.DsTermo
            .IcSincronizado = Me.IcSincronizado
            .NmCidade = Me.NmCidade
            .NmCombustivel = Me.NmCombustivel
            .NmDistribuidora = Me.NmDistribuidora
            .NmPessoa = Me.NmPessoa
            .NmUF = Me.NmUF
            .NoLivro = Me.NoLivro
            .NoPaginaFinal = Me.NoPaginaFinal
            .NoPaginaInicial = Me.NoPaginaInicial
            .QtCapacidadeTanque = Me.QtCapacidadeTanque
            .QtPaginas = Me.QtPaginas
        End With

        Return termoLMC

    End Function

#End Region

#Region "_objetoEIgual"

    Friend Function _objetoEIgual(TermoLMCBO As TermoLMCBO) As Boolean

        ' Returns False at the first of the sixteen data fields that differs, and True only when
        ' all of them match. NoCheckSum and the edit state are not compared. A null text column
        ' loaded as "" matches an unset field, since VB treats Nothing and "" as equal.
        With TermoLMCBO

            If .CdCgcCpf <> Me.CdCgcCpf Then
                Return False
            End If
            If .CdIEstRg <> Me.CdIEstRg Then
                Return False
            End If
            If .DsDataExtenso <> Me.DsDataExtenso Then
                Return False
            End If
            If .DsEndereco <> Me.DsEndereco Then
                Return False
            End If
            If .DsTermo <> Me.DsTermo Then
                Return False
            End If
            If .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If
            If .NmCidade <> Me.NmCidade Then
                Return False
            End If
            If .NmCombustivel <> Me.NmCombustivel Then
                Return False
            End If
            If .NmDistribuidora <> Me.NmDistribuidora Then
                Return False
            End If
            If .NmPessoa <> Me.NmPessoa Then
                Return False
            End If
            If .NmUF <> Me.NmUF Then
                Return False
            End If
            If .NoLivro <> Me.NoLivro Then
                Return False
            End If
            If .NoPaginaFinal <> Me.NoPaginaFinal Then
                Return False
            End If
            If .NoPaginaInicial <> Me.NoPaginaInicial Then
                Return False
            End If
            If .QtCapacidadeTanque <> Me.QtCapacidadeTanque Then
                Return False
            End If
            If .QtPaginas <> Me.QtPaginas Then
                Return False
            End If

        End With

        Return True

    End Function

#End Region

#Region "_consultarIdentificador"

    ''' <summary>
    ''' Passes the current connection to the DAL and returns the identifier it reports, unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorTermoLMC(ByRef dal As ITermoLMCDAL) As Int32
        Dim identificador As Int32

        identificador = dal._consultarIdentificador(Me.BDados)

        Return identificador
    End Function

#End Region

#Region "_validar"

    Private Sub _validar()

        Dim dal As ITermoLMCDAL = FabricaDeDados.FabricarTermoLMCDAL()
        Dim listaException As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        ' During a synchronization all validation is skipped.
        If Me.IcSincronizando = True Then
            Exit Sub
        End If

        If erro = True Then
            Throw New ErroValidacaoException($"Erro na validação da {Me.DsTermo.ToString()}", Nothing, listaException)
        End If

    End Sub

#End Region

#End Region

End Class
