''' <summary>
''' Esta classe abstrair os dados de TipoApuracaoPisCofins de forma que possamos manipular um objeto completo.
''' </summary>
''' <remarks></remarks>
Public Class TipoApuracaoPisCofinsBO

    ''' <summary>
    ''' Backing field for NoOpcaoTributacaoReceitaFederal. That value is the key for this class's
    ''' DAL lookup, existence check, checksum read and delete.
    ''' </summary>
    Private _cdTipoApuracaoPisCofins As Int32
    Private _dsTipoApuracaoPisCofins As String
    Private _icSincronizado As Boolean
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. It is False until a change-tracked setter runs and is reset at the end of
    ''' _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    Private _idConexaoCarregada As Int32

#Region "GET/SET"

    ''' <summary>
    ''' Opção pela tributação pel O.T.R.F. "Opção do tipo de tributação de incidência do soft sobre a receita". 1 - Escritural (PIS e COFINS não-cumulativo).   2 - Escritural (COFINS não-cumulativo e PIS cumulativo)  3 - Simplificado (PIS e COFINS cumulativo)  0 - Sem espécie
    ''' </summary>    
    Public Property NoOpcaoTributacaoReceitaFederal() As Int32
        Get
            Return _cdTipoApuracaoPisCofins
        End Get
        Set(value As Int32)
            ' Marks the object dirty only on a real change. Assigning 0 to a fresh object, or ""
            ' over Nothing, counts as no change.
            If _cdTipoApuracaoPisCofins <> value Then
                _cdTipoApuracaoPisCofins = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Descrição do Tipo de Apuração Pis Cofins.
    ''' </summary>    
    Public Property DsTipoApuracaoPisCofins() As String
        Get
            Return _dsTipoApuracaoPisCofins
        End Get
        Set(value As String)
            If _dsTipoApuracaoPisCofins <> value Then
                _dsTipoApuracaoPisCofins = value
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
    ''' CheckSum utilizado na validação do update, verificação do banco de dados
    ''' </summary>    
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            ' Stored without raising the dirty flag. _validar compares it with the database value
            ' to detect stale edits.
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
    ''' Only code in the same assembly can create instances. Each one is bound to a connection, and
    ''' its fields start at their defaults.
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

        ' Clears the four data fields directly, bypassing the setters. The dirty flag, edit mode,
        ' synchronizing flag and connection keep their values.
        _cdTipoApuracaoPisCofins = Nothing
        _dsTipoApuracaoPisCofins = String.Empty
        _icSincronizado = False
        _noCheckSum = Nothing

    End Sub
#End Region

#Region "FoiAtualizado"

    ''' <summary>
    ''' Indica se o registro foi atualizado, ou seja se sofreu alguma modificação.
    ''' </summary>    
    ''' <returns>Returna um valor booleano indicando se os dados foram atualizados</returns>    
    Public Function FoiAtualizado() As Boolean

        Return _icFoiAtualizado
    End Function

#End Region

#Region "DefinirBancoDeDados"

    ''' <summary>
    ''' Define a conexão que este objeto ira trabalhar.
    ''' </summary>    
    ''' <param name="BDados">Objeto de conexão com o banco de dados.</param>    
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Públicos"


#Region "Consultar"

    Friend Sub _consultar()

        ' Comparing an Int32 with Nothing means comparing with 0, so a key of 0 is rejected here
        ' as missing.
        If NoOpcaoTributacaoReceitaFederal = Nothing Then
            Throw New Exception("Erro na consulta da TipoApuracaoPisCofins, não foi informado o código para pesquisa")
        End If

        Dim dal As ITipoApuracaoPisCofinsDAL = FabricaDeDados.FabricarTipoApuracaoPisCofinsDAL()
        Dim dr As Common.DbDataReader = Nothing

        Try
            ' Only the first returned row is read. With no row, the fields stay as they were and
            ' no error is raised.
            dr = dal._consultar(Me.BDados, NoOpcaoTributacaoReceitaFederal)

            If dr.Read() Then

                ' DBNull becomes 0, String.Empty or False. The setters raise the dirty flag while
                ' loading, and the reset after this block clears it.
                If dr("No_OpcaoTributacaoReceitaFederal") IsNot DBNull.Value Then
                    Me.NoOpcaoTributacaoReceitaFederal = dr("No_OpcaoTributacaoReceitaFederal")
                Else
                    Me.NoOpcaoTributacaoReceitaFederal = Nothing
                End If

                If dr("Ds_TipoApuracaoPisCofins") IsNot DBNull.Value Then
                    Me.DsTipoApuracaoPisCofins = dr("Ds_TipoApuracaoPisCofins")
                Else
                    Me.DsTipoApuracaoPisCofins = String.Empty
                End If

                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If

                ' The stored checksum loaded here is what a later Alteracao must match in
                ' _validar.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            ' Reset even when no row matched.
            _icFoiAtualizado = False

        Catch e As Exception
            Throw e
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

#End Region

#Region "Salvar"

    Friend Sub _salvar()

        Try

            ' Inclusao and Alteracao decide directly. Any other mode asks the DAL whether the key
            ' exists, then updates an existing row or inserts a new one.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.pstrInclusao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.pstrAlteracao Then
                Me._alterar()
            Else

                Dim dal As ITipoApuracaoPisCofinsDAL = FabricaDeDados.FabricarTipoApuracaoPisCofinsDAL()

                If dal._existe(Me.BDados, Me.NoOpcaoTributacaoReceitaFederal) Then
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
            Dim dal As ITipoApuracaoPisCofinsDAL

            dal = FabricaDeDados.FabricarTipoApuracaoPisCofinsDAL()

            ' Validation runs first, so a rejected object never reaches the insert.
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

            ' Validation runs before the change check. It compares checksums only when the edit
            ' mode is Alteracao, so an update reached through the existence check in _salvar skips
            ' that comparison.
            Me._validar()
            Dim dal As ITipoApuracaoPisCofinsDAL = FabricaDeDados.FabricarTipoApuracaoPisCofinsDAL()

            ' Sends the update only when the stored row differs in key, description or sync flag.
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

            Dim dal As ITipoApuracaoPisCofinsDAL = FabricaDeDados.FabricarTipoApuracaoPisCofinsDAL()

            ' Deletes by the key alone.
            dal._excluir(Me.BDados, Me.NoOpcaoTributacaoReceitaFederal)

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

        ' The clone copies key, description and sync flag, and its _consultar then replaces them
        ' with the stored row. With no stored row, it keeps the copies, compares equal, and no
        ' update is sent. A key of 0 makes the clone's _consultar throw.
        Dim TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO = _clonarObjeto()

        TipoApuracaoPisCofinsBO._consultar()

        Return Not _objetoEIgual(TipoApuracaoPisCofinsBO)

    End Function

#End Region

#Region "_clonarObjeto"

    Friend Function _clonarObjeto() As TipoApuracaoPisCofinsBO

        ' NoCheckSum is not copied; the clone gets it only from its own _consultar.
        Dim TipoApuracaoPisCofinsBO As New TipoApuracaoPisCofinsBO(Me.BDados)

        With TipoApuracaoPisCofinsBO
            .NoOpcaoTributacaoReceitaFederal = Me.NoOpcaoTributacaoReceitaFederal
            .DsTipoApuracaoPisCofins = Me.DsTipoApuracaoPisCofins
            .IcSincronizado = Me.IcSincronizado
        End With

        Return TipoApuracaoPisCofinsBO

    End Function

#End Region

#Region "_objetoEIgual"

    Friend Function _objetoEIgual(TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO) As Boolean

        ' Compares only the three data fields and stops at the first difference; the checksum is
        ' ignored.
        With TipoApuracaoPisCofinsBO

            If .NoOpcaoTributacaoReceitaFederal <> Me.NoOpcaoTributacaoReceitaFederal Then
                Return False
            End If
            If .DsTipoApuracaoPisCofins <> Me.DsTipoApuracaoPisCofins Then
                Return False
            End If
            If .IcSincronizado <> Me.IcSincronizado Then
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
    Private Function _consultarIdentificadorTipoApuracaoPisCofins(ByRef dal As ITipoApuracaoPisCofinsDAL) As Int32
        Dim identificador As Int32

        identificador = dal._consultarIdentificador(Me.BDados)

        Return identificador
    End Function

#End Region

#Region "_validar"

    Private Sub _validar()

        Dim dal As ITipoApuracaoPisCofinsDAL = FabricaDeDados.FabricarTipoApuracaoPisCofinsDAL()
        Dim listaException As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False
        Dim noCheckSumBanco As Int32

        ' During a synchronization all validation is skipped, including the checksum check.
        If Me.IcSincronizando = True Then
            Exit Sub
        End If

        ' The checksum now in the database must still equal the one this object carries. Example:
        ' the object was loaded with checksum 7; if the database now holds 8, the edit is rejected
        ' and the message asks for a new query.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.pstrAlteracao Then
            noCheckSumBanco = dal._obterNoCheckSum(Me.BDados, Me.NoOpcaoTributacaoReceitaFederal)
            If noCheckSumBanco <> Me.NoCheckSum Then
                listaException.Add(New ExceptionValidacaoVO("NoOpcaoTributacaoReceitaFederal", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If


        ' A key of 0 counts as missing.
        If Me.NoOpcaoTributacaoReceitaFederal = Nothing Then
            listaException.Add(New ExceptionValidacaoVO("NoOpcaoTributacaoReceitaFederal", "Obrigatório"))
            erro = True
        End If

        ' Both checks run before throwing, so one ErroValidacaoException can carry both messages
        ' in its list.
        If erro = True Then
            Throw New ErroValidacaoException($"Erro na validação da Tipo Apuração PisCofins {Me.NoOpcaoTributacaoReceitaFederal.ToString()}", Nothing, listaException)
        End If

    End Sub

#End Region

#End Region

End Class
