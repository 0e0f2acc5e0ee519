' Holds one tax record keyed by CdPessoaUsuaria and CdTipoImposto and moves it to and from storage
' through the DAL that FabricaDeDados.FabricarImpostoDal returns, using the BancoDeDados given at
' construction or through DefinirBDados. The data setters raise a dirty flag only when a value
' really changes, and _consultar loads a row and then clears that flag. _salvar chooses insert or
' update from NoEdicaoObjeto, falling back to an existence query, and both paths run _validar
' first. An update is written only when a copy freshly read from storage differs, and NoCheckSum,
' captured on load, lets _validar refuse an update once the stored checksum has moved.
Imports System.Data.Common

Public Class ImpostoBO
    Private _cdPessoaUsuaria As Int32
    Private _cdReceitaParaFisco As String
    Private _cdTipoImposto As Int32
    Private _icSincronizado As Boolean
    Private _noDiaVencimento As Int32
    ''' <summary>
    ''' Checksum read along with the row; _validar compares it with the stored value in Alteracao
    ''' mode, and it is neither cloned nor part of the equality test.
    ''' </summary>
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips every check, the checksum test included.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag set by the data setters on a real change and cleared at the end of _consultar;
    ''' Limpar does not reset it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Int32
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Valor As Int32)
            ' Flags only a real change: setting 5 when the field already holds 5 leaves
            ' _icFoiAtualizado untouched. The other data setters follow the same pattern.
            If Not _cdPessoaUsuaria = Valor Then
                _cdPessoaUsuaria = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdReceitaParaFisco() As String
        Get
            Return _cdReceitaParaFisco
        End Get
        Set(ByVal Valor As String)
            If Not _cdReceitaParaFisco = Valor Then
                _cdReceitaParaFisco = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoImposto() As Int32
        Get
            Return _cdTipoImposto
        End Get
        Set(ByVal Valor As Int32)
            If Not _cdTipoImposto = Valor Then
                _cdTipoImposto = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Valor As Boolean)
            If Not _icSincronizado = Valor Then
                _icSincronizado = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoDiaVencimento() As Int32
        Get
            Return _noDiaVencimento
        End Get
        Set(ByVal Valor As Int32)
            If Not _noDiaVencimento = Valor Then
                _noDiaVencimento = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, NoCheckSum, NoEdicaoObjeto and IcSincronizando assign without
    ''' touching the dirty flag.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Valor As Int32)
            _noCheckSum = Valor
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Valor As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Valor
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Valor As Boolean)
            _icSincronizando = Valor
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the backing fields directly, so the dirty flag is not raised, and NoEdicaoObjeto,
    ''' IcSincronizando and _icFoiAtualizado keep their values. For the Int32 and Boolean fields,
    ''' Nothing means 0 and False.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _cdReceitaParaFisco = String.Empty
        _cdTipoImposto = Nothing
        _icSincronizado = Nothing
        _noDiaVencimento = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Reloads this object by its two key fields. Because Nothing for an Int32 is 0, a key of 0
    ''' counts as not informed and throws before any query runs.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoaUsuaria = Nothing OrElse Me.CdTipoImposto = Nothing Then
            Throw New Exception("Erro na consulta da Imposto, não foi informado o código para pesquisa")
        End If

        Dim dal = FabricaDeDados.FabricarImpostoDal
        Dim dr As DbDataReader = Nothing
        Try
            dr = dal._consultar(BDados, CdPessoaUsuaria, CdTipoImposto)
            ' Only the first row is read. If none comes back, the fields keep their current
            ' values, yet the dirty flag is still cleared afterwards.
            If dr.Read Then

                ' Each column goes through the public setter, with DBNull mapped to 0, False or an
                ' empty string; the setters raise the dirty flag, which is reset once the row is
                ' read.
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If Not dr("Cd_ReceitaParaFisco") Is DBNull.Value Then
                    CdReceitaParaFisco = dr("Cd_ReceitaParaFisco")
                Else
                    CdReceitaParaFisco = String.Empty
                End If
                If Not dr("Cd_TipoImposto") Is DBNull.Value Then
                    CdTipoImposto = dr("Cd_TipoImposto")
                Else
                    CdTipoImposto = Nothing
                End If
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If Not dr("No_DiaVencimento") Is DBNull.Value Then
                    NoDiaVencimento = dr("No_DiaVencimento")
                Else
                    NoDiaVencimento = Nothing
                End If
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeds or throws.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Inclusao always inserts and Alteracao always updates; any other mode asks the DAL whether
    ''' the key pair exists, so an existing pair goes to _alterar. On that fallback path the mode is
    ''' not Alteracao, so _validar skips the checksum test.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim dal = FabricaDeDados.FabricarImpostoDal
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoImposto) Then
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
    ''' Validation runs before the DAL call, so a validation error stops the insert.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal = FabricaDeDados.FabricarImpostoDal
            _validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs _validar, then sends the update only when the stored row differs from this object in
    ''' one of the five compared fields; a matching row means no write.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal = FabricaDeDados.FabricarImpostoDal
            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()
        Try
            Dim dal = FabricaDeDados.FabricarImpostoDal
            dal._excluir(BDados, Me.CdPessoaUsuaria, Me.CdTipoImposto)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Clones the key and data fields, reloads the clone from storage and compares. If no stored
    ''' row is found, the clone keeps the copied values, compares equal and this returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objConsultado As ImpostoBO = _clonarObjeto()
        objConsultado._consultar()
        Return Not _objetoEIgual(objConsultado)
    End Function

    ''' <summary>
    ''' Copies the five data fields through the setters; NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando are not copied, so the clone starts with their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ImpostoBO
        Dim objClone = New ImpostoBO(BDados)
        With objClone
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdReceitaParaFisco = Me.CdReceitaParaFisco
            .CdTipoImposto = Me.CdTipoImposto
            .IcSincronizado = Me.IcSincronizado
            .NoDiaVencimento = Me.NoDiaVencimento
        End With

        Return objClone

    End Function

    ''' <summary>
    ''' Compares field by field and returns at the first mismatch; NoCheckSum is not compared. VB
    ''' string equality treats Nothing and an empty string as equal for CdReceitaParaFisco.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ImpostoBO As ImpostoBO) As Boolean
        With ImpostoBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            End If
            If Not .CdReceitaParaFisco = Me.CdReceitaParaFisco Then
                Return False
            End If
            If Not .CdTipoImposto = Me.CdTipoImposto Then
                Return False
            End If
            If Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            End If
            If Not .NoDiaVencimento = Me.NoDiaVencimento Then
                Return False
            End If

        End With

        Return True

    End Function

    Private Function _consultarIdentificadorImposto(ByRef dal As IImpostoDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Gathers every failure into listaDeValidacao and throws once with the whole list.
    ''' </summary>
    Private Sub _validar()

        Dim dal = FabricaDeDados.FabricarImpostoDal
        Dim listaDeValidacao As New List(Of ExceptionValidacaoVO)
        Dim ehNecessarioThrow = False

        If IcSincronizando Then
            Exit Sub
        End If

        ' Concurrency check: if NoCheckSum was loaded as 7 and storage now reports 8, the update
        ' is refused until the caller queries again. The error is filed under CdPessoaUsuaria.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            Dim noCheckSumAtual = dal._obterNoCheckSum(BDados, Me.CdPessoaUsuaria, Me.CdTipoImposto)
            If Not noCheckSumAtual = Me.NoCheckSum Then
                listaDeValidacao.Add(
              New ExceptionValidacaoVO(
              "CdPessoaUsuaria",
              "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'")
              )
                ehNecessarioThrow = True
            End If
        End If
        ' Both key fields must be non-zero; a 0 in either adds an Obrigatório entry.
        If Me.CdPessoaUsuaria = Nothing Then
            listaDeValidacao.Add(
              New ExceptionValidacaoVO(
              "CdPessoaUsuaria",
              "Obrigatório")
              )
            ehNecessarioThrow = True
        End If

        If Me.CdTipoImposto = Nothing Then
            listaDeValidacao.Add(
              New ExceptionValidacaoVO(
              "CdTipoImposto",
              "Obrigatório")
              )
            ehNecessarioThrow = True
        End If


        ' The message includes CdPessoaUsuaria, and the exception carries the collected list.
        If ehNecessarioThrow Then
            Throw New ErroValidacaoException(
            String.Format("Erro na validação da Imposto {0}",
            Me.CdPessoaUsuaria.ToString),
                 Nothing, listaDeValidacao)
        End If

    End Sub


End Class
