' Holds one tank row, keyed by CdPessoaUsuaria and NoTanque, and moves it to and from the database
' through the DAL that FabricaDeDados supplies. Tracked setters raise _icFoiAtualizado only on
' real changes, and _consultar clears the flag after loading. _salvar chooses insert or update
' from NoEdicaoObjeto, or from a key lookup when no mode is set. Before writing, _validar checks
' the required keys and, in update mode, compares the stored NoCheckSum with the one this object
' holds. _alterar then writes only when a reloaded clone differs, and BDados must be set before
' any database call.
Imports BriviLio.Valor.Comum.Enumerador

Public Class TanqueBO

    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get

        Set(ByVal value As Integer)
            ' Tracked setters raise the flag only when the new value differs from the one held.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdProduto As Integer
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get

        Set(ByVal value As Integer)
            If _cdProduto <> value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdSisTubulacao As Byte
    Public Property CdSisTubulacao() As Byte
        Get
            Return _cdSisTubulacao
        End Get

        Set(ByVal value As Byte)
            If _cdSisTubulacao <> value Then
                _cdSisTubulacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icAtivo As Boolean
    Public Property IcAtivo() As Boolean
        Get
            Return _icAtivo
        End Get

        Set(ByVal value As Boolean)
            If _icAtivo <> value Then
                _icAtivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icSincronizado As Boolean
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

    Private _noChecksumPAF As Integer
    Public Property NoChecksumPAF() As Integer
        Get
            Return _noChecksumPAF
        End Get

        Set(ByVal value As Integer)
            If _noChecksumPAF <> value Then
                _noChecksumPAF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' NoTanque is a Byte, so tank numbers run from 0 to 255, and _consultar and _validar both
    ''' treat 0 as missing.
    ''' </summary>
    Private _noTanque As Byte
    Public Property NoTanque() As Byte
        Get
            Return _noTanque
        End Get

        Set(ByVal value As Byte)
            If _noTanque <> value Then
                _noTanque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtCapacidade As Decimal
    Public Property QtCapacidade() As Decimal
        Get
            Return _qtCapacidade
        End Get

        Set(ByVal value As Decimal)
            If _qtCapacidade <> value Then
                _qtCapacidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' QtEstoque is a Double, unlike QtCapacidade, and _objetoEIgual compares it exactly, so a
    ''' difference in the last digits counts as a change and triggers an update.
    ''' </summary>
    Private _qtEstoque As Double
    Public Property QtEstoque() As Double
        Get
            Return _qtEstoque
        End Get

        Set(ByVal value As Double)
            If _qtEstoque <> value Then
                _qtEstoque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _tpMedidaTanque As Byte
    Public Property TpMedidaTanque() As Byte
        Get
            Return _tpMedidaTanque
        End Get

        Set(ByVal value As Byte)
            If _tpMedidaTanque <> value Then
                _tpMedidaTanque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _nmProduto As String
    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get

        Set(ByVal value As String)
            ' VB treats Nothing and an empty string as equal here, so switching between them
            ' raises no flag.
            If _nmProduto <> value Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Untracked, not cloned and not compared. It is the value that _validar checks against the
    ''' database in update mode, so it has to hold the loaded value for an update to pass.
    ''' </summary>
    Private _noCheckSum As Integer
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get

        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Selects the _salvar path and decides whether _validar runs the checksum comparison.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get

        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' While True, _validar returns before any check, including the checksum comparison.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get

        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Raised by the tracked setters and cleared after _consultar; Limpar leaves it untouched.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Private _idConexaoCarregada As Integer

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Resets all twelve row fields to 0, False or an empty name without the setters; edit mode,
    ''' sync mode and BDados keep their values.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _cdSisTubulacao = Nothing
        _icAtivo = Nothing
        _icSincronizado = Nothing
        _noChecksumPAF = Nothing
        _noTanque = Nothing
        _qtCapacidade = Nothing
        _qtEstoque = Nothing
        _tpMedidaTanque = Nothing
        _nmProduto = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Both key parts must be non-zero, because comparing a Byte or Integer with Nothing means
        ' comparing it with 0. Tank 0 therefore throws here.
        If ((CdPessoaUsuaria = Nothing) OrElse NoTanque = Nothing) Then
            Throw New Exception("Erro na consulta da Tanque, não foi informado o código para pesquisa")
        End If

        Dim _dal As ITanqueDAL = FabricaDeDados.FabricarTanqueDAL()
        Dim dr As Common.DbDataReader = Nothing

        Try

            dr = _dal._consultar(BDados, CdPessoaUsuaria, NoTanque, 0, -1)

            ' Only the first row returned is applied. With no row, the properties keep their
            ' values while the flag is still cleared.
            If dr.Read = True Then

                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    ' The setters run for each column, so the flag may rise during the load; the
                    ' reset after the block undoes it.
                    Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    ' A database null becomes the type default: 0, False or an empty product name.
                    Me.CdPessoaUsuaria = Nothing
                End If
                If dr("Cd_Produto") IsNot DBNull.Value Then
                    Me.CdProduto = dr("Cd_Produto")
                Else
                    Me.CdProduto = Nothing
                End If
                If dr("Cd_SisTubulacao") IsNot DBNull.Value Then
                    Me.CdSisTubulacao = dr("Cd_SisTubulacao")
                Else
                    Me.CdSisTubulacao = Nothing
                End If
                If dr("Ic_Ativo") IsNot DBNull.Value Then
                    Me.IcAtivo = dr("Ic_Ativo")
                Else
                    Me.IcAtivo = Nothing
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If dr("No_ChecksumPAF") IsNot DBNull.Value Then
                    Me.NoChecksumPAF = dr("No_ChecksumPAF")
                Else
                    Me.NoChecksumPAF = Nothing
                End If
                If dr("No_Tanque") IsNot DBNull.Value Then
                    Me.NoTanque = dr("No_Tanque")
                Else
                    Me.NoTanque = Nothing
                End If
                If dr("Qt_Capacidade") IsNot DBNull.Value Then
                    Me.QtCapacidade = dr("Qt_Capacidade")
                Else
                    Me.QtCapacidade = Nothing
                End If
                If dr("Qt_Estoque") IsNot DBNull.Value Then
                    Me.QtEstoque = dr("Qt_Estoque")
                Else
                    Me.QtEstoque = Nothing
                End If
                If dr("Tp_MedidaTanque") IsNot DBNull.Value Then
                    Me.TpMedidaTanque = dr("Tp_MedidaTanque")
                Else
                    Me.TpMedidaTanque = Nothing
                End If
                If dr("Nm_Produto") IsNot DBNull.Value Then
                    Me.NmProduto = dr("Nm_Produto")
                Else
                    Me.NmProduto = String.Empty
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If
            End If

            _icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally

            ' Closes the reader on every exit; dr is still Nothing when the DAL call failed.
            If Not dr Is Nothing Then
                dr.Close()
            End If

        End Try

    End Sub

    Friend Sub _salvar()

        Try

            ' Modes are tested first and each returns at once; only another mode falls through to
            ' the key lookup.
            If Me.NoEdicaoObjeto = TipoEdicao.EdicaoNovoObjeto Then
                _incluir()
                Return
            End If

            If Me.NoEdicaoObjeto = TipoEdicao.EdicaoAlterar Then

                'determinar se deve somente atualizar o registro 
                'deve-se conferir se o objeto não foi alterado no banco de dados antes de realizar a alteração
                _alterar()
                Return
            End If

            'se o método do objeto não for definido,
            'o sistema deve escolher entre atualizar os dados ou criar um novo registro
            Dim _dal = FabricaDeDados.FabricarTanqueDAL
            ' With no explicit mode, an existing key pair leads to _alterar and a missing one to
            ' _incluir. NoEdicaoObjeto is then not EdicaoAlterar, so _validar skips the checksum
            ' comparison on this path.
            If _dal._existe(BDados, CdPessoaUsuaria, NoTanque) Then


                _alterar()
            Else
                _incluir()
            End If
        Catch ex As Exception

            Throw ex
        End Try

    End Sub

    Friend Function _incluir() As Integer

        Try
            ' No identifier is fetched here: NoTanque must already be set, or _validar rejects it
            ' as missing.
            Dim _dal As ITanqueDAL = FabricaDeDados.FabricarTanqueDAL()


            'valida os dados e bloqueia caso algo esteja errado
            _validar()

            _dal._incluir(BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try


    End Function

    Friend Function _alterar()

        Try

            ' Validation runs first, so a checksum mismatch or a missing key throws before the
            ' stored row is reloaded.
            _validar()
            Dim _dal As ITanqueDAL = FabricaDeDados.FabricarTanqueDAL()

            ' Writes only when the stored row differs in one of the ten compared fields; otherwise
            ' nothing is sent.
            If _registroFoiAlterado() Then
                _dal._alterar(BDados, Me)
            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    Friend Sub _excluir()

        Try

            Dim _dal As ITanqueDAL = FabricaDeDados.FabricarTanqueDAL()
            ' Deletes by the key pair without validation.
            _dal._excluir(BDados, Me.CdPessoaUsuaria, Me.NoTanque)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean

        ' The clone keeps the key, so its reload fetches the stored row. A missing row leaves the
        ' copied values in place, which compare equal and skip the update.
        Dim _TanqueClone As TanqueBO = _clonarObjeto()
        _TanqueClone._consultar()

        Return Not _objetoEIgual(_TanqueClone)
    End Function

    Friend Function _clonarObjeto() As TanqueBO
        Dim _TanqueBO As TanqueBO

        ' Copies ten fields and leaves NmProduto and NoCheckSum at their defaults; the reload
        ' fills both, but neither is compared.
        _TanqueBO = New TanqueBO(BDados)
        With _TanqueBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .CdSisTubulacao = Me.CdSisTubulacao
            .IcAtivo = Me.IcAtivo
            .IcSincronizado = Me.IcSincronizado
            .NoChecksumPAF = Me.NoChecksumPAF
            .NoTanque = Me.NoTanque
            .QtCapacidade = Me.QtCapacidade
            .QtEstoque = Me.QtEstoque
            .TpMedidaTanque = Me.TpMedidaTanque
        End With

        Return _TanqueBO

    End Function

    Friend Function _objetoEIgual(TanqueBO As TanqueBO) As Boolean

        'Não é necessário alterar pois não há diferença entre o objeto do banco e o 
        With TanqueBO
            ' Stops at the first differing field, so NmProduto and NoCheckSum never cause an
            ' update.
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .CdProduto <> Me.CdProduto Then
                Return False
            ElseIf .CdSisTubulacao <> Me.CdSisTubulacao Then
                Return False
            ElseIf .IcAtivo <> Me.IcAtivo Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NoChecksumPAF <> Me.NoChecksumPAF Then
                Return False
            ElseIf .NoTanque <> Me.NoTanque Then
                Return False
            ElseIf .QtCapacidade <> Me.QtCapacidade Then
                Return False
            ElseIf .QtEstoque <> Me.QtEstoque Then
                Return False
            ElseIf .TpMedidaTanque <> Me.TpMedidaTanque Then
                Return False
            End If

        End With

        Return True

    End Function

    Private Function _consultarIdentificadorTanque(ByRef dal As ITanqueDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()

        Dim _dal = FabricaDeDados.FabricarTanqueDAL()

        Dim _listaErros As New List(Of ExceptionValidacaoVO)
        Dim _icErro As Boolean = False

        If Me.IcSincronizando = True Then
            Return
        End If

        ' Update mode requires the checksum now stored for this key to equal the one this object
        ' holds. For example, holding 120 while the database returns 121 reports the record as out
        ' of date, and the edit is refused until it is read again.
        If Me.NoEdicaoObjeto = TipoEdicao.EdicaoAlterar Then
            Dim noCheckSumBanco = _dal._obterNoCheckSum(BDados, CdPessoaUsuaria, NoTanque)
            If noCheckSumBanco <> Me.NoCheckSum Then
                _listaErros.Add(New ExceptionValidacaoVO("NoTanque", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _icErro = True
            End If
        End If

        ' All checks run before anything is thrown, so errors are reported together:
        ' CdPessoaUsuaria 0 with NoTanque 0 gives two entries.
        If CdPessoaUsuaria = Nothing Then
            _listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            _icErro = True
        End If
        If NoTanque = Nothing Then
            _listaErros.Add(New ExceptionValidacaoVO("NoTanque", "Obrigatório"))
            _icErro = True
        End If


        If _icErro Then
            ' The message carries the tank number, so a missing number reads as Tanque 0.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tanque {0}", Me.NoTanque.ToString()), Nothing, _listaErros)
        End If
    End Sub
End Class
