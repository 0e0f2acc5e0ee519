''' <summary>
''' Loads and saves one parameter row keyed by the pair CdPessoaUsuaria and
''' CdProgramaFidelidadeAdministradora. The row holds four IcAceitoEmRecebimento flags,
''' IcSincronizado, NoRegraAcumulo and NoBDFezAtualizacao. Every DAL call gets an
''' IParametroProgramaFidelidadeAdministradoraDAL from FabricaDeDados and passes this object's
''' BancoDeDados. _consultar copies reader columns into the properties and then clears the change
''' flag that the data setters raise on a real change. _salvar dispatches to _incluir or _alterar by
''' NoEdicaoObjeto, falling back to a DAL existence check on both keys. Both paths run _validar, and
''' _alterar sends the update only when a clone reloaded from the database differs in the compared
''' fields.
''' </summary>
Public Class ParametroProgramaFidelidadeAdministradoraBO

    Private _conexao As Data.Common.DbConnection
    Private _cdPessoaUsuaria As Int32
    Private _cdProgramaFidelidadeAdministradora As Int32
    Private _icAceitoEmRecebimentoCartaoPOS As Boolean
    Private _icAceitoEmRecebimentoCartaoTEF As Boolean
    Private _icAceitoEmRecebimentoCheque As Boolean
    Private _icAceitoEmRecebimentoDinheiro As Boolean
    Private _icSincronizado As Boolean
    Private _noRegraAcumulo As Int32
    Private _noBDFezAtualizacao As Int32
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The nine data setters set this to True, and only when the value actually changes. _consultar
    ''' resets it to False at its end. Limpar and the NoCheckSum, NoEdicaoObjeto and IcSincronizando
    ''' setters leave it alone.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            ' Assigning the current value again, such as True to a flag that is already True, does
            ' not mark the object as updated.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdProgramaFidelidadeAdministradora() As Int32
        Get
            Return _cdProgramaFidelidadeAdministradora
        End Get
        Set(ByVal value As Int32)
            If _cdProgramaFidelidadeAdministradora <> value Then
                _cdProgramaFidelidadeAdministradora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcAceitoEmRecebimentoCartaoPOS() As Boolean
        Get
            Return _icAceitoEmRecebimentoCartaoPOS
        End Get
        Set(ByVal value As Boolean)
            If _icAceitoEmRecebimentoCartaoPOS <> value Then
                _icAceitoEmRecebimentoCartaoPOS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcAceitoEmRecebimentoCartaoTEF() As Boolean
        Get
            Return _icAceitoEmRecebimentoCartaoTEF
        End Get
        Set(ByVal value As Boolean)
            If _icAceitoEmRecebimentoCartaoTEF <> value Then
                _icAceitoEmRecebimentoCartaoTEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcAceitoEmRecebimentoCheque() As Boolean
        Get
            Return _icAceitoEmRecebimentoCheque
        End Get
        Set(ByVal value As Boolean)
            If _icAceitoEmRecebimentoCheque <> value Then
                _icAceitoEmRecebimentoCheque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcAceitoEmRecebimentoDinheiro() As Boolean
        Get
            Return _icAceitoEmRecebimentoDinheiro
        End Get
        Set(ByVal value As Boolean)
            If _icAceitoEmRecebimentoDinheiro <> value Then
                _icAceitoEmRecebimentoDinheiro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoRegraAcumulo() As Int32
        Get
            Return _noRegraAcumulo
        End Get
        Set(ByVal value As Int32)
            If _noRegraAcumulo <> value Then
                _noRegraAcumulo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' -1 serves as the empty value here, both in Limpar and when the column is DBNull, so 0 is a
    ''' real value and is distinct from empty.
    ''' </summary>
    Public Property NoBDFezAtualizacao() As Int32
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(ByVal value As Int32)
            If _noBDFezAtualizacao <> value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The change flag does not track this property. It holds the checksum loaded by _consultar,
    ''' which _validar compares with the stored value in Alterando mode.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Writes the fields directly, so FoiAtualizado is not changed. NoBDFezAtualizacao returns to
    ''' -1, while every other numeric field returns to 0.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _cdProgramaFidelidadeAdministradora = 0
        _icAceitoEmRecebimentoCartaoPOS = False
        _icAceitoEmRecebimentoCartaoTEF = False
        _icAceitoEmRecebimentoCheque = False
        _icAceitoEmRecebimentoDinheiro = False
        _icSincronizado = False
        _noBDFezAtualizacao = -1
        _noRegraAcumulo = 0
        _noCheckSum = 0

    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Every later DAL call from this object, and any clone created afterwards, uses the
    ''' BancoDeDados set here.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Busca"
    ''' <summary>
    ''' Both keys must be nonzero, otherwise it throws before the DAL is created. For example,
    ''' CdPessoaUsuaria 7 with CdProgramaFidelidadeAdministradora 0 throws.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdProgramaFidelidadeAdministradora = 0 Then Throw New Exception("Erro na consulta da ParametroProgramaFidelidadeAdministradora, não foi informado o código para pesquisa")
        Dim dalParametroProgramaFidelidadeAdministradora As IParametroProgramaFidelidadeAdministradoraDAL
        dalParametroProgramaFidelidadeAdministradora = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL
        Dim reader As Data.Common.DbDataReader = Nothing
        Try
            ' Only the first row of the reader is read. If there is no row, the properties keep
            ' their current values.
            reader = dalParametroProgramaFidelidadeAdministradora._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdProgramaFidelidadeAdministradora)
            If reader.Read Then
                If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If reader.Item("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                    Me.CdProgramaFidelidadeAdministradora = reader.Item("Cd_ProgramaFidelidadeAdministradora")
                Else
                    Me.CdProgramaFidelidadeAdministradora = 0
                End If
                If reader.Item("Ic_AceitoEmRecebimentoCartaoPOS") IsNot DBNull.Value Then
                    Me.IcAceitoEmRecebimentoCartaoPOS = reader.Item("Ic_AceitoEmRecebimentoCartaoPOS")
                Else
                    Me.IcAceitoEmRecebimentoCartaoPOS = False
                End If
                If reader.Item("Ic_AceitoEmRecebimentoCartaoTEF") IsNot DBNull.Value Then
                    Me.IcAceitoEmRecebimentoCartaoTEF = reader.Item("Ic_AceitoEmRecebimentoCartaoTEF")
                Else
                    Me.IcAceitoEmRecebimentoCartaoTEF = False
                End If
                If reader.Item("Ic_AceitoEmRecebimentoCheque") IsNot DBNull.Value Then
                    Me.IcAceitoEmRecebimentoCheque = reader.Item("Ic_AceitoEmRecebimentoCheque")
                Else
                    Me.IcAceitoEmRecebimentoCheque = False
                End If
                If reader.Item("Ic_AceitoEmRecebimentoDinheiro") IsNot DBNull.Value Then
                    Me.IcAceitoEmRecebimentoDinheiro = reader.Item("Ic_AceitoEmRecebimentoDinheiro")
                Else
                    Me.IcAceitoEmRecebimentoDinheiro = False
                End If
                If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = reader.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                ' A DBNull column becomes -1, matching the empty value that Limpar uses. Every
                ' other DBNull column becomes 0 or False.
                If reader.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                    Me.NoBDFezAtualizacao = reader.Item("No_BDFezAtualizacao")
                Else
                    Me.NoBDFezAtualizacao = -1
                End If
                If reader.Item("No_RegraAcumulo") IsNot DBNull.Value Then
                    Me.NoRegraAcumulo = reader.Item("No_RegraAcumulo")
                Else
                    Me.NoRegraAcumulo = 0
                End If
                If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = reader.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            ' The setters above raise the flag while loading, so it is cleared afterwards to make
            ' a freshly loaded object report no change.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing the reader in Finally releases it whether the read succeeds or throws.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

    End Sub
#End Region

#Region "Persistência"

    ''' <summary>
    ''' Incluindo always inserts and Alterando always updates. Any other mode asks the DAL whether
    ''' the key pair exists and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else
                ' On this fallback path _validar does not compare checksums, since that check
                ' requires NoEdicaoObjeto to be Alterando.
                Dim dal As IParametroProgramaFidelidadeAdministradoraDAL
                dal = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdProgramaFidelidadeAdministradora) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try


    End Sub
    ''' <summary>
    ''' _validar runs before the DAL insert, so a validation error prevents the write.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try

            Dim dal As IParametroProgramaFidelidadeAdministradoraDAL
            dal = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL
            _validar()

            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' _validar runs first, so a checksum mismatch throws before the extra read that
    ''' _registroFoiAlterado performs.
    ''' </summary>
    Friend Function _alterar()
        Try

            _validar()

            Dim dal As IParametroProgramaFidelidadeAdministradoraDAL
            dal = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL
            ' When the reloaded row matches every compared field, the update is skipped.
            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim dal As IParametroProgramaFidelidadeAdministradoraDAL
            dal = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL

            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdProgramaFidelidadeAdministradora)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Clones this object, reloads the clone by both keys and returns True when _objetoEIgual finds
    ''' a difference. Example: IcAceitoEmRecebimentoCheque is True here but False in the database.
    ''' The clone starts True, _consultar sets it to False, and the comparison fails, so the result
    ''' is True. If no row exists, the clone keeps the copied values and the result is False. A zero
    ''' key makes the clone's _consultar throw.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim objConsulta As ParametroProgramaFidelidadeAdministradoraBO = _clonarObjeto()
        objConsulta._consultar()

        Return Not _objetoEIgual(objConsulta)

    End Function
    ''' <summary>
    ''' Copies the keys and the nine data fields, including NoBDFezAtualizacao. NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando are not copied. The clone shares this object's
    ''' BancoDeDados.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroProgramaFidelidadeAdministradoraBO
        Dim objClone As New ParametroProgramaFidelidadeAdministradoraBO(Me.BDados)

        With objClone
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProgramaFidelidadeAdministradora = Me.CdProgramaFidelidadeAdministradora
            .IcAceitoEmRecebimentoCartaoPOS = Me.IcAceitoEmRecebimentoCartaoPOS
            .IcAceitoEmRecebimentoCartaoTEF = Me.IcAceitoEmRecebimentoCartaoTEF
            .IcAceitoEmRecebimentoCheque = Me.IcAceitoEmRecebimentoCheque
            .IcAceitoEmRecebimentoDinheiro = Me.IcAceitoEmRecebimentoDinheiro
            .NoRegraAcumulo = Me.NoRegraAcumulo
            .IcSincronizado = Me.IcSincronizado
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
        End With
        Return objClone
    End Function
    ''' <summary>
    ''' Compares both keys, the four IcAceitoEmRecebimento flags, NoRegraAcumulo and IcSincronizado,
    ''' returning False at the first difference. NoBDFezAtualizacao and NoCheckSum are not compared.
    ''' As a result, a difference in NoBDFezAtualizacao alone, such as 3 here against -1 stored,
    ''' gives True, and _alterar sends no update.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ParametroProgramaFidelidadeAdministradoraBO As ParametroProgramaFidelidadeAdministradoraBO) As Boolean
        With ParametroProgramaFidelidadeAdministradoraBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdProgramaFidelidadeAdministradora <> Me.CdProgramaFidelidadeAdministradora Then Return False
            If .IcAceitoEmRecebimentoCartaoPOS <> Me.IcAceitoEmRecebimentoCartaoPOS Then Return False
            If .IcAceitoEmRecebimentoCartaoTEF <> Me.IcAceitoEmRecebimentoCartaoTEF Then Return False
            If .IcAceitoEmRecebimentoCheque <> Me.IcAceitoEmRecebimentoCheque Then Return False
            If .IcAceitoEmRecebimentoDinheiro <> Me.IcAceitoEmRecebimentoDinheiro Then Return False
            If .NoRegraAcumulo <> Me.NoRegraAcumulo Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False

        End With

        Return True
    End Function

    ''' <summary>
    ''' Retorna o proximo identificador para o objeto
    ''' </summary>
    ''' <param name="dal">Objeto de acesso ao banco para uso do contexto transacional se necessário</param>
    ''' <returns>O proximo numero de identificador para o objeto</returns>
    Private Function _consultarIdentificadorParametroProgramaFidelidadeAdministradora(ByRef dal As IParametroProgramaFidelidadeAdministradoraDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region "Validação"
    ''' <summary>
    ''' Returns without checks while IcSincronizando is True.
    ''' </summary>
    Private Sub _validar()

        Dim dalParametroProgramaFidelidadeAdministradora As IParametroProgramaFidelidadeAdministradoraDAL
        dalParametroProgramaFidelidadeAdministradora = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL
        Dim listaDeErros As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False
        Dim noCheckSumBase As Int32

        If Me.IcSincronizando Then Exit Sub

        ' Reads the stored checksum for the key pair. For example, loaded 12 against stored 13
        ' adds one error under the name CdParametroProgramaFidelidadeAdministradora, and the
        ' method then throws.
        If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando Then
            noCheckSumBase = dalParametroProgramaFidelidadeAdministradora._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdProgramaFidelidadeAdministradora)

            If noCheckSumBase <> Me.NoCheckSum Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdParametroProgramaFidelidadeAdministradora", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        ' The exception message includes only CdPessoaUsuaria, not
        ' CdProgramaFidelidadeAdministradora. The individual errors are carried in listaDeErros.
        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, listaDeErros)
        End If

    End Sub
#End Region

#Region "Relacionamento"
    ''' <summary>
    ''' Uses this object's CdPessoaUsuaria together with the program code passed by the caller, not
    ''' this object's CdProgramaFidelidadeAdministradora. It returns whatever value the DAL reports
    ''' and changes no property.
    ''' </summary>
    Friend Function _consultarRegraAcumulo(ByVal CdProgramaFidelidadeAdministradora As Int32) As Int32
        Dim dalFON As IParametroProgramaFidelidadeAdministradoraDAL
        dalFON = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL

        Return dalFON._consultarRegraAcumulo(Me.BDados, Me.CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)
    End Function
#End Region

End Class
