Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Business object for one cash-register type row. Saving validates, checks the stored checksum
''' in Alterar mode and sends an update only when a compared field differs from the database.
''' </summary>
Public Class TipoCaixaBO

    ''' <summary>
    ''' Representa o valor de Cd_TipoCaixa definido no banco de dados,
    ''' Este Código é único no banco de dados.
    ''' DbType: SByte
    ''' </summary>
    Private _cdTipoCaixa As Byte

    ''' <summary>
    ''' Representa o valor de Ic_Sincronizado definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Private _icSincronizado As Boolean

    ''' <summary>
    ''' Representa o valor de Nm_TipoCaixa definido no banco de dados,
    ''' DbType: String
    ''' </summary>
    Private _nmTipoCaixa As String

#Region " Properties "

    ''' <summary>
    ''' Representa o valor de No_CheckSum definido no banco de dados,
    ''' DbType: Int32
    ''' </summary>
    Private _noCheckSum As Int32

    ''' <summary>
    ''' Representa o valor de No_EdicaoObjeto definido no banco de dados,
    ''' DbType: Int32
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao

    ''' <summary>
    ''' Retorna o estado da utilização do objeto para saber se está sendo sincronizado ou não.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Retorna o banco de dados que este objeto esta utilizando para buscar informações
    ''' </summary>
    ''' <returns>Um BancoDeDados utilizado por este objeto</returns>
    ''' <remarks>Esta propriedade é aplicada quando um objeto é carregado através de um carregar</remarks>
    Private _BDados As BancoDeDados

#End Region ' Fim - Properties

#Region " Member variables "
    ''' <summary> 
    ''' Identifica se o valor da propriedade foi atualizado em alguma atribuição,
    ''' Esta propriedade é interna ao sistema e é utilizada para os cadastros e consultas assincronas em WebService
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Int32
#End Region ' Fim - Member variables

    ''' <summary>
    ''' Cria uma nova instância da TipoCaixaBO, dados os valores default 
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' The BancoDeDados reference is kept as passed. Every DAL call and every clone made by
        ' this object uses it until DefinirBDados replaces it.
        Me._BDados = BDados
    End Sub

#Region " Properties "
    ''' <summary>
    ''' Representa o valor de Cd_TipoCaixa definido no banco de dados,
    ''' Este Código é único no banco de dados.
    ''' DbType: SByte
    ''' </summary>
    Public Property CdTipoCaixa() As Byte
        Get
            Return _cdTipoCaixa
        End Get
        Set(ByVal value As Byte)
            ' The update flag is raised only when the value actually changes, so assigning the
            ' same code again leaves FoiAtualizado unchanged.
            If Not (_cdTipoCaixa = value) Then
                _cdTipoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de Ic_Sincronizado definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not (_icSincronizado = value) Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de Nm_TipoCaixa definido no banco de dados,
    ''' DbType: String
    ''' </summary>
    Public Property NmTipoCaixa() As String
        Get
            Return _nmTipoCaixa
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and an empty string as equal, so switching
            ' between them does not raise the update flag.
            If Not (_nmTipoCaixa = value) Then
                _nmTipoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de No_CheckSum definido no banco de dados,
    ''' DbType: Int32
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            ' Unlike the data properties, NoCheckSum, NoEdicaoObjeto and IcSincronizando never
            ' raise the update flag.
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de No_EdicaoObjeto definido no banco de dados,
    ''' DbType: Int32
    ''' </summary>
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Retorna o estado da utilização do objeto para saber se está sendo sincronizado ou não.
    ''' </summary>
    ''' <remarks>Propriedade utilizada internamente pelo sistema</remarks>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Retorna o banco de dados que este objeto esta utilizando para buscar informações
    ''' </summary>
    ''' <returns>Um BancoDeDados utilizado por este objeto</returns>
    ''' <remarks>Esta propriedade é aplicada quando um objeto é carregado através de um carregar</remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region ' Fim - Properties

    ''' <summary>
    ''' Limpar as propriedades da TipoCaixaBO , trazendo os dados default 
    ''' </summary>
    Public Sub Limpar()
        ' Fields are written directly and the setters are bypassed. The update flag, edit
        ' mode, sync flag and database stay as they were.
        _cdTipoCaixa = Nothing
        _icSincronizado = Nothing
        _nmTipoCaixa = String.Empty
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Retorna se algum atributo sofreu alteração no valor enquanto utilizado,
    ''' Esta propriedade é interna ao sistema e é utilizada para os cadastros e consultas ASSINCRONAS em WebService
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Define um novo banco de dados a ser utilizado
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#Region " Metodos de Persistencia "

    Friend Sub _consultar()
        ' Nothing on a Byte is 0, so code 0 counts as not informed and cannot be looked up.
        ' Usable codes are 1 to 255.
        If Me.CdTipoCaixa = Nothing Then
            Throw New Exception("Erro na consulta da TipoCaixa, não foi informado o código para pesquisa")
        End If
        Dim dal As ITipoCaixaDAL = FabricaDeDados.FabricarTipoCaixaDAL()
        Dim dr As Data.Common.DbDataReader = Nothing

        Try
            dr = dal._consultar(Me.BDados, Me.CdTipoCaixa)
            ' When no row is found, the current values are kept, and the update flag is still
            ' cleared below.
            If dr.Read Then
                ' A NULL column maps to the type default: 0 for numbers, False for flags and
                ' an empty string for the name.
                If Not dr("Cd_TipoCaixa") Is DBNull.Value Then Me.CdTipoCaixa = CType(dr("Cd_TipoCaixa"), Byte) Else Me.CdTipoCaixa = Nothing
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else Me.IcSincronizado = Nothing
                If Not dr("Nm_TipoCaixa") Is DBNull.Value Then Me.NmTipoCaixa = CType(dr("Nm_TipoCaixa"), String) Else Me.NmTipoCaixa = String.Empty
                If Not dr("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = CType(dr("No_CheckSum"), Int32) Else Me.NoCheckSum = CType(Nothing, Int32)
            End If
            ' The setters above raise the update flag for every loaded value that differs, so
            ' the flag is reset only after the whole row has been read.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed even when reading or a conversion fails.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = TipoEdicao.Incluir Then
                Call _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
                Call _alterar()
            Else
                ' With no edit mode set, the choice between insert and update depends on
                ' whether the code already exists. On this path NoEdicaoObjeto is not Alterar,
                ' so _validar skips the checksum check.
                Dim dal As ITipoCaixaDAL = FabricaDeDados.FabricarTipoCaixaDAL()
                If dal._existe(Me.BDados, Me.CdTipoCaixa) Then
                    Call _alterar()
                Else
                    Call _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim TipoCaixaDal As ITipoCaixaDAL = FabricaDeDados.FabricarTipoCaixaDAL()
            ' Validation runs before the insert. A failure throws ErroValidacaoException and
            ' nothing is written.
            Me._validar()

            TipoCaixaDal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()
            Dim TipoCaixaDal As ITipoCaixaDAL = FabricaDeDados.FabricarTipoCaixaDAL()

            ' Como o sistema utiliza muito recurso de colaboração, foi feita a validação que verifica se o objeto foi alterado desde o inicio de sua utilização
            If Me._registroFoiAlterado Then
                ' This runs only when a compared field differs from the stored row. If the row
                ' no longer exists, the clone keeps the copied values and compares equal, so
                ' no update is sent.
                TipoCaixaDal._alterar(Me.BDados, Me)
            End If

            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim TipoCaixaDal As ITipoCaixaDAL = FabricaDeDados.FabricarTipoCaixaDAL()

            ' Deletes by code alone, with no validation and no checksum check.
            TipoCaixaDal._excluir(Me.BDados, Me.CdTipoCaixa)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se o objeto e igual no banco de dados
    ''' </summary>
    ''' <remarks>Utilizado para verificar colaboração no sistema</remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts from this object's values, and _consultar overwrites them with the
        ' stored row, so pending edits on this object are kept. If IcSincronizando skipped
        ' validation and the code is 0, _consultar throws here.
        Dim novoTipoCaixaBO As TipoCaixaBO = Me._clonarObjeto
        novoTipoCaixaBO._consultar()
        Dim configuracaoEIgual As Boolean = Me._objetoEIgual(novoTipoCaixaBO)
        Return Not (configuracaoEIgual)
    End Function

    Friend Function _clonarObjeto() As TipoCaixaBO
        Dim novoTipoCaixaBO As New TipoCaixaBO(Me.BDados)
        With novoTipoCaixaBO
            .CdTipoCaixa = Me.CdTipoCaixa
            .IcSincronizado = Me.IcSincronizado
            .NmTipoCaixa = Me.NmTipoCaixa
        End With
        Return novoTipoCaixaBO
    End Function

    ''' <summary>
    ''' NoCheckSum is neither copied nor compared, so a checksum difference alone never makes
    ''' the record count as changed.
    ''' </summary>
    Friend Function _objetoEIgual(TipoCaixaBO As TipoCaixaBO) As Boolean
        With TipoCaixaBO
            If .CdTipoCaixa <> Me.CdTipoCaixa Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmTipoCaixa <> Me.NmTipoCaixa Then Return False
        End With
        Return True
    End Function


    Private Function _consultarIdentificadorTipoCaixa(ByRef dal As ITipoCaixaDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Every failure is collected before anything is thrown, so the caller receives the whole
    ''' list in one ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ITipoCaixaDAL = FabricaDeDados.FabricarTipoCaixaDAL()
        Dim erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' esta propriedade esta informando se a classe esta sendo manipulada por outro sistema, portanto vamos ignorar as demais validações
        If IcSincronizando Then Exit Sub

        ' Obtem o hash do objeto para ver se já existe, se for diferente -> erro, se for o mesmo esta ok
        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            ' Optimistic concurrency: NoCheckSum must still hold the value read at load time.
            ' Example: the record is loaded with 1500, another user saves, and the stored
            ' value becomes 1620. Because 1620 differs from 1500, the edit is rejected until
            ' the record is read again.
            Dim hashCode As Int32 = dal._obterNoCheckSum(Me.BDados, Me.CdTipoCaixa)
            If Not hashCode = Me.NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdTipoCaixa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        ' Code 0 is reported as missing because Nothing on a Byte is 0.
        If Me.CdTipoCaixa = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdTipoCaixa", "Obrigatório"))
            existeErro = True
        End If
        If existeErro Then
            ' The message shows the code as given, so a missing code appears as 0.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Caixa {0}", Me.CdTipoCaixa.ToString()), Nothing, erros)
        End If
    End Sub

#End Region

End Class
