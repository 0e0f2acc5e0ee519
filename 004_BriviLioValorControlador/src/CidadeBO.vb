' Holds one city record (CdCidade, CdCidadeIBGE, CdUF, NmCidade, CdEpInicial, CdEpFinal and sync
' and checksum fields) and moves it to and from storage through an ICidadeDAL that FabricaDeDados
' creates for each operation. Tracked setters raise a change flag only when a value differs, and
' _consultar clears it after loading. _salvar chooses insert or update from NoEdicaoObjeto or from
' whether CdCidade exists. _validar gathers errors into one ErroValidacaoException, and _alterar
' writes only when a freshly loaded copy differs from this object on the compared fields.
Imports BriviLio.Valor.Comum

Public Class CidadeBO

#Region "Declaração de variáveis"
    Private _conexao As Data.Common.DbConnection
    Private _cdCidade As Int32
    Private _cdCidadeIBGE As Int32
    Private _cdEpFinal As String
    Private _cdEpInicial As String
    Private _cdUF As Int32
    ''' <summary>
    ''' Part of the record: loaded, copied, compared and change-tracked. This is separate from
    ''' _icSincronizando, which is only stored.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _nmCidade As String
    Private _noAtualizacao As Int32
    ''' <summary>
    ''' Defaults to -1, not 0, both in Limpar and when the stored column is null.
    ''' </summary>
    Private _noBDFezAtualizacao As Int32
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
#End Region

#Region "Declaração de Variáveis 'Internal'..."
    ''' <summary>
    ''' Set by the tracked setters, cleared at the end of _consultar and read by FoiAtualizado.
    ''' Limpar does not reset it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Checks every rule before throwing, so the caller gets all failures together. Errors are
    ''' reported under the name "IdCidade", although the property is CdCidade.
    ''' </summary>
    Private Sub _validar()
        Dim _CidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()
        Dim lstExcecoes As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        ' In Alterar mode, the checksum stored for CdCidade must equal the one loaded by
        ' _consultar. For example, a loaded value of 3 against a stored 4 is rejected.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

            If _
                Not _CidadeDAL._obterNoCheckSum(BDados, Me.CdCidade) = Me.NoCheckSum _
            Then
                lstExcecoes.Add( _
                    New ExceptionValidacaoVO("IdCidade", _
                        "Esta alteração não é permitido pois o registro esta desatualizado " & _
                        "'Obtenha uma nova pesquisa antes de alteralo'" _
                    ) _
                )
                icErro = True
            End If
        End If


        'Id Cidade
        If CdCidade = 0 Then
            ' The key is never generated in this class, so an insert or update with CdCidade 0
            ' always fails here.
            lstExcecoes.Add( _
                New ExceptionValidacaoVO("IdCidade", _
                    "Obrigatório" _
                ) _
            )
            icErro = True
        End If

        ' The message holds CdCidade, so a missing key yields "Erro na validação da 0".
        If icErro Then
            Throw New ErroValidacaoException( _
                String.Format("Erro na validação da {0}", CdCidade.ToString), _
                Nothing, _
                lstExcecoes _
            )
        End If

    End Sub

#End Region

#Region "Construtor da Classe"
    ''' <summary>
    ''' Only stores the BancoDeDados. Strings start as Nothing, numbers as 0 and NoBDFezAtualizacao
    ''' as 0 until Limpar or _consultar sets it to -1.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"
    ''' <summary>
    ''' CdCidade is the key used by _consultar, _excluir, the existence check and the checksum
    ''' lookup.
    ''' </summary>
    Public Property CdCidade() As Int32
        Get
            Return _cdCidade
        End Get
        Set(ByVal value As Int32)
            If _cdCidade <> value Then
                _cdCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidadeIBGE() As Int32
        Get
            Return _cdCidadeIBGE
        End Get
        Set(ByVal value As Int32)
            If _cdCidadeIBGE <> value Then
                _cdCidadeIBGE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdEpFinal() As String
        Get
            Return _cdEpFinal
        End Get
        Set(ByVal value As String)
            If _cdEpFinal <> value Then
                _cdEpFinal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdEpInicial() As String
        Get
            Return _cdEpInicial
        End Get
        Set(ByVal value As String)
            If _cdEpInicial <> value Then
                _cdEpInicial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUF() As Int32
        Get
            Return _cdUF
        End Get
        Set(ByVal value As Int32)
            If _cdUF <> value Then
                _cdUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike IcSincronizando, this setter raises the change flag when the value differs.
    ''' </summary>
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

    Public Property NmCidade() As String
        Get
            Return _nmCidade
        End Get
        Set(ByVal value As String)
            If _nmCidade <> value Then
                _nmCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAtualizacao() As Int32
        Get
            Return _noAtualizacao
        End Get
        Set(ByVal value As Int32)
            If _noAtualizacao <> value Then
                _noAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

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
    ''' Loaded from No_CheckSum by _consultar and checked in _validar. It is not change-tracked and
    ''' not compared by _objetoEIgual.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the _salvar path and whether _validar compares checksums.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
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

    ''' <summary>
    ''' Writable, with the same effect as DefinirBDados.
    ''' </summary>
    Public Property BDados() As BancoDeDados


        Get
            Return _BDados
        End Get

        Set(ByVal value As BancoDeDados)
            _BDados = value
        End Set
    End Property

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Writes the fields directly, so the change flag keeps its value. NoEdicaoObjeto,
    ''' IcSincronizando and BDados are kept.
    ''' </summary>
    Public Sub Limpar()

        'Limpa o objeto
        _cdCidade = 0
        _cdCidadeIBGE = 0
        _cdEpFinal = String.Empty
        _cdEpInicial = String.Empty
        _cdUF = 0
        _icSincronizado = False
        _nmCidade = String.Empty
        _noAtualizacao = 0
        ' -1 matches the value _consultar uses for a null No_BDFezAtualizacao, so a cleared object
        ' and a loaded null agree.
        _noBDFezAtualizacao = -1
        _noCheckSum = 0

    End Sub

    Public Function FoiAtualizado() As Boolean

        'Retorna se foi atualizado 
        Return _icFoiAtualizado

    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub

    ''' <summary>
    ''' Needs a nonzero CdCidade. If no row is found, the fields stay as they were and the flag is
    ''' still cleared. The reader is closed in Finally.
    ''' </summary>
    Friend Sub _consultar()

        'Verifica se tem registro a ser pesquisado
        If Me.CdCidade = 0 Then Throw New Exception("Erro na consulta da Cidade, não foi informado o código para pesquisa")

        'Cria uma nova instacia TP DAL
        Dim dal As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()

        'Zera a variavel
        Dim reader As Data.Common.DbDataReader = Nothing

        Try

            'Tenta Pesquisar o registro
            reader = dal._consultar(BDados, Me.CdCidade, "")

            'Verifica se encontrou o registro no banco
            If reader.Read Then

                '	Campo Cd_Cidade
                If Not reader("Cd_Cidade") Is DBNull.Value Then
                    ' CType throws InvalidCastException if the column cannot convert. Assigning
                    ' Nothing to an Int32 stores 0, so a null key becomes 0.
                    Me.CdCidade = CType(reader("Cd_Cidade"), Int32)
                Else
                    Me.CdCidade = Nothing
                End If

                '	Campo Cd_CidadeIBGE
                If Not reader("Cd_CidadeIBGE") Is DBNull.Value Then
                    Me.CdCidadeIBGE = CType(reader("Cd_CidadeIBGE"), Int32)
                Else
                    Me.CdCidadeIBGE = Nothing
                End If

                '	Campo Cd_EpFinal
                If Not reader("Cd_EpFinal") Is DBNull.Value Then
                    Me.CdEpFinal = CType(reader("Cd_EpFinal"), String)
                Else
                    Me.CdEpFinal = String.Empty
                End If

                '	Campo Cd_EpInicial
                If Not reader("Cd_EpInicial") Is DBNull.Value Then
                    Me.CdEpInicial = CType(reader("Cd_EpInicial"), String)
                Else
                    Me.CdEpInicial = String.Empty
                End If

                '	Campo Cd_UF
                If Not reader("Cd_UF") Is DBNull.Value Then
                    Me.CdUF = CType(reader("Cd_UF"), Int32)
                Else
                    Me.CdUF = Nothing
                End If

                'Ic_Sincronizado
                If Not reader("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CType(reader("Ic_Sincronizado"), Boolean)
                Else
                    ' Nothing assigned to a Boolean is False, so a null Ic_Sincronizado loads as
                    ' not synchronised.
                    Me.IcSincronizado = Nothing
                End If

                '	Campo Nm_Cidade
                If Not reader("Nm_Cidade") Is DBNull.Value Then
                    Me.NmCidade = CType(reader("Nm_Cidade"), String)
                Else
                    Me.NmCidade = String.Empty
                End If

                '	Campo No_Atualizacao
                If Not reader("No_Atualizacao") Is DBNull.Value Then
                    Me.NoAtualizacao = CType(reader("No_Atualizacao"), Int32)
                Else
                    Me.NoAtualizacao = Nothing
                End If

                '	Campo No_BDFezAtualizacao
                If Not reader("No_BDFezAtualizacao") Is DBNull.Value Then
                    Me.NoBDFezAtualizacao = CType(reader("No_BDFezAtualizacao"), Int32)
                Else
                    ' Null maps to -1 here, while other integer columns map to 0.
                    Me.NoBDFezAtualizacao = -1
                End If

                If Not reader("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(reader("No_CheckSum"), Int32)
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Loaded values now count as unchanged, so FoiAtualizado is False until a setter
            ' changes a tracked field.
            _icFoiAtualizado = False

        Catch ex As Exception

            'Estoura a exessão
            Throw ex

        Finally

            'Verifica se o reader esta nullo
            If Not reader Is Nothing Then

                'Fecha o reader
                reader.Close()

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Exceptions from the chosen operation pass through to the caller.
    ''' </summary>
    Friend Sub _salvar()

        'Salva
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then

                _incluir()

            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

                _alterar()

            Else

                'Consulta o objeto pois o pai ou rotina do programa não informou o tipo de uso desse objeto
                Dim _cidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()

                ' With no edit mode given, the existence of CdCidade in storage decides between
                ' update and insert.
                If _cidadeDAL._existe(BDados, Me.CdCidade) Then
                    _alterar()
                Else : _incluir()
                End If
            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Unlike BDBO, no key is obtained here, so CdCidade must already be set or _validar rejects
    ''' it.
    ''' </summary>
    Friend Function _incluir() As Int32

        Try

            'Cria uma nova instacia TP DAL
            Dim _cidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()

            ' Validation happens before the insert, so an invalid record is never passed to
            ' _cidadeDAL._incluir.
            _validar()


            'Tenta incluir o novo registro
            _cidadeDAL._incluir(BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' No value is returned explicitly, so callers receive Nothing.
    ''' </summary>
    Friend Function _alterar() As Object

        Try

            ' Runs before the comparison, so a stale checksum fails even when nothing changed.
            _validar()

            'Cria uma nova instacia TP DAL
            Dim _cidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()

            ' Writes only when the stored row differs on a compared field. Otherwise nothing is
            ' sent.
            If _registroFoiAlterado() Then
                'Tenta alterar o registro
                _cidadeDAL._alterar(BDados, Me)
            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Deletes by CdCidade without validation or an existence check.
    ''' </summary>
    Friend Sub _excluir()

        Try
            'Cria uma nova instacia TP DAL
            Dim _cidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()

            'Tenta excluir o registro
            _cidadeDAL._excluir(BDados, Me.CdCidade)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' A copy of this object is reloaded from storage with the same CdCidade and compared with this
    ''' object. If the row is missing, the copy keeps this object's values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        '	Clona Objeto
        Dim objetoBanco As CidadeBO = _clonarObjeto()

        '	Consulta objeto
        objetoBanco._consultar()

        '	Verifica se objAtual = objBanco
        Return Not _objetoEIgual(objetoBanco)

    End Function

    ''' <summary>
    ''' The copy gets this object's BDados and values through its setters. _consultar on the copy
    ''' then replaces them with the stored row.
    ''' </summary>
    Friend Function _clonarObjeto() As CidadeBO
        '	Instância novo objeto
        Dim objetoNovo As New CidadeBO(BDados)

        '	Passa valores
        With objetoNovo

            '	Cd_Cidade
            .CdCidade = Me.CdCidade

            '	Cd_CidadeIBGE
            .CdCidadeIBGE = Me.CdCidadeIBGE

            '	Cd_EpFinal
            .CdEpFinal = Me.CdEpFinal

            '	Cd_EpInicial
            .CdEpInicial = Me.CdEpInicial

            '	Cd_UF
            .CdUF = Me.CdUF

            'Ic_Sincronizado
            .IcSincronizado = Me.IcSincronizado

            '	Nm_Cidade
            .NmCidade = Me.NmCidade

            '	No_Atualizacao
            .NoAtualizacao = Me.NoAtualizacao

            '	No_BDFezAtualizacao
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao

        End With

        ' NoCheckSum and NoEdicaoObjeto are not copied, so the copy starts with 0 and the default
        ' mode.
        Return objetoNovo

    End Function

    ''' <summary>
    ''' Compares CdCidade, CdCidadeIBGE, CdEpFinal, CdEpInicial, CdUF, IcSincronizado and NmCidade,
    ''' returning False at the first difference.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal CidadeBO As CidadeBO) As Boolean

        '	esObjeto = objAtual
        With CidadeBO

            '	Cd_Cidade
            If .CdCidade <> CdCidade Then Return False

            '	Cd_CidadeIBGE
            If .CdCidadeIBGE <> CdCidadeIBGE Then Return False

            '	Cd_EpFinal
            If .CdEpFinal <> CdEpFinal Then Return False

            '	Cd_EpInicial
            If .CdEpInicial <> CdEpInicial Then Return False

            '	Cd_UF
            If .CdUF <> CdUF Then Return False

            'Ic_Sincronizado
            If .IcSincronizado <> IcSincronizado Then Return False

            '	Nm_Cidade
            If .NmCidade <> NmCidade Then Return False

        End With

        ' Reached only when all seven compared fields match.
        Return True

    End Function

    ''' <summary>
    ''' Returns whatever identifier the DAL's _consultarIdentificador gives for the current
    ''' BancoDeDados.
    ''' </summary>
    Private Function _consultarIdentificadorCidade(ByRef dal As ICidadeDAL) As Int32


        'Entende-se que chegou aqui, então é inclusao, deve ser consultado o identificador da Cidade
        Return dal._consultarIdentificador(BDados)

    End Function

#End Region

End Class
