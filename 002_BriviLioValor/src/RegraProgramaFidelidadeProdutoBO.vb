' Holds one loyalty-program product rule in memory and moves it to and from the database through
' the data layer that FabricaDeDados builds for each call. _consultar loads the row identified by
' CdPessoaUsuaria, CdRegraProgramaFidelidade and NoRegra. It also keeps NoCheckSum, which _validar
' later compares with the stored value before an update. The save paths (_salvar,
' _salvarRegraProgramaFidelidadeProduto) choose between _incluir and _alterar, and both run
' _validar first. _alterar also uses a re-read copy of the record (_registroFoiAlterado) to skip
' writes when nothing differs. The object shares its BancoDeDados with every data-layer call it
' makes, so the handle must be set before any of these methods run.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

Public Class RegraProgramaFidelidadeProdutoBO

#Region "Variáveis Locais"

    Private _conexao As DbConnection
    Private _cdGrupoProduto As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdProduto As Int32
    Private _cdRegraProgramaFidelidade As Int32
    Private _icSincronizado As Boolean
    Private _noEscopo As Int32
    Private _noRegra As Int32
    Private _noTipoReferenciaPontuacao As Int32
    Private _qtPontos As Decimal
    Private _nmProduto As String
    Private _nmGrupoProduto As String
    Private _dsEscopo As String
    Private _dsTipoReferenciaPontuacao As String
    ''' <summary>
    ''' Value read from the stored row by _consultar. Its setter does not mark the object as
    ''' updated, so loading or overwriting it never sets _icFoiAtualizado.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Tells _salvar whether to insert, update or look up existence first. When it is
    ''' TipoEdicao.Alterar, _validar also runs the checksum comparison.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so no required-field or checksum check runs before the
    ''' data layer writes.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by the setters of the thirteen data properties, but only when the new value differs from
    ''' the old one. Only _consultar clears it; Limpar leaves it as it is.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

#Region "Construtor"

    '/// <summary>
    '/// Construtor padrão usado para inicializar objeto.
    '/// </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' The database handle passed in here is the one every later data-layer call receives,
        ' unless DefinirBDados replaces it.
        MyBase.New()
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Each data-property setter compares before assigning. Assigning the same value, for example 5
    ''' over 5, leaves _icFoiAtualizado unchanged.
    ''' </summary>
    Public Property CdGrupoProduto() As Int32
        Get
            Return _cdGrupoProduto
        End Get
        Set(ByVal Value As Int32)
            If (_cdGrupoProduto <> Value) Then
                _cdGrupoProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Int32)
            If (_cdPessoaUsuaria <> Value) Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdProduto() As Int32
        Get
            Return _cdProduto
        End Get
        Set(ByVal Value As Int32)
            If (_cdProduto <> Value) Then
                _cdProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdRegraProgramaFidelidade() As Int32
        Get
            Return _cdRegraProgramaFidelidade
        End Get
        Set(ByVal Value As Int32)
            If (_cdRegraProgramaFidelidade <> Value) Then
                _cdRegraProgramaFidelidade = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If (_icSincronizado <> Value) Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoEscopo() As Int32
        Get
            Return _noEscopo
        End Get
        Set(ByVal Value As Int32)
            If (_noEscopo <> Value) Then
                _noEscopo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoRegra() As Int32
        Get
            Return _noRegra
        End Get
        Set(ByVal Value As Int32)
            If (_noRegra <> Value) Then
                _noRegra = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoReferenciaPontuacao() As Int32
        Get
            Return _noTipoReferenciaPontuacao
        End Get
        Set(ByVal Value As Int32)
            If (_noTipoReferenciaPontuacao <> Value) Then
                _noTipoReferenciaPontuacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtPontos() As Decimal
        Get
            Return _qtPontos
        End Get
        Set(ByVal Value As Decimal)
            If (_qtPontos <> Value) Then
                _qtPontos = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' VB string comparison treats Nothing and an empty string as equal. Changing NmProduto from
    ''' Nothing to String.Empty therefore does not mark the object as updated.
    ''' </summary>
    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal Value As String)
            If (_nmProduto <> Value) Then
                _nmProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmGrupoProduto() As String
        Get
            Return _nmGrupoProduto
        End Get
        Set(ByVal Value As String)
            If (_nmGrupoProduto <> Value) Then
                _nmGrupoProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsEscopo() As String
        Get
            Return _dsEscopo
        End Get
        Set(ByVal Value As String)
            If (_dsEscopo <> Value) Then
                _dsEscopo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoReferenciaPontuacao() As String
        Get
            Return _dsTipoReferenciaPontuacao
        End Get
        Set(ByVal Value As String)
            If (_dsTipoReferenciaPontuacao <> Value) Then
                _dsTipoReferenciaPontuacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The plain setter lets _consultar store the database checksum without flagging the object as
    ''' changed.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Int32)
            _noCheckSum = Value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Returns every data field to its default: 0, False or 0D for the numeric and boolean fields
    ''' and String.Empty for the names and descriptions. It does not touch _icFoiAtualizado,
    ''' NoEdicaoObjeto, IcSincronizando or the database handle.
    ''' </summary>
    Public Sub Limpar()
        _cdGrupoProduto = Nothing
        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _cdRegraProgramaFidelidade = Nothing
        _icSincronizado = Nothing
        _noEscopo = Nothing
        _noRegra = Nothing
        _noTipoReferenciaPontuacao = Nothing
        _qtPontos = Nothing
        _nmProduto = String.Empty
        _nmGrupoProduto = String.Empty
        _dsEscopo = String.Empty
        _dsTipoReferenciaPontuacao = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        FoiAtualizado = _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Swaps the handle that all later consult, save and delete calls pass to the data layer.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    '/// <summary>
    '/// Consultar dados do RegraProgramaFidelidadeProduto.
    '/// </summary>
    Friend Sub _consultar()
        ' For Int32, "= Nothing" means zero, so any key part left at 0 stops the read before the
        ' database is contacted.
        If (Me.CdPessoaUsuaria = 0 OrElse Me.CdRegraProgramaFidelidade = 0) OrElse Me.NoRegra = Nothing Then
            Throw New System.Exception("Erro na consulta da RegraProgramaFidelidadeProduto, não foi informado o código para pesquisa")
        End If
        Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
        Dim resultadoConsulta As DbDataReader = Nothing
        Try
            ' Only the three key values are sent. The other filter arguments go as Nothing, so the
            ' lookup is made by CdPessoaUsuaria, CdRegraProgramaFidelidade and NoRegra.
            resultadoConsulta = _RegraProgramaFidelidadeProdutoDAL._consultar(BDados, Nothing, Me.CdPessoaUsuaria, Nothing, Me.CdRegraProgramaFidelidade, Nothing, Me.NoRegra, Nothing)
            ' Only the first row is read. If no row comes back, every property keeps the value it
            ' had before the call.
            If (resultadoConsulta.Read()) Then
                ' A DBNull column becomes the type's default (0, False, 0D) or String.Empty for
                ' text, the same defaults Limpar uses. Each assignment goes through a property
                ' setter, so it may raise _icFoiAtualizado for the moment.
                If resultadoConsulta("Cd_GrupoProduto") IsNot DBNull.Value Then CdGrupoProduto = resultadoConsulta("Cd_GrupoProduto") Else CdGrupoProduto = Nothing
                   If resultadoConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then CdPessoaUsuaria = resultadoConsulta("Cd_PessoaUsuaria") Else CdPessoaUsuaria = Nothing
                   If resultadoConsulta("Cd_Produto") IsNot DBNull.Value Then CdProduto = resultadoConsulta("Cd_Produto") Else CdProduto = Nothing
                   If resultadoConsulta("Cd_RegraProgramaFidelidade") IsNot DBNull.Value Then CdRegraProgramaFidelidade = resultadoConsulta("Cd_RegraProgramaFidelidade") Else CdRegraProgramaFidelidade = Nothing
                   If resultadoConsulta("Ic_Sincronizado") IsNot DBNull.Value Then IcSincronizado = resultadoConsulta("Ic_Sincronizado") Else IcSincronizado = Nothing
                   If resultadoConsulta("No_Escopo") IsNot DBNull.Value Then NoEscopo = resultadoConsulta("No_Escopo") Else NoEscopo = Nothing
                   If resultadoConsulta("No_Regra") IsNot DBNull.Value Then NoRegra = resultadoConsulta("No_Regra") Else NoRegra = Nothing
                   If resultadoConsulta("No_TipoReferenciaPontuacao") IsNot DBNull.Value Then NoTipoReferenciaPontuacao = resultadoConsulta("No_TipoReferenciaPontuacao") Else NoTipoReferenciaPontuacao = Nothing
                   If resultadoConsulta("Qt_Pontos") IsNot DBNull.Value Then QtPontos = resultadoConsulta("Qt_Pontos") Else QtPontos = Nothing
                   If resultadoConsulta("Nm_Produto") IsNot DBNull.Value Then NmProduto = resultadoConsulta("Nm_Produto") Else NmProduto = String.Empty
                   If resultadoConsulta("Nm_GrupoProduto") IsNot DBNull.Value Then NmGrupoProduto = resultadoConsulta("Nm_GrupoProduto") Else NmGrupoProduto = String.Empty
                   If resultadoConsulta("Ds_Escopo") IsNot DBNull.Value Then DsEscopo = resultadoConsulta("Ds_Escopo") Else DsEscopo = String.Empty
                   If resultadoConsulta("Ds_TipoReferenciaPontuacao") IsNot DBNull.Value Then DsTipoReferenciaPontuacao = resultadoConsulta("Ds_TipoReferenciaPontuacao") Else DsTipoReferenciaPontuacao = String.Empty
                   If resultadoConsulta("No_CheckSum") IsNot DBNull.Value Then NoCheckSum = resultadoConsulta("No_CheckSum") Else NoCheckSum = Nothing
            End If
            ' Clears the flag raised by the setters above, so a freshly loaded object counts as
            ' unchanged. This also happens when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded or threw.
            If (resultadoConsulta IsNot Nothing) Then
                resultadoConsulta.Close
            End If
        End Try
    End Sub

    '/// <summary>
    '/// Salvar RegraProgramaFidelidadeProduto.
    '/// </summary>
    Friend Sub _salvar()
        Try
            ' An explicit Incluir or Alterar is followed as given. Any other edit type falls
            ' through to an existence check on the three-part key.
            If (NoEdicaoObjeto = TipoEdicao.Incluir) Then
                _incluir()
            ElseIf (NoEdicaoObjeto = TipoEdicao.Alterar) Then
                _alterar()
            Else
                ' Here NoEdicaoObjeto is neither Incluir nor Alterar, so the _validar run by
                ' _alterar or _incluir skips the checksum comparison.
                Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
                If (_RegraProgramaFidelidadeProdutoDAL._existe(BDados, Me.CdPessoaUsuaria, Me.CdRegraProgramaFidelidade, Me.NoRegra)) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '/// <summary>
    '/// Incluir RegraProgramaFidelidadeProduto.
    '/// </summary>
    Friend Function _incluir() As Int32
        Try
            Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
            ' Validation runs before the insert, so an invalid object throws
            ' ErroValidacaoException and nothing is written.
            _validar()
            _RegraProgramaFidelidadeProdutoDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns NoRegra as it stands after the data layer has received this object.
        Return NoRegra
    End Function

    '/// <summary>
    '/// Alterar RegraProgramaFidelidadeProduto.
    '/// </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()

            ' Validation, including the checksum test for Alterar, has already passed here. The
            ' data layer is called only when the stored row differs in at least one compared
            ' field.
            If (_registroFoiAlterado()) Then
                _RegraProgramaFidelidadeProdutoDAL._alterar(BDados, Me)
            Else
                ' When nothing differs, the function leaves without a write and returns Nothing
                ' instead of NoRegra.
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return NoRegra
    End Function

    '/// <summary>
    '/// Excluir RegraProgramaFidelidadeProduto.
    '/// </summary>
    Friend Sub _excluir()
        Try
            Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
            ' The delete uses the same three-part key as _consultar, and no validation runs first.
            _RegraProgramaFidelidadeProdutoDAL._excluir(BDados, Me.CdPessoaUsuaria, Me.CdRegraProgramaFidelidade, Me.NoRegra)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '/// <summary>
    '/// Indica se houve alteração no conjunto de dados.
    '/// </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The copy carries the key and the nine compared fields but not the names, descriptions or
        ' checksum.
        Dim objetoOriginal As RegraProgramaFidelidadeProdutoBO = _clonarObjeto()
        ' Re-reading overwrites the copy's fields with the stored values. If no row matches, the
        ' copy keeps this object's values, the comparison finds them equal and no update happens.
        objetoOriginal._consultar()
        ' A difference in any compared field, for example QtPontos 10 in memory against 8 stored,
        ' makes this True.
        Return Not (_objetoEIgual(objetoOriginal))
    End Function

    '/// <summary>
    '/// Efetua um clone do objeto
    '/// </summary>
    Friend Function _clonarObjeto() As RegraProgramaFidelidadeProdutoBO
        ' The copy shares this object's database handle, so its _consultar reads through the same
        ' connection.
        Dim RegraProgramaFidelidadeProdutoBOClone As New RegraProgramaFidelidadeProdutoBO(BDados)
        With RegraProgramaFidelidadeProdutoBOClone
            .CdGrupoProduto = CdGrupoProduto
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .CdRegraProgramaFidelidade = CdRegraProgramaFidelidade
            .IcSincronizado = IcSincronizado
            .NoEscopo = NoEscopo
            .NoRegra = NoRegra
            .NoTipoReferenciaPontuacao = NoTipoReferenciaPontuacao
            .QtPontos = QtPontos
        End With
        Return RegraProgramaFidelidadeProdutoBOClone
    End Function

    '/// <summary>
    '/// Compara todas as propriedades do objeto
    '/// </summary>
    Friend Function _objetoEIgual(ByVal RegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO) As Boolean
        With RegraProgramaFidelidadeProdutoBO
            ' Only the nine key and rule fields are compared. Differences in NmProduto,
            ' NmGrupoProduto, DsEscopo, DsTipoReferenciaPontuacao or NoCheckSum do not count as a
            ' change.
            If Not (.CdGrupoProduto = CdGrupoProduto) Then Return False
            If Not (.CdPessoaUsuaria = CdPessoaUsuaria) Then Return False
            If Not (.CdProduto = CdProduto) Then Return False
            If Not (.CdRegraProgramaFidelidade = CdRegraProgramaFidelidade) Then Return False
            If Not (.IcSincronizado = IcSincronizado) Then Return False
            If Not (.NoEscopo = NoEscopo) Then Return False
            If Not (.NoRegra = NoRegra) Then Return False
            If Not (.NoTipoReferenciaPontuacao = NoTipoReferenciaPontuacao) Then Return False
            If Not (.QtPontos = QtPontos) Then Return False
        End With
        Return True
    End Function

    '/// <summary>
    '/// Consultar o identificador do registro
    '/// </summary>
    Friend Function _consultarIdentificadorRegraProgramaFidelidadeProduto(ByVal CdPessoaUsuaria As Int32, ByVal CdRegraProgramaFidelidade As Int32) As Int32
        Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
        ' The parameters hide the properties of the same name, so the values passed in are used,
        ' not this object's current ones.
        Return _RegraProgramaFidelidadeProdutoDAL._consultarIdentificador(BDados, CdPessoaUsuaria, CdRegraProgramaFidelidade)
    End Function

    '/// <summary>
    '/// Realizar a validação do objeto antes de salvar
    '/// </summary>
    Private Sub _validar()
        Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
        Dim ListaDeErros As New List(Of ExceptionValidacaoVO)
        Dim Erro As Boolean = False
        ' This local hides the _noCheckSum field inside this method; the stored value is read into
        ' it, while Me.NoCheckSum still reads the field.
        Dim _noCheckSum As Int32

        ' During synchronization, every rule below is skipped, including the required fields and
        ' the checksum test.
        If IcSincronizando Then
            Exit Sub
        End If

        ' For updates, the checksum saved now is compared with the one _consultar loaded. A
        ' mismatch means the row changed after it was read.
        If (NoEdicaoObjeto = TipoEdicao.Alterar) Then
            _noCheckSum = _RegraProgramaFidelidadeProdutoDAL._obterNoCheckSum(BDados, Me.CdPessoaUsuaria, Me.CdRegraProgramaFidelidade, Me.NoRegra)
            ' The mismatch is added to the list instead of thrown at once, so the required-field
            ' errors below are still collected.
            If (_noCheckSum <> Me.NoCheckSum) Then
                ListaDeErros.Add(New ExceptionValidacaoVO("CdRegraProgramaFidelidade", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                Erro = True
            End If
        End If

        ' Int32 and Decimal compared with Nothing test for zero, so a value of 0 counts as
        ' missing.
        If CdPessoaUsuaria = Nothing Then
            ListaDeErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            Erro = True
        End If
        If CdRegraProgramaFidelidade = Nothing Then
            ListaDeErros.Add(New ExceptionValidacaoVO("CdRegraProgramaFidelidade", "Obrigatório"))
            Erro = True
        End If
        If NoRegra = Nothing Then
            ListaDeErros.Add(New ExceptionValidacaoVO("NoRegra", "Obrigatório"))
            Erro = True
        End If
        ' NoEscopo 1 requires CdProduto and 2 requires CdGrupoProduto. Any other nonzero scope
        ' needs neither, and scope 0 is itself reported as missing.
        If NoEscopo <> Nothing Then
            If NoEscopo = 1 Then
                If CdProduto = Nothing Then
                    ListaDeErros.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
                    Erro = True
                End If
            ElseIf NoEscopo = 2 Then
                If CdGrupoProduto = Nothing Then
                    ListaDeErros.Add(New ExceptionValidacaoVO("CdGrupoProduto", "Obrigatório"))
                    Erro = True
                End If
            End If
        Else
            ListaDeErros.Add(New ExceptionValidacaoVO("NoEscopo", "Obrigatório"))
            Erro = True
        End If
        If NoTipoReferenciaPontuacao = Nothing Then
            ListaDeErros.Add(New ExceptionValidacaoVO("NoTipoReferenciaPontuacao", "Obrigatório"))
            Erro = True
        End If
        ' Because Nothing is 0D here, a rule worth zero points is rejected.
        If QtPontos = Nothing Then
            ListaDeErros.Add(New ExceptionValidacaoVO("QtPontos", "Obrigatório"))
            Erro = True
        End If
        ' All collected problems go out together in one exception, and its message names
        ' CdRegraProgramaFidelidade. For example, a missing NoRegra and a zero QtPontos give one
        ' exception with two entries.
        If Erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdRegraProgramaFidelidade.ToString()), Nothing, ListaDeErros)
        End If
    End Sub

    '/// <summary>
    '/// Salvar o objeto no banco de dados, cuidando de seu identificador.
    '/// </summary>
    Friend Sub _salvarRegraProgramaFidelidadeProduto()
        Try
            Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
            ' The existence check here uses NoEscopo as the third key part, where _salvar and
            ' _consultar use NoRegra. The choice between update and insert can therefore differ
            ' from _salvar for the same object.
            If (_RegraProgramaFidelidadeProdutoDAL._existeRegraProgramaFidelidadeProduto(BDados, Me.CdPessoaUsuaria, Me.CdRegraProgramaFidelidade, Me.NoEscopo)) Then
                _alterar()
            Else
                _incluir()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

End Class
