' Holds one import-layout record identified by the pair IdAdministradoraCartao and
' NoLeiauteImportacaoEDI, and reads and writes it through LeiauteImportacaoEDIDALSqlServer on the
' held BancoDeDados. The setters of the four data properties raise a dirty flag only on a real
' change, and _consultar clears that flag after loading. _salvar picks insert or update from
' NoEdicaoObjeto, or from an existence check on the key pair when the mode is neither. Before an
' update, _alterar validates, then reloads a clone from the database and writes only if the stored
' row differs from this object.
Imports System.Data.Common

Public Class LeiauteImportacaoEDIBO
#Region "Atributos"
    ''' <summary>
    ''' Filled on first use by LeiauteImportacaoEDIDAL; the data methods below each create their own
    ''' DAL instance rather than using this one.
    ''' </summary>
    Private _LeiauteImportacaoEDIDAL As LeiauteImportacaoEDIDALSqlServer
    Private _idAdministradoraCartao As Int32
    Private _noLeiauteImportacaoEDI As Int32
    Private _dsLeiauteImportacaoEDI As String
    Private _dtInicioUtilizacao As DateTime
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: set by the data-property setters when a value actually changes, cleared at the
    ''' end of _consultar, read through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region
#Region "Construtor"
    ''' <summary>
    ''' Creates the DAL on the first call and returns that same instance on later calls.
    ''' </summary>
    Public Function LeiauteImportacaoEDIDAL() As LeiauteImportacaoEDIDALSqlServer
        If _LeiauteImportacaoEDIDAL Is Nothing Then
            _LeiauteImportacaoEDIDAL = New LeiauteImportacaoEDIDALSqlServer
        End If
        Return _LeiauteImportacaoEDIDAL
    End Function
    ''' <summary>
    ''' The given database handle is kept and passed to every DAL call this object makes.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region
#Region "Propriedades"

    Public Property IdAdministradoraCartao() As Int32
        Get
            Return _idAdministradoraCartao
        End Get
        Set(ByVal value As Int32)
            ' Assigning the value already held leaves the dirty flag as it is, so reloading
            ' identical data does not mark the object changed.
            If _idAdministradoraCartao <> value Then
                _idAdministradoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLeiauteImportacaoEDI() As Int32
        Get
            Return _noLeiauteImportacaoEDI
        End Get
        Set(ByVal value As Int32)
            If _noLeiauteImportacaoEDI <> value Then
                _noLeiauteImportacaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsLeiauteImportacaoEDI() As String
        Get
            Return _dsLeiauteImportacaoEDI
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and the empty string as equal, so switching
            ' between them does not mark the object changed.
            If _dsLeiauteImportacaoEDI <> value Then
                _dsLeiauteImportacaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtInicioUtilizacao() As DateTime
        Get
            Return _dtInicioUtilizacao
        End Get
        Set(ByVal value As DateTime)
            If _dtInicioUtilizacao <> value Then
                _dtInicioUtilizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the data properties, setting the checksum never raises the dirty flag.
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
    ''' Writes the fields directly, bypassing the setters, so the dirty flag keeps its value;
    ''' NoCheckSum and NoEdicaoObjeto are left untouched.
    ''' </summary>
    Public Sub Limpar()
        _idAdministradoraCartao = 0
        _noLeiauteImportacaoEDI = 0
        _dsLeiauteImportacaoEDI = String.Empty
        ' Nothing assigned to a DateTime gives DateTime.MinValue.
        _dtInicioUtilizacao = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Friend Sub _consultar()
        ' Comparing an Int32 with Nothing tests for 0, so either key part being 0 counts as
        ' missing and raises the error.
        If Me.IdAdministradoraCartao = Nothing OrElse Me.NoLeiauteImportacaoEDI = Nothing Then
            Throw New Exception("Erro na consulta da LeiauteImportacaoEDI, não foi informado o código para pesquisa")
        End If
        Dim ImportacaoDAL As New LeiauteImportacaoEDIDALSqlServer
        Dim reader As DbDataReader = Nothing
        Try
            ' Only the key pair narrows the query; the last argument is passed as Nothing.
            reader = ImportacaoDAL._consultar(Me.BDados, Me.IdAdministradoraCartao, Me.NoLeiauteImportacaoEDI, Nothing)
            ' When no row matches, the fields keep their current values, yet the dirty flag is
            ' still cleared below.
            If reader.Read Then
                If reader("IdAdministradoraCartao") IsNot DBNull.Value Then
                    Me.IdAdministradoraCartao = reader("IdAdministradoraCartao")
                Else
                    Me.IdAdministradoraCartao = Nothing
                End If
                If reader("NoLeiauteImportacaoEDI") IsNot DBNull.Value Then
                    Me.NoLeiauteImportacaoEDI = reader("NoLeiauteImportacaoEDI")
                Else
                    Me.NoLeiauteImportacaoEDI = Nothing
                End If
                If reader("DsLeiauteImportacaoEDI") IsNot DBNull.Value Then
                    Me.DsLeiauteImportacaoEDI = reader("DsLeiauteImportacaoEDI")
                Else
                    Me.DsLeiauteImportacaoEDI = String.Empty
                End If
                If reader("DtInicioUtilizacao") IsNot DBNull.Value Then
                    Me.DtInicioUtilizacao = reader("DtInicioUtilizacao")
                Else
                    Me.DtInicioUtilizacao = Nothing
                End If
                If reader("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = reader("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Loading goes through the setters, which raise the dirty flag; clearing it here makes
            ' a freshly loaded object count as unchanged.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on failure; it is Nothing only when the DAL call
            ' itself threw.
            If reader IsNot Nothing Then
                reader.Close()
            End If

        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Incluir and Alterar force the operation. Any other mode asks the DAL whether the key
            ' pair exists: for example, IdAdministradoraCartao 3 with NoLeiauteImportacaoEDI 1
            ' leads to an update if present and an insert if absent.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim dal As New LeiauteImportacaoEDIDALSqlServer
                If dal._existe(Me.BDados, Me.IdAdministradoraCartao, Me.NoLeiauteImportacaoEDI) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dal As New LeiauteImportacaoEDIDALSqlServer
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation runs first, so a missing key part or description throws before the
            ' database is read for the comparison.
            Me._validar()
            Dim dal As New LeiauteImportacaoEDIDALSqlServer
            ' The write is skipped when the stored row already matches this object.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As New LeiauteImportacaoEDIDALSqlServer
            dal._excluir(Me.BDados, Me.IdAdministradoraCartao, Me.NoLeiauteImportacaoEDI)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a clone with this object's values, reloads the clone from the database and compares.
    ''' If no stored row exists, the clone keeps the copied values, compares equal, and the result
    ''' is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim CoImportacaoEDIBO As LeiauteImportacaoEDIBO = Me._clonarObjeto
        CoImportacaoEDIBO._consultar()
        Return Not Me._objetoEIgual(CoImportacaoEDIBO)

    End Function

    Friend Function _clonarObjeto() As LeiauteImportacaoEDIBO
        ' The clone gets this object's BancoDeDados, so its reload runs against the same database.
        Dim CoImportacaoEDIBO As LeiauteImportacaoEDIBO = New LeiauteImportacaoEDIBO(Me.BDados)
        With CoImportacaoEDIBO
            .IdAdministradoraCartao = Me.IdAdministradoraCartao
            .NoLeiauteImportacaoEDI = Me.NoLeiauteImportacaoEDI
            .DsLeiauteImportacaoEDI = Me.DsLeiauteImportacaoEDI
            .DtInicioUtilizacao = Me.DtInicioUtilizacao
        End With
        Return CoImportacaoEDIBO
    End Function

    ''' <summary>
    ''' Compares the two key parts, the description and the start date. NoCheckSum is not compared,
    ''' so a checksum difference alone never counts as a change.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LeiauteImportacaoEDIBO As LeiauteImportacaoEDIBO) As Boolean
        With LeiauteImportacaoEDIBO
            If .IdAdministradoraCartao <> Me.IdAdministradoraCartao Then
                Return False
            End If
            If .NoLeiauteImportacaoEDI <> Me.NoLeiauteImportacaoEDI Then
                Return False
            End If
            If .DsLeiauteImportacaoEDI <> Me.DsLeiauteImportacaoEDI Then
                Return False
            End If
            If .DtInicioUtilizacao <> Me.DtInicioUtilizacao Then
                Return False
            End If
            Return True
        End With
    End Function

    Private Function _consultarIdentificadorLeiauteImportacaoEDI(ByRef dal As LeiauteImportacaoEDIDALSqlServer) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects every missing field before throwing, so one ErroValidacaoException lists them all.
    ''' The description check also fails for Nothing because of VB string comparison.
    ''' </summary>
    Private Sub _validar()
        Dim excecoesValidacao As New List(Of ExceptionValidacaoVO)
        Dim contemErro As Boolean = False
        If Me.IdAdministradoraCartao = Nothing Then
            excecoesValidacao.Add(New ExceptionValidacaoVO("IdAdministradoraCartao", "Obrigatório"))
            contemErro = True
        End If
        If Me.NoLeiauteImportacaoEDI = Nothing Then

            excecoesValidacao.Add(New ExceptionValidacaoVO("NoLeiauteImportacaoEDI", "Obrigatório"))
            contemErro = True
        End If
        If Me.DsLeiauteImportacaoEDI = String.Empty Then
            excecoesValidacao.Add(New ExceptionValidacaoVO("DsLeiauteImportacaoEDI", "Obrigatório"))
            contemErro = True
        End If
        If contemErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdAdministradoraCartao.ToString), Nothing, excecoesValidacao)
        End If
    End Sub

#End Region
End Class
