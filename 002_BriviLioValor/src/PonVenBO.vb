' Holds one PonVen record keyed by CdPessoaUsuaria and CdPonVen, and moves it to and from the
' database through the IPonVenDAL that FabricaDeDados supplies, using the BancoDeDados given at
' construction or through DefinirBDados. _consultar fills the properties from a data reader and
' then clears the change flag that the data setters raise. _salvar chooses insert or update from
' NoEdicaoObjeto, or by asking the DAL whether the key exists. Both paths run _validar first. An
' update needs the stored checksum to match the loaded one, and it is written only when a freshly
' reloaded copy differs on the compared fields.
Imports BriviLio.Valor.Comum

Public Class PonVenBO

#Region " Constructor "

    ''' <summary>
    ''' The BancoDeDados reference is kept and reused by every DAL call and by the clones made in
    ''' _clonarObjeto.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Propriedades "
    Private _cdCaixa As Integer
    Public Property CdCaixa() As Integer
        Get
            Return _cdCaixa
        End Get
        Set(Value As Integer)
            ' Assigning an unchanged value leaves the change flag alone, so FoiAtualizado reports
            ' only real changes; the same pattern holds for each data property down to
            ' NoSequencial.
            If _cdCaixa <> Value Then
                _cdCaixa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdPonVen As Integer
    Public Property CdPonVen() As Integer
        Get
            Return _cdPonVen
        End Get
        Set(Value As Integer)
            If _cdPonVen <> Value Then
                _cdPonVen = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icSincronizado As Boolean
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _nmPonVen As String
    Public Property NmPonVen() As String
        Get
            Return _nmPonVen
        End Get
        Set(Value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so replacing one
            ' with the other does not raise the change flag.
            If _nmPonVen <> Value Then
                _nmPonVen = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dsAbertura As String
    Public Property DsAbertura() As String
        Get
            Return _dsAbertura
        End Get
        Set(Value As String)
            If _dsAbertura <> Value Then
                _dsAbertura = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noSequencial As String
    Public Property NoSequencial() As String
        Get
            Return _noSequencial
        End Get
        Set(Value As String)
            If _noSequencial <> Value Then
                _noSequencial = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set without touching the change flag; _consultar loads it from No_CheckSum and _validar
    ''' compares it with the database value before an update.
    ''' </summary>
    Private _noCheckSum As Integer
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(Value As Integer)
            _noCheckSum = Value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the path in _salvar: Inclusao inserts, Alteracao updates, and any other value lets
    ''' the DAL's existence check decide.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    ''' <summary>
    ''' While true, _validar returns at once, skipping both the checksum test and the required-field
    ''' checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region " Métodos Tabela "
    ''' <summary>
    ''' Fields are reset directly rather than through the properties, so the change flag is not
    ''' raised; Integers become 0, the Boolean False and strings empty, while NoEdicaoObjeto,
    ''' IcSincronizando and BDados keep their values.
    ''' </summary>
    Public Sub Limpar()

        _cdCaixa = Nothing
        _cdPessoaUsuaria = Nothing
        _cdPonVen = Nothing
        _icSincronizado = Nothing
        _nmPonVen = String.Empty
        _dsAbertura = String.Empty
        _noSequencial = String.Empty
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' Raised by the data setters and cleared at the end of _consultar, so after a load it stays
    ''' False until a property really changes.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Private _idConexaoCarregada As Integer

    Public Sub DefinirBDados(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Consultar "

    ''' <summary>
    ''' Both key parts must be nonzero; the DAL receives the BancoDeDados, a 0, the two keys and an
    ''' empty string, and only the first row is read.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdPonVen = 0 Then Throw New System.Exception("Erro na consulta da PonVen, não foi informado o código para pesquisa")
        Dim dal As IPonVenDAL = FabricaDeDados.FabricarPonVenDAL
        Dim reader As System.Data.Common.DbDataReader = Nothing
        Try
            reader = dal._consultar(Me.BDados, 0, Me.CdPessoaUsuaria, Me.CdPonVen, "")
            ' If no row matches, the properties keep their previous values and no error is raised,
            ' though the change flag is still cleared below.
            If reader.Read Then
                ' A DBNull column becomes 0, False or an empty string; values go through the
                ' properties, which raise the change flag.
                If reader("Cd_Caixa") IsNot DBNull.Value Then : Me.CdCaixa = CInt(reader("Cd_Caixa")) : Else : Me.CdCaixa = Nothing : End If
                If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then : Me.CdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria")) : Else : Me.CdPessoaUsuaria = Nothing : End If
                If reader("Cd_PonVen") IsNot DBNull.Value Then : Me.CdPonVen = CInt(reader("Cd_PonVen")) : Else : Me.CdPonVen = Nothing : End If
                If reader("Ic_Sincronizado") IsNot DBNull.Value Then : Me.IcSincronizado = CBool(reader("Ic_Sincronizado")) : Else : Me.IcSincronizado = Nothing : End If
                If reader("Nm_PonVen") IsNot DBNull.Value Then : Me.NmPonVen = CStr(reader("Nm_PonVen")) : Else : Me.NmPonVen = String.Empty : End If
                If reader("Ds_Abertura") IsNot DBNull.Value Then : Me.DsAbertura = CStr(reader("Ds_Abertura")) : Else : Me.DsAbertura = String.Empty : End If
                If reader("No_Sequencial") IsNot DBNull.Value Then : Me.NoSequencial = CStr(reader("No_Sequencial")) : Else : Me.NoSequencial = String.Empty : End If
                If reader("No_CheckSum") IsNot DBNull.Value Then : Me.NoCheckSum = CInt(reader("No_CheckSum")) : Else : Me.NoCheckSum = 0 : End If
            End If
            ' Cleared after the assignments above, so a freshly loaded object does not report
            ' itself as updated.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

#End Region

#Region " Salvar "

    ''' <summary>
    ''' Example: with NoEdicaoObjeto neither Inclusao nor Alteracao and a row stored for keys (7,
    ''' 3), _existe returns True and the object is updated; with no such row it is inserted.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                Me._alterar()
            Else
                Dim dal As IPonVenDAL = FabricaDeDados.FabricarPonVenDAL
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdPonVen) Then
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
            Dim dal As IPonVenDAL = FabricaDeDados.FabricarPonVenDAL
            ' A CdPonVen of 0 asks the DAL for a new identifier before validation, so the
            ' required-key check in _validar passes for a fresh record.
            If Me.CdPonVen = Nothing Then Me.CdPonVen = Me._consultarIdentificadorPonVen(dal)
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation, including the checksum test, runs before the comparison, so a stale
            ' object is rejected even when nothing in it differs.
            Me._validar()
            Dim dal As IPonVenDAL = FabricaDeDados.FabricarPonVenDAL
            ' _registroFoiAlterado reloads the stored row, so an update costs an extra read; when
            ' the compared fields match, no write happens.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IPonVenDAL = FabricaDeDados.FabricarPonVenDAL
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdPonVen)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone carries the key, _consultar overwrites it with the stored row, and the result is
    ''' True when any compared field differs from this object.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objOriginal As PonVenBO = Me._clonarObjeto
        objOriginal._consultar()
        Return Not Me._objetoEIgual(objOriginal)
    End Function

    ''' <summary>
    ''' Copies only CdCaixa, CdPessoaUsuaria, CdPonVen, IcSincronizado and NmPonVen and shares the
    ''' same BancoDeDados; the other fields keep their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As PonVenBO
        _clonarObjeto = New PonVenBO(BDados)
        With _clonarObjeto
            .CdCaixa = Me.CdCaixa
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdPonVen = Me.CdPonVen
            .IcSincronizado = Me.IcSincronizado
            .NmPonVen = Me.NmPonVen
        End With
    End Function

    ''' <summary>
    ''' Compares the same five fields that _clonarObjeto copies; DsAbertura, NoSequencial and
    ''' NoCheckSum take no part.
    ''' </summary>
    Friend Function _objetoEIgual(PonVenBO As PonVenBO) As Boolean
        With PonVenBO
            If Not .CdCaixa = Me.CdCaixa Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdPonVen = Me.CdPonVen Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NmPonVen = Me.NmPonVen Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorPonVen(ByRef dal As IPonVenDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region " Validar "

    Private Sub _validar()

        Dim dal As IPonVenDAL = FabricaDeDados.FabricarPonVenDAL
        Dim itens As New List(Of ExceptionValidacaoVO)
        Dim possuiErro As Boolean = False

        If Me.IcSincronizando Then Exit Sub

        'VERIFICA SE O REGISTRO FOI ALTERADO APÓS A CARGA
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' Example: loaded with NoCheckSum 41, if the stored row now reports 42 the update is
            ' refused as stale; the check runs only for Alteracao, not on the existence-based path
            ' in _salvar.
            Dim noCheckSumAtual As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdPonVen)
            If noCheckSumAtual <> Me.NoCheckSum Then
                itens.Add(New ExceptionValidacaoVO("CdPonVen", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                possuiErro = True
            End If
        End If

        ' Every failing rule is collected before throwing, so one ErroValidacaoException lists all
        ' problems; a key of 0 counts as missing.
        If Me.CdPessoaUsuaria = Nothing Then
            itens.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            possuiErro = True
        End If
        If Me.CdPonVen = Nothing Then
            itens.Add(New ExceptionValidacaoVO("CdPonVen", "Obrigatório"))
            possuiErro = True
        End If
        ' Nothing equals String.Empty under VB comparison, so a null name fails just like an empty
        ' one.
        If Me.NmPonVen = String.Empty Then
            itens.Add(New ExceptionValidacaoVO("NmPonVen", "Obrigatório"))
            possuiErro = True
        End If

        If possuiErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da PonVen {0}", Me.CdPonVen.ToString), Nothing, itens)

    End Sub

#End Region

End Class
