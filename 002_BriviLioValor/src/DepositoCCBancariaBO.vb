' Represents one deposit record and the calls that load, insert, update and delete it. The record
' is keyed by the pair CdDepositoCCBancaria and CdPessoaUsuaria, and each database call goes
' through an IDepositoCCBancariaDAL obtained from FabricaDeDados with the BancoDeDados this object
' holds. Each record property setter raises a shared changed flag when its value actually differs.
' _consultar fills the properties and clears that flag. _salvar chooses insert or update from
' NoEdicaoObjeto. On update, the checksum loaded by _consultar is checked in _validar, and the
' write is skipped when the stored row already matches.
Imports System.Data.Common

Public Class DepositoCCBancariaBO


    ''' <summary>
    ''' Record columns, each exposed through a property whose setter sets _icFoiAtualizado on a real
    ''' change.
    ''' </summary>
    Private _cdAgencia As Int32
    Private _cdBanco As Int32
    Private _cdConta As Int32
    Private _cdDepositoCCBancaria As Int32
    Private _cdPessoaUsuaria As Int32
    Private _dtLanPrevisto As DateTime
    Private _icSincronizado As Boolean
    Private _noLancamentoCaixaGeral As Int32
    Private _noLanCcBancaria As Int32
    Private _vlDepositoEmCheque As Decimal
    Private _vlDepositoEmDinheiro As Decimal
    Private _idLancamento As String
    Private _dtMovimento As DateTime

    ''' <summary>
    ''' Control state rather than record data: these setters do not touch _icFoiAtualizado, and
    ''' _objetoEIgual does not compare these fields.
    ''' </summary>
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new object starts unchanged; only
    ''' _consultar clears the flag again, and Limpar leaves it as it is.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Int32

    ''' <summary>
    ''' Field defaults apply until properties are set or _consultar runs, so both keys start at 0.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _icFoiAtualizado = Nothing
        _BDados = BDados
    End Sub

    Public Property CdAgencia() As Int32
        Get
            Return _cdAgencia
        End Get
        Set(ByVal value As Int32)
            ' The flag is raised only on a real change: setting CdAgencia from 5 to 5 leaves it
            ' alone, while 5 to 6 sets it.
            If _cdAgencia <> value Then
                _cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBanco() As Int32
        Get
            Return _cdBanco
        End Get
        Set(ByVal value As Int32)
            If _cdBanco <> value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConta() As Int32
        Get
            Return _cdConta
        End Get
        Set(ByVal value As Int32)
            If _cdConta <> value Then
                _cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdDepositoCCBancaria() As Int32
        Get
            Return _cdDepositoCCBancaria
        End Get
        Set(ByVal value As Int32)
            If _cdDepositoCCBancaria <> value Then
                _cdDepositoCCBancaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtLanPrevisto() As DateTime
        Get
            Return _dtLanPrevisto
        End Get
        Set(ByVal value As DateTime)
            If _dtLanPrevisto <> value Then
                _dtLanPrevisto = value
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

    Public Property NoLancamentoCaixaGeral() As Int32
        Get
            Return _noLancamentoCaixaGeral
        End Get
        Set(ByVal value As Int32)
            If _noLancamentoCaixaGeral <> value Then
                _noLancamentoCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLanCcBancaria() As Int32
        Get
            Return _noLanCcBancaria
        End Get
        Set(ByVal value As Int32)
            If _noLanCcBancaria <> value Then
                _noLanCcBancaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlDepositoEmCheque() As Decimal
        Get
            Return _vlDepositoEmCheque
        End Get
        Set(ByVal value As Decimal)
            If _vlDepositoEmCheque <> value Then
                _vlDepositoEmCheque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlDepositoEmDinheiro() As Decimal
        Get
            Return _vlDepositoEmDinheiro
        End Get
        Set(ByVal value As Decimal)
            If _vlDepositoEmDinheiro <> value Then
                _vlDepositoEmDinheiro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdLancamento() As String
        Get
            Return _idLancamento
        End Get
        Set(ByVal value As String)
            ' Visual Basic string comparison treats Nothing and String.Empty as equal, so changing
            ' IdLancamento between them neither stores the new value nor raises the flag.
            If _idLancamento <> value Then
                _idLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtMovimento() As DateTime
        Get
            Return _dtMovimento
        End Get
        Set(ByVal value As DateTime)
            If _dtMovimento <> value Then
                _dtMovimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            ' No change flag here, so loading the checksum does not mark the record as edited.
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

    ''' <summary>
    ''' Exposes the same connection object passed to the constructor or to DefinirBDados, and every
    ''' DAL call in this class uses it.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the record columns and the checksum to type defaults, with IdLancamento set to
    ''' String.Empty. Edit mode, the syncing flag, the connection and the changed flag are kept.
    ''' </summary>
    Public Sub Limpar()
        _cdAgencia = Nothing
        _cdBanco = Nothing
        _cdConta = Nothing
        _cdDepositoCCBancaria = Nothing
        _cdPessoaUsuaria = Nothing
        _dtLanPrevisto = Nothing
        _icSincronizado = Nothing
        _noLancamentoCaixaGeral = Nothing
        _noLanCcBancaria = Nothing
        _vlDepositoEmCheque = Nothing
        _vlDepositoEmDinheiro = Nothing
        _idLancamento = String.Empty
        _dtMovimento = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True once any record property setter has changed a value since construction or the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later loads and saves run against the new connection; the object's values are not reloaded.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the stored row for the current key pair into this object, overwriting its record
    ''' properties and checksum.
    ''' </summary>
    Friend Sub _consultar()


        ' Both key parts are required; a zero in either aborts before any database access.
        If CdDepositoCCBancaria = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New System.Exception("Erro na consulta da DepositoCCBancaria, não foi informado o código para pesquisa")
        End If

        Dim DAL As IDepositoCCBancariaDAL = FabricaDeDados.FabricarDepositoCCBancariaDAL()
        Dim dr As Common.DbDataReader = Nothing

        Try
            ' Only the two keys carry real values; the remaining arguments are Date.MinValue and
            ' zeros.
            dr = DAL._consultar(BDados, CdDepositoCCBancaria, CdPessoaUsuaria, Date.MinValue, Date.MinValue, 0, 0, 0, 0D, 0D)
            ' Only the first row is read. If nothing is found, the properties keep their prior
            ' values, yet the changed flag is still cleared below.
            If dr.Read Then

                ' DBNull becomes the type default (0, False, the default DateTime, or an empty
                ' IdLancamento), so a null column cannot be told apart from a stored zero
                ' afterwards.
                If dr("Cd_Agencia") IsNot DBNull.Value Then
                    Me.CdAgencia = CInt(dr("Cd_Agencia"))
                Else
                    Me.CdAgencia = Nothing
                End If
                If dr("Cd_Banco") IsNot DBNull.Value Then
                    Me.CdBanco = CInt(dr("Cd_Banco"))
                Else
                    Me.CdBanco = Nothing
                End If
                If dr("Cd_Conta") IsNot DBNull.Value Then
                    Me.CdConta = CInt(dr("Cd_Conta"))
                Else
                    Me.CdConta = Nothing
                End If
                If dr("Cd_DepositoCCBancaria") IsNot DBNull.Value Then
                    Me.CdDepositoCCBancaria = CInt(dr("Cd_DepositoCCBancaria"))
                Else
                    Me.CdDepositoCCBancaria = Nothing
                End If
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If dr("Dt_LanPrevisto") IsNot DBNull.Value Then
                    Me.DtLanPrevisto = CDate(dr("Dt_LanPrevisto"))
                Else
                    Me.DtLanPrevisto = Nothing
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If
                If dr("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                    Me.NoLancamentoCaixaGeral = CInt(dr("No_LancamentoCaixaGeral"))
                Else
                    Me.NoLancamentoCaixaGeral = Nothing
                End If
                If dr("No_LanCcBancaria") IsNot DBNull.Value Then
                    Me.NoLanCcBancaria = CInt(dr("No_LanCcBancaria"))
                Else
                    Me.NoLanCcBancaria = Nothing
                End If
                If dr("Vl_DepositoEmCheque") IsNot DBNull.Value Then
                    Me.VlDepositoEmCheque = CDec(dr("Vl_DepositoEmCheque"))
                Else
                    Me.VlDepositoEmCheque = Nothing
                End If
                If dr("Vl_DepositoEmDinheiro") IsNot DBNull.Value Then
                    Me.VlDepositoEmDinheiro = CDec(dr("Vl_DepositoEmDinheiro"))
                Else
                    Me.VlDepositoEmDinheiro = Nothing
                End If
                If dr("Id_Lancamento") IsNot DBNull.Value Then
                    Me.IdLancamento = CStr(dr("Id_Lancamento"))
                Else
                    Me.IdLancamento = String.Empty
                End If
                If dr("Dt_Movimento") IsNot DBNull.Value Then
                    Me.DtMovimento = CDate(dr("Dt_Movimento"))
                Else
                    Me.DtMovimento = Nothing
                End If
                ' The checksum is kept so _validar can later compare it with the stored value
                ' before an update.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    Me.NoCheckSum = Nothing
                End If
            End If
            ' The setters above raised the flag while loading; clearing it here makes a freshly
            ' loaded object report no edits.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both the success and error paths.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' With NoEdicaoObjeto set to Incluir or Alterar the choice is fixed. Any other value asks the
    ''' DAL whether the key pair exists and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim DAL As IDepositoCCBancariaDAL = FabricaDeDados.FabricarDepositoCCBancariaDAL()
                If DAL._existe(BDados, CdDepositoCCBancaria, CdPessoaUsuaria) Then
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
    ''' Assigns a key when needed, validates, inserts, and returns the key that was used.
    ''' </summary>
    Friend Function _incluir() As Int32


        Try
            Dim DAL As IDepositoCCBancariaDAL = FabricaDeDados.FabricarDepositoCCBancariaDAL()

            ' Efetua a consulta do último código disponível na tabela
            If CdDepositoCCBancaria = 0 Then CdDepositoCCBancaria = _consultarIdentificadorDepositoCCBancaria(DAL)

            ' Efetua a validação campo à campo
            _validar()

            ' Efetua a inclusão
            DAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        Return CdDepositoCCBancaria
    End Function

    ''' <summary>
    ''' Validation runs first, so a stale checksum or a missing key stops the update before the
    ''' stored row is compared.
    ''' </summary>
    Friend Function _alterar()

        Try
            _validar()

            Dim DAL As IDepositoCCBancariaDAL = FabricaDeDados.FabricarDepositoCCBancariaDAL()
            ' Skips the write when the stored row already holds the same values.
            If _registroFoiAlterado() Then

                DAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the key pair as it stands, with no validation or checksum check.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim DAL As IDepositoCCBancariaDAL = FabricaDeDados.FabricarDepositoCCBancariaDAL()
            DAL._excluir(BDados, CdDepositoCCBancaria, CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a clone carrying this object's values, reloads the clone from the database, and
    ''' reports whether this object differs. If no row exists, the clone keeps the copied values and
    ''' compares equal, so this returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objAlterado As DepositoCCBancariaBO = _clonarObjeto()
        objAlterado._consultar()
        Return Not _objetoEIgual(objAlterado)
    End Function

    ''' <summary>
    ''' Copies the thirteen record properties and the connection, but not the checksum, edit mode or
    ''' syncing flag. Because the values go through the setters, the clone's changed flag is usually
    ''' True.
    ''' </summary>
    Friend Function _clonarObjeto() As DepositoCCBancariaBO
        Dim Objeto As New DepositoCCBancariaBO(BDados)

        With Objeto
            .CdAgencia = CdAgencia
            .CdBanco = CdBanco
            .CdConta = CdConta
            .CdDepositoCCBancaria = CdDepositoCCBancaria
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DtLanPrevisto = DtLanPrevisto
            .IcSincronizado = IcSincronizado
            .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
            .NoLanCcBancaria = NoLanCcBancaria
            .VlDepositoEmCheque = VlDepositoEmCheque
            .VlDepositoEmDinheiro = VlDepositoEmDinheiro
            .IdLancamento = IdLancamento
            .DtMovimento = DtMovimento
        End With
        Return Objeto
    End Function

    ''' <summary>
    ''' Compares the thirteen record properties in order and returns False at the first difference;
    ''' the checksum is not part of the comparison.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal DepositoCCBancariaBO As DepositoCCBancariaBO) As Boolean

        With DepositoCCBancariaBO
            If .CdAgencia <> CdAgencia Then Return False
            If .CdBanco <> CdBanco Then Return False
            If .CdConta <> CdConta Then Return False
            If .CdDepositoCCBancaria <> CdDepositoCCBancaria Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .DtLanPrevisto <> DtLanPrevisto Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NoLancamentoCaixaGeral <> NoLancamentoCaixaGeral Then Return False
            If .NoLanCcBancaria <> NoLanCcBancaria Then Return False
            If .VlDepositoEmCheque <> VlDepositoEmCheque Then Return False
            If .VlDepositoEmDinheiro <> VlDepositoEmDinheiro Then Return False
            If .IdLancamento <> IdLancamento Then Return False
            If .DtMovimento <> DtMovimento Then Return False

        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns whatever identifier the DAL reports, unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorDepositoCCBancaria(ByRef dal As IDepositoCCBancariaDAL) As Int32

        ' Efetua a consulta do último código disponível na tabela
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects every failed rule into one list and throws a single ErroValidacaoException listing
    ''' all of them, rather than stopping at the first.
    ''' </summary>
    Private Sub _validar()
        Dim DAL As IDepositoCCBancariaDAL = FabricaDeDados.FabricarDepositoCCBancariaDAL()

        Dim Validacao As New Generic.List(Of ExceptionValidacaoVO)
        Dim Invalido As Boolean = False

        ' While syncing, every check is skipped, including the checksum check.
        If IcSincronizando Then Return

        ' The checksum check runs only in Alterar mode. Example: if this object loaded checksum 7
        ' but the stored value is now 8, the update is rejected. An update reached through the
        ' _salvar existence check does not run this check.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            If DAL._obterNoCheckSum(BDados, CdDepositoCCBancaria, CdPessoaUsuaria) <> NoCheckSum Then
                Validacao.Add(New ExceptionValidacaoVO("CdDepositoCCBancaria ", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                Invalido = True
            End If
        End If

        If CdPessoaUsuaria = 0 Then
            Validacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            Invalido = True
        End If

        If CdDepositoCCBancaria = 0 Then
            Validacao.Add(New ExceptionValidacaoVO("CdDepositoCCBancaria ", "Obrigatório"))
            Invalido = True
        End If

        ' Raised only after all rules have run, so the caller sees every failing field at once.
        If Invalido Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da DepositoCCBancaria {0}", CdDepositoCCBancaria.ToString), Nothing, Validacao)
        End If
    End Sub

End Class
