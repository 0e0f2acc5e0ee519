' Holds one product history record in memory, loads it from the database and writes it back
' through the DAL that FabricaDeDados builds. Each data setter raises a dirty flag. _consultar
' clears that flag after a load, and FoiAtualizado reports it. _salvar picks insert or update from
' NoEdicaoObjeto, or asks the DAL whether the record exists when neither mode is set. An update
' runs _validar, then reloads a copy of the record and writes only when that copy differs from
' this object in the compared fields.
Imports System.Data.Common
Imports System.ServiceModel
Imports BriviLio.Valor.Comum.Enumerador

Public Class HistoricoProdutoBO
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _dtFimAlteracao As DateTime
    Private _dtInicioAlteracao As DateTime
    Private _icSincronizado As Boolean
    Private _nmProduto As String
    ''' <summary>
    ''' The DAL compares this value in _validar to tell whether the stored record changed since this
    ''' object was loaded. Its setter does not raise the dirty flag.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' This is the dirty flag. Nothing for a Boolean is False, so a new object starts clean. Only
    ''' the data setters set it, and _consultar clears it after a load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer
#Region "Propriedades"
    ''' <summary>
    ''' Every DAL call in the class receives the BancoDeDados kept here, so the object needs it
    ''' before any operation. DefinirBDados can replace it later.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
 
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            ' Assigning an equal value leaves the dirty flag unchanged, so reloading the same data
            ' does not mark the object as changed. Each data setter below follows the same
            ' pattern.
            If Not Me._cdPessoaUsuaria = Value Then
                Me._cdPessoaUsuaria = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProduto() As Integer
        Get
            Return Me._cdProduto
        End Get
        Set(ByVal Value As Integer)
            If Not Me._cdProduto = Value Then
                Me._cdProduto = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtFimAlteracao() As DateTime
        Get
            Return Me._dtFimAlteracao
        End Get
        Set(ByVal Value As DateTime)
            If Not Me._dtFimAlteracao = Value Then
                Me._dtFimAlteracao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtInicioAlteracao() As DateTime
        Get
            Return Me._dtInicioAlteracao
        End Get
        Set(ByVal Value As DateTime)
            If Not Me._dtInicioAlteracao = Value Then
                Me._dtInicioAlteracao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If Not Me._icSincronizado = Value Then
                Me._icSincronizado = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProduto() As String
        Get
            Return Me._nmProduto
        End Get
        Set(ByVal Value As String)
            ' With VB string comparison, Nothing and an empty string compare equal, so switching
            ' between them does not mark the object dirty.
            If Not Me._nmProduto = Value Then
                Me._nmProduto = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

     ''' <summary>
     ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are control values. Their setters assign
     ''' without touching the dirty flag.
     ''' </summary>
     Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal Value As Integer)
            Me._noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal Value As TipoEdicao)
            Me._noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            Me._icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
#End Region
#Region "Métodos"
    ''' <summary>
    ''' The fields are written directly, bypassing the setters, so the dirty flag keeps its current
    ''' value. DateTime fields go back to DateTime.MinValue. NoEdicaoObjeto, IcSincronizando and the
    ''' BancoDeDados are left unchanged.
    ''' </summary>
    Public Sub Limpar()
        Me._cdPessoaUsuaria = Nothing
        Me._cdProduto = Nothing
        Me._dtFimAlteracao = Nothing
        Me._dtInicioAlteracao = Nothing
        Me._icSincronizado = Nothing
        Me._nmProduto = String.Empty
        Me._noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region
#Region "Operações"

    ''' <summary>
    ''' Reads the record the DAL returns for key 0 and copies each column through the setters.
    ''' DBNull becomes 0, DateTime.MinValue, False or an empty string. If the reader has no row,
    ''' every field keeps its value.
    ''' </summary>
    Friend Sub _consultar() 
        Dim dal As IHistoricoProdutoDAL = FabricaDeDados.FabricarHistoricoProdutoDAL
        Dim dr As DbDataReader = Nothing
        Try
            dr = dal._consultar(BDados, 0)
            If dr.Read Then
                If Not dr("Cd_PessoaUsuaria")Is DBNull.Value Then
                    Me.CdPessoaUsuaria = (dr("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If Not dr("Cd_Produto")Is DBNull.Value Then
                    Me.CdProduto = (dr("Cd_Produto"))
                Else
                    Me.CdProduto = 0
                End If
                If Not dr("Dt_FimAlteracao")Is DBNull.Value Then
                    Me.DtFimAlteracao = (dr("Dt_FimAlteracao"))
                Else
                    Me.DtFimAlteracao = Nothing
                End If
                If Not dr("Dt_InicioAlteracao")Is DBNull.Value Then
                    Me.DtInicioAlteracao = (dr("Dt_InicioAlteracao"))
                Else
                    Me.DtInicioAlteracao = Nothing
                End If
                If Not dr("Ic_Sincronizado")Is DBNull.Value Then
                    Me.IcSincronizado = (dr("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If
                If Not dr("Nm_Produto")Is DBNull.Value Then
                    Me.NmProduto = (dr("Nm_Produto"))
                Else
                    Me.NmProduto = String.Empty
                End If
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' This runs even when no row was read, so the current values become the clean
            ' baseline. Without it, the setter calls above would leave the flag True.
            Me._icFoiAtualizado = False
        Catch e As Exception
            Throw e
        Finally
            ' The reader is closed whether the load succeeded or threw.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inclusao inserts and Alteracao updates. Any other mode asks the DAL whether the record
    ''' exists and then updates or inserts. On that fallback path _validar skips the checksum test,
    ''' because the test runs only when NoEdicaoObjeto is Alteracao.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Inclusao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then
                Me._alterar()
            Else
                Dim dal As IHistoricoProdutoDAL = FabricaDeDados.FabricarHistoricoProdutoDAL
                If dal._existe(BDados) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch e As Exception
            Throw e
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dal As IHistoricoProdutoDAL = FabricaDeDados.FabricarHistoricoProdutoDAL
            ' Validation runs before the insert, so a validation error leaves the database
            ' untouched.
            Me._validar()
            dal._incluir(BDados, Me)
        Catch e As Exception
            Throw e
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' _validar runs first, so a stale checksum stops the update before any reload or write
            ' happens.
            Me._validar()
            Dim dal As IHistoricoProdutoDAL = FabricaDeDados.FabricarHistoricoProdutoDAL
            'Verifica se o registro foi alterado após ser carregado
            If Me._registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch e As Exception
            Throw e
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IHistoricoProdutoDAL = FabricaDeDados.FabricarHistoricoProdutoDAL
            dal._excluir(BDados)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Copies this object, reloads the copy from the database and reports a change when any
    ''' compared field differs. If the reload finds no row, the copy keeps the copied values and
    ''' compares equal, so _alterar writes nothing.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim orig As HistoricoProdutoBO = Me._clonarObjeto
        orig._consultar()
        Return Not Me._objetoEIgual(orig)
    End Function

#End Region
#Region "Validações"
    ''' <summary>
    ''' The copy is built through the setters and shares this object's BancoDeDados. NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando are not copied, so the copy starts in the default edit
    ''' mode.
    ''' </summary>
    Friend Function _clonarObjeto() As HistoricoProdutoBO
        Dim obj As New HistoricoProdutoBO(BDados)
        With obj
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .DtFimAlteracao = DtFimAlteracao
            .DtInicioAlteracao = DtInicioAlteracao
            .IcSincronizado = IcSincronizado
            .NmProduto = NmProduto
        End With
        Return obj
    End Function

    ''' <summary>
    ''' Only the six data fields are compared. NoCheckSum plays no part in equality.
    ''' </summary>
    Friend Function _objetoEIgual(HistoricoProduto As HistoricoProdutoBO) As Boolean
        With HistoricoProduto
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .CdProduto = CdProduto Then Return False
            If Not .DtFimAlteracao = DtFimAlteracao Then Return False
            If Not .DtInicioAlteracao = DtInicioAlteracao Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .NmProduto = NmProduto Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorHistoricoProduto(ByRef dal As IHistoricoProdutoDAL) As Integer
            Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As IHistoricoProdutoDAL = FabricaDeDados.FabricarHistoricoProdutoDAL
        Dim errors As New List(Of ExceptionValidacaoVO)
        Dim possuiErros As Boolean = False
        ' While IcSincronizando is True no check runs at all, including the checksum test.
        If Me.IcSincronizando Then Exit Sub
        If Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then
            ' Example: the object was loaded with checksum 7 and the DAL now reports 8. The save
            ' is then refused with a validation error on CdHistoricoProduto.
            If Not dal._obterNoCheckSum(BDados) = Me.NoCheckSum Then
                errors.Add(New ExceptionValidacaoVO("CdHistoricoProduto", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                possuiErros = True
            End If
        End If
                    ' Errors are collected before anything is thrown, so the exception carries the
                    ' whole list.
                    If possuiErros Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Historico Produto {0}", Me.CdProduto), Nothing, errors)
        End If
    End Sub
#End Region
#Region "Operações customizadas"


#End Region


End Class
