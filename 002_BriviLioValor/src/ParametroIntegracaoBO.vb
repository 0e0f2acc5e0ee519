' Holds the integration parameters of one user person, keyed by the user person code alone, and
' moves them between memory and the database through the DAL that FabricaDeDados builds. The
' setters of data fields raise a change flag only on a real difference; _consultar loads the row
' through those setters and then clears the flag, so FoiAtualizado afterwards reflects only later
' edits. _salvar chooses insert or update from NoEdicaoObjeto, or from whether a row for the code
' exists. Both routes run _validar, and an update is written only when a copy reloaded from the
' database differs in some data field. In Alterar mode the checksum taken at load time must still
' match the stored one.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class ParametroIntegracaoBO

#Region "Atributos"

    Private _conexao As DbConnection
    Private _cdCondPagVendaACredito As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoIntegracao As Integer
    Private _dsConexao As String
    Private _dsDB As String
    Private _dsLogin As String
    Private _dsSenha As String
    Private _dsServidor As String
    Private _icSincronizado As Boolean
    Private _idEmpresa As Integer
    Private _noPorta As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' False until a data setter changes a value; _consultar resets it to False after loading.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region

#Region "Construtores"
    ''' <summary>
    ''' The BancoDeDados received here is used for every DAL call and is handed to clones;
    ''' DefinirBDados can swap it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdCondPagVendaACredito As Integer
        Get
            Return (_cdCondPagVendaACredito)
        End Get
        Set(value As Integer)
            ' Assigns and raises the change flag only when the value differs, so repeating the
            ' current value is not an edit.
            If _cdCondPagVendaACredito <> value Then
                _cdCondPagVendaACredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return (_cdPessoaUsuaria)
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoIntegracao As Integer
        Get
            Return (_cdTipoIntegracao)
        End Get
        Set(value As Integer)
            If _cdTipoIntegracao <> value Then
                _cdTipoIntegracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsConexao As String
        Get
            Return (_dsConexao)
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them is not counted as a change.
            If _dsConexao <> value Then
                _dsConexao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsDB As String
        Get
            Return (_dsDB)
        End Get
        Set(value As String)
            If _dsDB <> value Then
                _dsDB = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsLogin As String
        Get
            Return (_dsLogin)
        End Get
        Set(value As String)
            If _dsLogin <> value Then
                _dsLogin = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSenha As String
        Get
            Return (_dsSenha)
        End Get
        Set(value As String)
            ' Handled like every other text field: it is compared in _objetoEIgual, so editing
            ' only this value still causes an update.
            If _dsSenha <> value Then
                _dsSenha = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsServidor As String
        Get
            Return (_dsServidor)
        End Get
        Set(value As String)
            If _dsServidor <> value Then
                _dsServidor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return (_icSincronizado)
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdEmpresa As Integer
        Get
            Return (_idEmpresa)
        End Get
        Set(value As Integer)
            If _idEmpresa <> value Then
                _idEmpresa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPorta As Integer
        Get
            Return (_noPorta)
        End Get
        Set(value As Integer)
            If _noPorta <> value Then
                _noPorta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return (_noCheckSum)
        End Get
        Set(value As Integer)
            ' Checksum, edit mode and sync flag are bookkeeping, so their setters never touch the
            ' change flag.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return (_noEdicaoObjeto)
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return (_icSincronizando)
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Metodos Publicos"

    ''' <summary>
    ''' Sets the fields directly, bypassing the setters, so the change flag keeps its value; numeric
    ''' fields go to zero, text to empty, and the edit mode and sync flag are left as they are.
    ''' </summary>
    Public Sub Limpar()

        _cdCondPagVendaACredito = Nothing
        _cdPessoaUsuaria = Nothing
        _cdTipoIntegracao = Nothing
        _dsConexao = String.Empty
        _dsDB = String.Empty
        _dsLogin = String.Empty
        _dsSenha = String.Empty
        _dsServidor = String.Empty
        _icSincronizado = Nothing
        _idEmpresa = Nothing
        _noPorta = Nothing
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' True when some data setter changed a value since construction or the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function


    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


#End Region

#Region "Metodos Privados"

    Friend Sub _consultar()

        ' The user code is the whole key, so zero is rejected before the database is reached.
        If CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ParametroIntegracao, não foi informado o código para pesquisa")
        End If

        Dim dal As IParametroIntegracaoDAL = FabricaDeDados.FabricarParametroIntegracaoDAL
        Dim dr As DbDataReader = Nothing

        Try
            ' The reader is expected to return at most the row for this code; only its first row
            ' is used.
            dr = dal._consultar(BDados, CdPessoaUsuaria)

            ' With no matching row, all fields keep their current values, yet the change flag is
            ' still cleared below.
            If dr.Read Then

                ' Each column is copied through its setter, and a null column becomes zero, False
                ' or an empty string, the same values Limpar writes.
                If dr("Cd_CondPagVendaACredito") IsNot DBNull.Value Then
                    CdCondPagVendaACredito = dr("Cd_CondPagVendaACredito")
                Else
                    CdCondPagVendaACredito = Nothing
                End If

                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If dr("Cd_TipoIntegracao") IsNot DBNull.Value Then
                    CdTipoIntegracao = dr("Cd_TipoIntegracao")
                Else
                    CdTipoIntegracao = Nothing
                End If

                If dr("Ds_Conexao") IsNot DBNull.Value Then
                    DsConexao = dr("Ds_Conexao")
                Else
                    DsConexao = String.Empty
                End If

                If dr("Ds_DB") IsNot DBNull.Value Then
                    DsDB = dr("Ds_DB")
                Else
                    DsDB = String.Empty
                End If

                If dr("Ds_Login") IsNot DBNull.Value Then
                    DsLogin = dr("Ds_Login")
                Else
                    DsLogin = String.Empty
                End If

                If dr("Ds_Senha") IsNot DBNull.Value Then
                    DsSenha = dr("Ds_Senha")
                Else
                    DsSenha = String.Empty
                End If

                If dr("Ds_Servidor") IsNot DBNull.Value Then
                    DsServidor = dr("Ds_Servidor")
                Else
                    DsServidor = String.Empty
                End If

                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If

                If dr("Id_Empresa") IsNot DBNull.Value Then
                    IdEmpresa = dr("Id_Empresa")
                Else
                    IdEmpresa = Nothing
                End If

                If dr("No_Porta") IsNot DBNull.Value Then
                    NoPorta = dr("No_Porta")
                Else
                    NoPorta = Nothing
                End If

                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If

            End If

            ' Loading through the setters raised the change flag, so clearing it here marks the
            ' object as in step with the database.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex

        Finally
            ' Closes the reader whether the load succeeded or threw.
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub

    Friend Sub _salvar()

        Try

            ' An explicit Incluir or Alterar mode is obeyed as given. Otherwise the DAL is asked
            ' whether a row for CdPessoaUsuaria exists, choosing update or insert.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then

                _incluir()

            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

                _alterar()

            Else
                Dim dal As IParametroIntegracaoDAL = FabricaDeDados.FabricarParametroIntegracaoDAL

                If dal._existe(BDados, CdPessoaUsuaria) Then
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

        Try

            Dim dal As IParametroIntegracaoDAL = FabricaDeDados.FabricarParametroIntegracaoDAL

            ' Validation runs first, so a failed check leaves the database unchanged.
            _validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar()

        Try

            ' _validar only compares checksums in Alterar mode. Coming from _salvar's existence
            ' check the mode is not Alterar, so only the comparison below decides whether to
            ' write.
            _validar()
            Dim dal As IParametroIntegracaoDAL = FabricaDeDados.FabricarParametroIntegracaoDAL

            ' The update is skipped when the stored row already holds the same values.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try
            Dim dal As IParametroIntegracaoDAL = FabricaDeDados.FabricarParametroIntegracaoDAL

            ' Removes by user code alone; no validation or checksum test runs first.
            dal._excluir(BDados, CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Clones the current values, reloads the clone from the database by the same code and
    ''' compares. If only NoPorta went from 1433 to 1434, the reloaded clone holds 1433,
    ''' _objetoEIgual returns False and this returns True. If no row exists, the clone keeps the
    ''' current values and this returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim boOriginal As ParametroIntegracaoBO = _clonarObjeto()
        boOriginal._consultar()

        Return Not _objetoEIgual(boOriginal)

    End Function

    Friend Function _clonarObjeto() As ParametroIntegracaoBO

        ' The clone shares this BancoDeDados and copies every data field through the setters;
        ' NoCheckSum, edit mode and sync flag stay at their defaults.
        Dim boClone As New ParametroIntegracaoBO(BDados)
        With boClone
            .CdCondPagVendaACredito = Me.CdCondPagVendaACredito
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoIntegracao = Me.CdTipoIntegracao
            .DsConexao = Me.DsConexao
            .DsDB = Me.DsDB
            .DsLogin = Me.DsLogin
            .DsSenha = Me.DsSenha
            .DsServidor = Me.DsServidor
            .IcSincronizado = Me.IcSincronizado
            .IdEmpresa = Me.IdEmpresa
            .NoPorta = Me.NoPorta
        End With

        Return boClone

    End Function

    ''' <summary>
    ''' Every field copied by _clonarObjeto is compared here, and NoCheckSum is not, so a checksum
    ''' difference alone never counts as a change.
    ''' </summary>
    Friend Function _objetoEIgual(ParametroIntegracaoBO As ParametroIntegracaoBO) As Boolean

        With ParametroIntegracaoBO
            If .CdCondPagVendaACredito <> CdCondPagVendaACredito Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdTipoIntegracao <> CdTipoIntegracao Then Return False
            If .DsConexao <> DsConexao Then Return False
            If .DsDB <> DsDB Then Return False
            If .DsLogin <> DsLogin Then Return False
            If .DsSenha <> DsSenha Then Return False
            If .DsServidor <> DsServidor Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .IdEmpresa <> IdEmpresa Then Return False
            If .NoPorta <> NoPorta Then Return False
        End With

        Return True

    End Function

    Private Function _consultarIdentificadorParametroIntegracao(ByRef dal As IParametroIntegracaoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()

        Dim dal As IParametroIntegracaoDAL = FabricaDeDados.FabricarParametroIntegracaoDAL
        Dim exVO As New List(Of ExceptionValidacaoVO)
        Dim erroValidacao As Boolean = Nothing

        ' While IcSincronizando is set, validation is skipped entirely.
        If Me.IcSincronizando Then Exit Sub


        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

            ' NoCheckSum was taken when the row was loaded, so a different stored value means the
            ' row changed since then and the update is refused.
            Dim checksumBanco As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria)

            If checksumBanco <> Me.NoCheckSum Then
                exVO.Add(New ExceptionValidacaoVO("CdParametroIntegracao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erroValidacao = True
            End If

        End If


        ' Failures gathered in exVO are raised together in one ErroValidacaoException whose
        ' message names the user code.
        If erroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, exVO)
        End If


    End Sub

#End Region

End Class
