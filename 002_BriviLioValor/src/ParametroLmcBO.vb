' Holds one ParametroLmc record keyed by CdPessoaUsuaria and CdProduto, and moves it between
' memory and the database through a DAL built by FabricaDeDados on each call. Tracked property
' setters raise a change flag, and _consultar clears that flag after loading a row. _salvar
' chooses insert or update from NoEdicaoObjeto, or, when that is neither, from whether the key
' pair already exists. Updates validate first, including a checksum comparison, and then write
' only when a clone reloaded from the database differs in the compared fields. The BancoDeDados
' handle is passed to every clone and DAL call.
Imports BriviLio.Valor.Comum

Public Class ParametroLmcBO



#Region "ATRIBUTOS"

    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _dsObservacao As String
    Private _icSincronizado As Boolean
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the save path in _salvar and switches on the checksum check in _validar; setting it
    ''' does not mark the object as changed.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao

    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum check nor the required-key
    ''' checks run.
    ''' </summary>
    Private _icSincronizando As Boolean

#End Region

#Region "PROPRIEDADES DE ACESSO A DADOS"

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new object reports no changes until a
    ''' tracked setter really alters a value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

#End Region

#Region "CONSTRUTORES"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "PROPRIEDADES PÚBLICAS"

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            ' The flag is raised only when the value actually differs, so reassigning the same
            ' code leaves FoiAtualizado False.
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal value As Integer)
            If Not _cdProduto = value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsObservacao() As String
        Get
            Return _dsObservacao
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them does not raise the change flag.
            If _dsObservacao <> value Then
                _dsObservacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Untracked: setting the checksum never raises the change flag; _validar compares it
            ' with the stored value before an update.
            _noCheckSum = value
        End Set
    End Property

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

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "MÉTODOS PÚBLICOS"

    ''' <summary>
    ''' Writes the fields directly and bypasses the setters, so the change flag, edit mode, syncing
    ''' flag and database handle keep their current values.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _dsObservacao = String.Empty
        _icSincronizado = Nothing
        _noCheckSum = 0

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "MÉTODOS INTERNOS"

    ''' <summary>
    ''' Both key parts must be non-zero before querying. Only the first row is read, and its values
    ''' go through the setters. The flag is cleared afterwards so a freshly loaded object reports no
    ''' changes. If no row comes back, the fields keep their previous values and the flag is still
    ''' cleared. The reader is closed in Finally even when the query fails.
    ''' </summary>
    Friend Sub _consultar()
        If (Me.CdPessoaUsuaria = 0 OrElse Me.CdProduto = 0) Then _
            Throw New Exception("Erro na consulta da ParametroLmc, não foi informado o código para pesquisa")

        Dim DAL As BriviLio.Valor.IParametroLmcDAL = FabricaDeDados.FabricarParametroLmcDAL()
        Dim leitor As System.Data.Common.DbDataReader = Nothing

        Try
            leitor = DAL._consultar(BDados, CdPessoaUsuaria, CdProduto)
            If (leitor.Read()) Then

                ' Each DBNull maps to the same empty value Limpar uses; for example, a null
                ' Ds_Observacao becomes an empty string.
                If Not leitor("Cd_PessoaUsuaria") Is DBNull.Value Then CdPessoaUsuaria = CType(leitor("Cd_PessoaUsuaria"), Integer) Else CdPessoaUsuaria = 0
                If Not leitor("Cd_Produto") Is DBNull.Value Then CdProduto = CType(leitor("Cd_Produto"), Integer) Else CdProduto = 0
                If Not leitor("Ds_Observacao") Is DBNull.Value Then DsObservacao = CType(leitor("Ds_Observacao"), String) Else DsObservacao = String.Empty
                If Not leitor("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = CType(leitor("Ic_Sincronizado"), Boolean) Else IcSincronizado = Nothing
                If Not leitor("No_CheckSum") Is DBNull.Value Then NoCheckSum = CType(leitor("No_CheckSum"), Integer) Else NoCheckSum = 0
            End If

            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If Not leitor Is Nothing Then leitor.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Explicit Incluir or Alterar modes are obeyed without asking the database, and any other mode
    ''' lets the DAL's _existe decide. On that path NoEdicaoObjeto is not Alterar, so _validar skips
    ''' the checksum comparison.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir) Then
                _incluir()
            ElseIf (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar) Then
                _alterar()
            Else

                Dim DAL As IParametroLmcDAL = FabricaDeDados.FabricarParametroLmcDAL

                If (DAL._existe(BDados, CdPessoaUsuaria, CdProduto)) Then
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
        Dim retorno As Integer = Nothing

        Try
            Dim DAL As IParametroLmcDAL = FabricaDeDados.FabricarParametroLmcDAL()

            ' Validation runs before the DAL insert. Unless IcSincronizando is set, a zero key
            ' part raises ErroValidacaoException and nothing is written.
            _validar()
            DAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return retorno
    End Function

    Friend Function _alterar()
        Dim retorno As Object = Nothing
        Try

            _validar()

            Dim DAL As IParametroLmcDAL = FabricaDeDados.FabricarParametroLmcDAL()
            ' The DAL update is skipped when the stored row already matches in every compared
            ' field.
            If (_registroFoiAlterado()) Then
                DAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return retorno
    End Function

    Friend Sub _excluir()
        Try
            Dim DAL As IParametroLmcDAL = FabricaDeDados.FabricarParametroLmcDAL()
            DAL._excluir(BDados, CdPessoaUsuaria, CdProduto)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Clones the keys and compared fields, reloads the clone from the database with _consultar,
    ''' then compares it with this object. Example: DsObservacao is edited from "A" to "B" in
    ''' memory; the clone reloads "A", the comparison fails and this returns True. If the row no
    ''' longer exists, the clone keeps the copied values and this returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoClone As ParametroLmcBO = _clonarObjeto()
        objetoClone._consultar()
        Return Not _objetoEIgual(objetoClone)
    End Function

    Friend Function _clonarObjeto() As ParametroLmcBO
        Dim objClone As New ParametroLmcBO(BDados)
        With objClone

            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .DsObservacao = DsObservacao
            .IcSincronizado = IcSincronizado
        End With
        Return objClone
    End Function

    ''' <summary>
    ''' Compares the keys and data fields only; NoCheckSum and the state flags are ignored.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ParametroLmcBO As ParametroLmcBO) As Boolean
        With ParametroLmcBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdProduto = Me.CdProduto Then Return False
            If Not .DsObservacao = Me.DsObservacao Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
        End With
        Return True

    End Function

#End Region

#Region "MÉTODOS PRIVADOS"

    ''' <summary>
    ''' Delegates to the DAL's identifier query with the current database handle.
    ''' </summary>
    Private Function _consultarIdentificadorParametroLmc(ByRef dal As IParametroLmcDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects every failure into one list and throws a single ErroValidacaoException that carries
    ''' it. In Alterar mode the stored checksum must equal the one held here. Example: the object is
    ''' loaded with 7, a later write stores 8, and the update is rejected until the record is
    ''' queried again. Both key parts are always required.
    ''' </summary>
    Private Sub _validar()
        Dim DAL As BriviLio.Valor.IParametroLmcDAL = FabricaDeDados.FabricarParametroLmcDAL()
        Dim listaExceptionValidacao As New List(Of BriviLio.Valor.ExceptionValidacaoVO)()
        Dim houveErro = False

        If _icSincronizando Then
            Exit Sub
        End If

        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar) Then
            Dim noCheckSumFromDb As Integer = DAL._obterNoCheckSum(BDados, CdPessoaUsuaria, CdProduto)
            If (noCheckSumFromDb <> Me.NoCheckSum) Then
                listaExceptionValidacao.Add(New BriviLio.Valor.ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                houveErro = True
            End If
        End If

        If (Me.CdPessoaUsuaria = 0) Then
            listaExceptionValidacao.Add(New BriviLio.Valor.ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            houveErro = True
        End If

        If (Me.CdProduto = 0) Then
            listaExceptionValidacao.Add(New BriviLio.Valor.ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            houveErro = True
        End If

        If houveErro Then
            Throw New BriviLio.Valor.ErroValidacaoException(String.Format("Erro na validação da Parametro LMC {0}", CdPessoaUsuaria.ToString()), Nothing, listaExceptionValidacao)
        End If
    End Sub
#End Region

End Class
