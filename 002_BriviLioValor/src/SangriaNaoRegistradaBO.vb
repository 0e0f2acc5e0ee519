''' <summary>
''' Holds one "sangria não registrada" record in memory, loads it from and writes it to the database
''' through an ISangriaNaoRegistradaDAL from FabricaDeDados, keyed by CdPessoaUsuaria plus
''' NoSangriaNaoRegistrada. Each data property setter raises a shared dirty flag only when the value
''' really changes, and _consultar clears that flag after loading so a fresh read starts clean.
''' _salvar picks insert or update from NoEdicaoObjeto, or asks the DAL whether the key exists when
''' neither is set. An update first clones the object, reloads the clone from the database and
''' compares the two field by field, so the DAL update runs only when stored and in-memory data
''' differ. Validation runs before every insert or update and is skipped while IcSincronizando is
''' set.
''' </summary>
Public Class SangriaNaoRegistradaBO

    Private _cdCaixa As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoRecebimento As Byte
    Private _cdTipoSangria As Integer
    Private _dtEmissao As DateTime
    Private _icSincronizado As Boolean
    Private _noColetaDeSangria As Integer
    Private _noIdentificacao As Integer
    Private _noLancamentoCaixaGeral As Integer
    Private _noSangriaNaoRegistrada As Integer
    Private _vlSangria As Decimal
    Private _cdCaixaOrigem As Integer
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the path taken by _salvar: Incluir inserts, Alterar updates, and any other value
    ''' makes _salvar check the key's existence first.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once; unlike the data fields, changing it does not touch
    ''' _icFoiAtualizado.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag, raised by the data property setters and cleared only at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' The connection object is kept by reference and handed to every DAL call, so clones made by
    ''' _clonarObjeto work on the same connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdCaixa As Integer
        Get
            Return _cdCaixa
        End Get
        Set(ByVal value As Integer)
            ' Assigning the same value leaves the dirty flag as it was, so only real changes mark
            ' the object; the other data setters follow the same pattern.
            If _cdCaixa <> value Then
                _cdCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoRecebimento As Byte
        Get
            Return _cdTipoRecebimento
        End Get
        Set(ByVal value As Byte)
            If _cdTipoRecebimento <> value Then
                _cdTipoRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoSangria As Integer
        Get
            Return _cdTipoSangria
        End Get
        Set(ByVal value As Integer)
            If _cdTipoSangria <> value Then
                _cdTipoSangria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtEmissao As DateTime
        Get
            Return _dtEmissao
        End Get
        Set(ByVal value As DateTime)
            If _dtEmissao <> value Then
                _dtEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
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

    Public Property NoColetaDeSangria As Integer
        Get
            Return _noColetaDeSangria
        End Get
        Set(ByVal value As Integer)
            If _noColetaDeSangria <> value Then
                _noColetaDeSangria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoIdentificacao As Integer
        Get
            Return _noIdentificacao
        End Get
        Set(ByVal value As Integer)
            If _noIdentificacao <> value Then
                _noIdentificacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLancamentoCaixaGeral As Integer
        Get
            Return _noLancamentoCaixaGeral
        End Get
        Set(ByVal value As Integer)
            If _noLancamentoCaixaGeral <> value Then
                _noLancamentoCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSangriaNaoRegistrada As Integer
        Get
            Return _noSangriaNaoRegistrada
        End Get
        Set(ByVal value As Integer)
            If _noSangriaNaoRegistrada <> value Then
                _noSangriaNaoRegistrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlSangria As Decimal
        Get
            Return _vlSangria
        End Get
        Set(ByVal value As Decimal)
            If _vlSangria <> value Then
                _vlSangria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCaixaOrigem As Integer
        Get
            Return _cdCaixaOrigem
        End Get
        Set(ByVal value As Integer)
            If _cdCaixaOrigem <> value Then
                _cdCaixaOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are written without raising the dirty
            ' flag, and none of the three is copied or compared when checking for changes.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the thirteen stored fields to their type defaults (0, False, DateTime.MinValue) but
    ''' leaves the dirty flag, NoEdicaoObjeto, IcSincronizando and BDados unchanged.
    ''' </summary>
    Public Sub Limpar()
        _cdCaixa = Nothing
        _cdPessoaUsuaria = Nothing
        _cdTipoRecebimento = Nothing
        _cdTipoSangria = Nothing
        _dtEmissao = Nothing
        _icSincronizado = Nothing
        _noColetaDeSangria = Nothing
        _noIdentificacao = Nothing
        _noLancamentoCaixaGeral = Nothing
        _noSangriaNaoRegistrada = Nothing
        _vlSangria = Nothing
        _cdCaixaOrigem = Nothing
        _noCheckSum = Nothing

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Lets a caller swap the connection after construction, for example when a record must be read
    ''' or written through another database.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Comparing an Integer with Nothing tests for 0, so a key part equal to 0 counts as not
        ' informed and the query is never sent.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.NoSangriaNaoRegistrada = Nothing Then
            Throw New Exception("Erro na consulta da SangriaNaoRegistrada, não foi informado o código para pesquisa")
        End If

        ' The DAL takes its filters by position; only the user code and the record number are
        ' passed, with zeros and Nothing in the other slots.
        Dim DAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL()
        Dim Ds As Data.Common.DbDataReader = Nothing

        Try
            'Executa a consulta no banco
            Ds = DAL._consultar(Me.BDados, 0, Me.CdPessoaUsuaria, 0, 0, Nothing, Nothing, 0, 0, 0, Me.NoSangriaNaoRegistrada)

            ' Only the first row is read. If none comes back, the fields keep their current values
            ' and the method still clears the dirty flag.
            If Ds.Read() Then
                ' Each DBNull column becomes the property's type default, e.g. a null Dt_Emissao
                ' becomes DateTime.MinValue and a null Vl_Sangria becomes 0.
                If Not Ds("Cd_Caixa") Is DBNull.Value Then
                    Me.CdCaixa = Ds("Cd_Caixa")
                Else
                    Me.CdCaixa = Nothing
                End If
                If Not Ds("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = Ds("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not Ds("Cd_TipoRecebimento") Is DBNull.Value Then
                    Me.CdTipoRecebimento = Ds("Cd_TipoRecebimento")
                Else
                    Me.CdTipoRecebimento = Nothing
                End If
                If Not Ds("Cd_TipoSangria") Is DBNull.Value Then
                    Me.CdTipoSangria = Ds("Cd_TipoSangria")
                Else
                    Me.CdTipoSangria = Nothing
                End If
                If Not Ds("Dt_Emissao") Is DBNull.Value Then
                    Me.DtEmissao = Ds("Dt_Emissao")
                Else
                    Me.DtEmissao = Nothing
                End If
                If Not Ds("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = Ds("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not Ds("No_ColetaDeSangria") Is DBNull.Value Then
                    Me.NoColetaDeSangria = Ds("No_ColetaDeSangria")
                Else
                    Me.NoColetaDeSangria = Nothing
                End If
                If Not Ds("No_Identificacao") Is DBNull.Value Then
                    Me.NoIdentificacao = Ds("No_Identificacao")
                Else
                    Me.NoIdentificacao = Nothing
                End If
                If Not Ds("No_LancamentoCaixaGeral") Is DBNull.Value Then
                    Me.NoLancamentoCaixaGeral = Ds("No_LancamentoCaixaGeral")
                Else
                    Me.NoLancamentoCaixaGeral = Nothing
                End If
                If Not Ds("No_SangriaNaoRegistrada") Is DBNull.Value Then
                    Me.NoSangriaNaoRegistrada = Ds("No_SangriaNaoRegistrada")
                Else
                    Me.NoSangriaNaoRegistrada = Nothing
                End If
                If Not Ds("Vl_Sangria") Is DBNull.Value Then
                    Me.VlSangria = Ds("Vl_Sangria")
                Else
                    Me.VlSangria = Nothing
                End If
                If Not Ds("Cd_CaixaOrigem") Is DBNull.Value Then
                    Me.CdCaixaOrigem = Ds("Cd_CaixaOrigem")
                Else
                    Me.CdCaixaOrigem = Nothing
                End If
                If Not Ds("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = Ds("No_CheckSum")
                Else
                    ' Zero here is the same value Nothing would give for an Integer.
                    Me.NoCheckSum = 0
                End If
            End If

            ' The property assignments above raised the dirty flag; clearing it afterwards makes a
            ' freshly loaded object report no changes.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure, so an exception does not leave the
            ' data reader open.
            If Not Ds Is Nothing Then
                Ds.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim DAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL()
                ' Neither insert nor update was requested, so the key decides: an existing row is
                ' updated and a missing one inserted.
                If DAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoSangriaNaoRegistrada) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim DAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL()
            ' A record number of 0 means none was assigned yet, so a new identifier is fetched
            ' from the DAL before validating and inserting.
            If Me.NoSangriaNaoRegistrada = Nothing Then
                Me.NoSangriaNaoRegistrada = _consultarIdentificadorSangriaNaoRegistrada(DAL)
            End If

            ' Validation comes after the identifier is set, because the validation error message
            ' includes NoSangriaNaoRegistrada.
            _validar()

            DAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()
            Dim DAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL()

            ' The DAL update is skipped when the stored row already matches, which avoids
            ' rewriting unchanged data.
            If _registroFoiAlterado() Then
                DAL._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            'Exclui registro
            Dim DAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL()
            ' Deletion uses only the two key fields; the other properties do not need to be loaded
            ' first.
            DAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoSangriaNaoRegistrada)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the current key, and _consultar replaces its fields with the stored
        ' row. Example: VlSangria is 150 in memory and 100 in the database, the clone ends with
        ' 100, the comparison fails and True is returned. If no row is found, the clone keeps the
        ' in-memory values, so the result is False.
        Dim SangriaNaoRegistradaBO As SangriaNaoRegistradaBO = _clonarObjeto()
        SangriaNaoRegistradaBO._consultar()

        Return Not _objetoEIgual(SangriaNaoRegistradaBO)
    End Function

    Friend Function _clonarObjeto() As SangriaNaoRegistradaBO
        ' Copies the twelve data fields through the setters; NoCheckSum, NoEdicaoObjeto and
        ' IcSincronizando are not copied, and the clone shares the same BDados.
        Dim SangriaNaoRegistradaBO As SangriaNaoRegistradaBO = New SangriaNaoRegistradaBO(Me.BDados)
        With SangriaNaoRegistradaBO
            .CdCaixa = CdCaixa
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoRecebimento = CdTipoRecebimento
            .CdTipoSangria = CdTipoSangria
            .DtEmissao = DtEmissao
            .IcSincronizado = IcSincronizado
            .NoColetaDeSangria = NoColetaDeSangria
            .NoIdentificacao = NoIdentificacao
            .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
            .NoSangriaNaoRegistrada = NoSangriaNaoRegistrada
            .VlSangria = VlSangria
            .CdCaixaOrigem = CdCaixaOrigem
        End With
        Return SangriaNaoRegistradaBO
    End Function

    ''' <summary>
    ''' Compares the same twelve fields that _clonarObjeto copies and returns False at the first
    ''' difference; NoCheckSum is not part of equality.
    ''' </summary>
    Friend Function _objetoEIgual(SangriaNaoRegistradaBO As SangriaNaoRegistradaBO) As Boolean
        Dim s = SangriaNaoRegistradaBO
        If s.CdCaixa <> Me.CdCaixa Then
            Return False
        ElseIf s.CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
            Return False
        ElseIf s.CdTipoRecebimento <> Me.CdTipoRecebimento Then
            Return False
        ElseIf s.CdTipoSangria <> Me.CdTipoSangria Then
            Return False
        ElseIf s.DtEmissao <> Me.DtEmissao Then
            Return False
        ElseIf s.IcSincronizado <> Me.IcSincronizado Then
            Return False
        ElseIf s.NoColetaDeSangria <> Me.NoColetaDeSangria Then
            Return False
        ElseIf s.NoIdentificacao <> Me.NoIdentificacao Then
            Return False
        ElseIf s.NoLancamentoCaixaGeral <> Me.NoLancamentoCaixaGeral Then
            Return False
        ElseIf s.NoSangriaNaoRegistrada <> Me.NoSangriaNaoRegistrada Then
            Return False
        ElseIf s.VlSangria <> Me.VlSangria Then
            Return False
        ElseIf s.CdCaixaOrigem <> Me.CdCaixaOrigem Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the identifier the DAL produces for the given connection; _incluir uses it only when
    ''' no record number was set.
    ''' </summary>
    Private Function _consultarIdentificadorSangriaNaoRegistrada(ByRef dal As ISangriaNaoRegistradaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim DAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL()
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim temErro As Boolean = False
        ' During synchronization the checks are skipped entirely, so data arriving that way is
        ' stored as received.
        If Me.IcSincronizando Then
            Return
        End If
        ' The exception carries the collected ExceptionValidacaoVO list and names the record by
        ' its NoSangriaNaoRegistrada.
        If temErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.NoSangriaNaoRegistrada.ToString()), Nothing, erros)
        End If
    End Sub

End Class
