' Holds one liquidity-position account record, identified by the pair CdContaPosicaoLiquidez and
' CdPessoaUsuaria, and tracks whether its data properties changed. It loads, saves and deletes
' that record through a DAL obtained from FabricaDeDados, using the BancoDeDados it carries.
' Saving goes through _salvar, which picks insert or update from NoEdicaoObjeto or, failing that,
' from whether the key already exists; both paths run _validar first. An update is sent only when
' a copy re-read from the database differs from this object, and copies are built with this
' object's BDados.
Imports BriviLio.Valor.Comum
Imports System.Collections.Generic

Public Class ContaPosicaoLiquidezBO

#Region "Atributos"
    Private _cdContaPosicaoLiquidez As Integer
    Private _cdNivel1 As Integer
    Private _cdNivel2 As Integer
    Private _cdNivel3 As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _nmContaPosicaoLiquidez As String
    Private _noCheckSum As Integer
    ''' <summary>
    ''' NoEdicaoObjeto selects the save path in _salvar; any value other than include or alter makes
    ''' _salvar ask the DAL whether the key exists instead.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
#End Region

    ''' <summary>
    ''' The dirty flag is set by any data property setter whose new value differs from the stored
    ''' one, and cleared at the end of _consultar; NoCheckSum, NoEdicaoObjeto and IcSincronizando
    ''' never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

#Region "Propriedades"
    Public Property CdContaPosicaoLiquidez As Integer
        Get
            Return _cdContaPosicaoLiquidez
        End Get
        Set(ByVal value As Integer)
            ' Comparing first means assigning an equal value, for example setting 5 when the field
            ' already holds 5, leaves the dirty flag as it was.
            If Not _cdContaPosicaoLiquidez = value Then
                _cdContaPosicaoLiquidez = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdNivel1 As Integer
        Get
            Return _cdNivel1
        End Get
        Set(ByVal value As Integer)
            If Not _cdNivel1 = value Then
                _cdNivel1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdNivel2 As Integer
        Get
            Return _cdNivel2
        End Get
        Set(ByVal value As Integer)
            If Not _cdNivel2 = value Then
                _cdNivel2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdNivel3 As Integer
        Get
            Return _cdNivel3
        End Get
        Set(ByVal value As Integer)
            If Not _cdNivel3 = value Then
                _cdNivel3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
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

    Public Property NmContaPosicaoLiquidez As String
        Get
            Return _nmContaPosicaoLiquidez
        End Get
        Set(ByVal value As String)
            ' With VB's = operator, Nothing and String.Empty compare equal, so switching between
            ' them does not mark the record as updated.
            If Not _nmContaPosicaoLiquidez = value Then
                _nmContaPosicaoLiquidez = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the data properties, the checksum is assigned without marking the record as
            ' updated, and it is left out of both cloning and comparison.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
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
#End Region

#Region "Construtor"
    ''' <summary>
    ''' The constructor is Friend, so instances are created only inside this assembly, together with
    ''' the database they will use.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Público"
    ''' <summary>
    ''' Limpa os dados
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        ' Fields are written directly rather than through the properties, so clearing does not
        ' raise the dirty flag; NoEdicaoObjeto, IcSincronizando and the database are kept.
        _cdContaPosicaoLiquidez = 0
        _cdNivel1 = 0
        _cdNivel2 = 0
        _cdNivel3 = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = Nothing
        _nmContaPosicaoLiquidez = String.Empty
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Verifica se o registro foi atualizado
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Define o banco de dados utilizado pelo objeto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Friend"
    ''' <summary>
    ''' Consulta o registro e seta as propriedades com os dados encontrados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()
        ' An Integer compared with Nothing is compared with 0, so a zero in either key part, for
        ' example CdPessoaUsuaria = 0, stops the query before the DAL is called.
        If CdContaPosicaoLiquidez = Nothing OrElse CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ContaPosicaoLiquidez, não foi informado o código para pesquisa")
        End If

        Dim dal As IContaPosicaoLiquidezDAL = FabricaDeDados.FabricarContaPosicaoLiquidezDAL()
        Dim dr As Common.DbDataReader = CType(Nothing, Common.DbDataReader)

        Try
            dr = dal._consultar(BDados, CdContaPosicaoLiquidez, CdPessoaUsuaria)
            ' Only the first row is read; if none comes back, every property keeps its previous
            ' value.
            If dr.Read Then
                ' Each DBNull column becomes the type's default (0, False or String.Empty). The
                ' value is written through the setter, which may briefly set the dirty flag.
                If Not dr("Cd_ContaPosicaoLiquidez") Is DBNull.Value Then CdContaPosicaoLiquidez = dr("Cd_ContaPosicaoLiquidez") Else CdContaPosicaoLiquidez = Nothing
                If Not dr("Cd_Nivel1") Is DBNull.Value Then CdNivel1 = dr("Cd_Nivel1") Else CdNivel1 = Nothing
                If Not dr("Cd_Nivel2") Is DBNull.Value Then CdNivel2 = dr("Cd_Nivel2") Else CdNivel2 = Nothing
                If Not dr("Cd_Nivel3") Is DBNull.Value Then CdNivel3 = dr("Cd_Nivel3") Else CdNivel3 = Nothing
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else CdPessoaUsuaria = Nothing
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = dr("Ic_Sincronizado") Else IcSincronizado = Nothing
                If Not dr("Nm_ContaPosicaoLiquidez") Is DBNull.Value Then NmContaPosicaoLiquidez = dr("Nm_ContaPosicaoLiquidez") Else NmContaPosicaoLiquidez = String.Empty
                If Not dr("No_CheckSum") Is DBNull.Value Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = 0
            End If
            ' The flag is cleared after the row is copied, and also when no row was found, so the
            ' loaded state counts as unchanged.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally, so it is released whether the read succeeds or
            ' throws.
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Executa a inclusão ou alteração do objeto
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try
            ' An explicit edit mode wins; the DAL's existence check for the key pair decides only
            ' when neither include nor alter is set.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.TipoEdicaoIncluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.TipoEdicaoAlterar Then
                _alterar()
            Else
                If FabricaDeDados.FabricarContaPosicaoLiquidezDAL()._existe(BDados, CdContaPosicaoLiquidez, CdPessoaUsuaria) Then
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
    ''' Realiza a inclusão do registro
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IContaPosicaoLiquidezDAL = FabricaDeDados.FabricarContaPosicaoLiquidezDAL()

            ' Validation runs before the insert, so a validation exception leaves the database
            ' untouched.
            _validar()

            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Executa a alteração do objeto
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()
        Try
            _validar()

            Dim dal As IContaPosicaoLiquidezDAL = FabricaDeDados.FabricarContaPosicaoLiquidezDAL()

            ' The write is skipped when the stored row already matches this object, so an
            ' unchanged record is not updated.
            If _registroFoiAlterado() Then dal._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Realiza a exclusão do registro
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _excluir()
        Try
            Dim dal As IContaPosicaoLiquidezDAL = FabricaDeDados.FabricarContaPosicaoLiquidezDAL()
            ' Deletion is addressed only by the key pair; the other properties play no part.
            dal._excluir(BDados, CdContaPosicaoLiquidez, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se o objeto foi alterado
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' The copy carries this object's values, then _consultar overwrites them with the stored
        ' row. For example, NmContaPosicaoLiquidez "B" in memory against "A" stored leaves the
        ' copy holding "A", so the comparison fails and this method returns True. If no row
        ' exists, the copy keeps the in-memory values and the result is False.
        Dim objCopia As ContaPosicaoLiquidezBO = _clonarObjeto()

        objCopia._consultar()

        Return Not _objetoEIgual(objCopia)
    End Function

    ''' <summary>
    ''' Retorna um clone do objeto ContaPosicaoLiquidez
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As ContaPosicaoLiquidezBO
        ' The copy uses this object's database and receives every compared property, but not
        ' NoCheckSum, NoEdicaoObjeto or IcSincronizando.
        Dim copia As ContaPosicaoLiquidezBO = New ContaPosicaoLiquidezBO(BDados)
        With copia
            .CdContaPosicaoLiquidez = CdContaPosicaoLiquidez
            .CdNivel1 = CdNivel1
            .CdNivel2 = CdNivel2
            .CdNivel3 = CdNivel3
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
            .NmContaPosicaoLiquidez = NmContaPosicaoLiquidez
        End With

        Return copia
    End Function

    ''' <summary>
    ''' Verifica se o objeto é igual
    ''' </summary>
    ''' <param name="ContaPosicaoLiquidezBO"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _objetoEIgual(ContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO) As Boolean
        ' Fields are compared in order and the first mismatch returns False. NoCheckSum is not
        ' compared, so a checksum difference alone never counts as a change.
        With ContaPosicaoLiquidezBO
            If Not .CdContaPosicaoLiquidez = CdContaPosicaoLiquidez Then Return False
            If Not .CdNivel1 = CdNivel1 Then Return False
            If Not .CdNivel2 = CdNivel2 Then Return False
            If Not .CdNivel3 = CdNivel3 Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .NmContaPosicaoLiquidez = NmContaPosicaoLiquidez Then Return False
        End With

        Return True
    End Function
#End Region

#Region "Métodos Privados"
    Private Function _consultarIdentificadorContaPosicaoLiquidez(ByRef dal As IContaPosicaoLiquidezDAL) As Integer
        ' Asks the DAL for an identifier, using this object's database.
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As IContaPosicaoLiquidezDAL = FabricaDeDados.FabricarContaPosicaoLiquidezDAL()

        Dim ListaException As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        ' During synchronisation the method returns before any check, so no ErroValidacaoException
        ' can come from this call.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        If icErro Then
            ' The exception message carries the account code and passes along the collected
            ' validation entries.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdContaPosicaoLiquidez.ToString()), Nothing, ListaException)
        End If
    End Sub
#End Region
End Class
