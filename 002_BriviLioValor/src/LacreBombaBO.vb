' Holds one LacreBomba record, identified by CdBomba, CdLacreBomba and CdPessoaUsuaria together,
' and loads, saves and deletes it through the ILacreBombaDAL that FabricaDeDados builds. Data
' property setters mark the object changed when a value differs, and both load methods clear that
' mark after filling it. _salvar chooses insert or update from NoEdicaoObjeto, or asks the DAL
' whether the key exists; both paths run _validar first. An update reaches the DAL only when a
' reloaded clone differs from this object, and for Alterar edits the checksum read at load time
' must still match the stored one.
Imports BriviLio.Valor.Comum

Public Class LacreBombaBO

#Region "Atributos"

    Private _cdBomba As Integer
    Private _cdLacreBomba As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dsLacreBomba As String
    Private _dtAplicacaoLacreBomba As DateTime
    Private _icSincronizado As Boolean
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set only by the tracked setters when the value really changes and cleared at the end of each
    ''' load; NoCheckSum, NoEdicaoObjeto, IcSincronizando and Limpar never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

#Region "Construtores"

    ''' <summary>
    ''' The BancoDeDados given here is the one every DAL call of this object uses until
    ''' DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdBomba() As Integer
        Get
            Return _cdBomba
        End Get
        Set(ByVal value As Integer)
            If _cdBomba <> value Then
                _cdBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdLacreBomba() As Integer
        Get
            Return _cdLacreBomba
        End Get
        Set(ByVal value As Integer)
            If _cdLacreBomba <> value Then
                _cdLacreBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsLacreBomba() As String
        Get
            Return _dsLacreBomba
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so setting an empty
            ' description over an unset one does not mark the object changed.
            If _dsLacreBomba <> value Then
                _dsLacreBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtAplicacaoLacreBomba() As DateTime
        Get
            Return _dtAplicacaoLacreBomba
        End Get
        Set(ByVal value As DateTime)
            If _dtAplicacaoLacreBomba <> value Then
                _dtAplicacaoLacreBomba = value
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

    ''' <summary>
    ''' Not tracked as a change; _validar compares it against the database value when NoEdicaoObjeto
    ''' is Alterar.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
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

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so the changed flag, NoEdicaoObjeto and
    ''' IcSincronizando keep their values; the date becomes DateTime.MinValue.
    ''' </summary>
    Public Sub Limpar()
        _cdBomba = 0
        _cdLacreBomba = 0
        _cdPessoaUsuaria = 0
        _dsLacreBomba = String.Empty
        _dtAplicacaoLacreBomba = Nothing
        _icSincronizado = False
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Internos"

    ''' <summary>
    ''' All three codes must be nonzero: with CdBomba 5, CdLacreBomba 0 and CdPessoaUsuaria 2 the
    ''' first clause is True and it throws before any DAL call.
    ''' </summary>
    Friend Sub _consultar()
        If Not (Me.CdBomba <> 0 AndAlso Me.CdLacreBomba <> 0) OrElse Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da LacreBomba, não foi informado o código para pesquisa")
        End If

        Dim dal As ILacreBombaDAL = FabricaDeDados.FabricarLacreBombaDAL
        Dim reader As Data.Common.DbDataReader = Nothing

        Try
            With dal
                ' The empty string is the description argument, so this lookup goes by codes only,
                ' unlike _consultarLacreBomba.
                reader = ._consultar(Me.BDados, Me.CdBomba, Me.CdLacreBomba, Me.CdPessoaUsuaria, "")

                ' Only the first row is read; with no row every field keeps its prior value, yet
                ' the changed flag is still cleared below.
                If reader.Read Then
                    ' Null columns become type defaults through Nothing: 0 for codes, False for
                    ' the flag, DateTime.MinValue for the date.
                    If reader("Cd_Bomba") IsNot DBNull.Value Then Me.CdBomba = reader("Cd_Bomba") Else Me.CdBomba = Nothing
                    If reader("Cd_LacreBomba") IsNot DBNull.Value Then Me.CdLacreBomba = reader("Cd_LacreBomba") Else Me.CdLacreBomba = Nothing
                    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = reader("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                    If reader("Ds_LacreBomba") IsNot DBNull.Value Then Me.DsLacreBomba = reader("Ds_LacreBomba") Else Me.DsLacreBomba = String.Empty
                    If reader("Dt_AplicacaoLacreBomba") IsNot DBNull.Value Then Me.DtAplicacaoLacreBomba = reader("Dt_AplicacaoLacreBomba") Else Me.DtAplicacaoLacreBomba = Nothing
                    If reader("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = reader("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                    If reader("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = reader("No_CheckSum") Else Me.NoCheckSum = 0

                End If

                ' The setters above raised the flag, so clearing it here makes a freshly loaded
                ' object report no changes.
                Me._icFoiAtualizado = False
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Any edit kind other than Incluir or Alterar asks the DAL whether the key exists; in
            ' that path _validar skips its checksum test because NoEdicaoObjeto is not Alterar.
            If Me._noEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                Me._incluir()

            ElseIf Me._noEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                Me._alterar()

            Else 'Na edição padrão sem definição, caso já exista, é alterado
                Dim dal As ILacreBombaDAL = FabricaDeDados.FabricarLacreBombaDAL
                If dal._existe(Me.BDados, Me.CdBomba, Me.CdLacreBomba, Me.CdPessoaUsuaria) Then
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
            Dim dal As ILacreBombaDAL = FabricaDeDados.FabricarLacreBombaDAL

            ' A zero lacre code takes the next identifier from the DAL before validation, so the
            ' required-code check only fails here if the DAL itself returns 0.
            If Me.CdLacreBomba = 0 Then
                Me.CdLacreBomba = Me._consultarIdentificadorLacreBomba(dal)
            End If

            Me._validar()

            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation runs before the comparison, so a checksum mismatch or a zero code fails
            ' even when nothing would be written.
            Me._validar()

            Dim dal As ILacreBombaDAL = FabricaDeDados.FabricarLacreBombaDAL

            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As ILacreBombaDAL = FabricaDeDados.FabricarLacreBombaDAL
            dal._excluir(Me.BDados, Me.CdBomba, Me.CdLacreBomba, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reloads a copy by the same three codes and compares it. If no row matches, the clone keeps
    ''' its copied values, compares equal, and no update is sent. DsLacreBomba,
    ''' DtAplicacaoLacreBomba and IcSincronizado are the compared fields not used by the lookup;
    ''' NoCheckSum is not compared.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim lacreBombaBO As LacreBombaBO = Me._clonarObjeto
        lacreBombaBO._consultar()
        Return Not (Me._objetoEIgual(lacreBombaBO))
    End Function

    Friend Function _clonarObjeto() As LacreBombaBO
        ' The clone shares this object's BancoDeDados and receives only the six data fields;
        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando stay at their defaults.
        Dim _clone As New LacreBombaBO(Me.BDados)

        With _clone
            .CdBomba = Me._cdBomba
            .CdLacreBomba = Me._cdLacreBomba
            .CdPessoaUsuaria = Me._cdPessoaUsuaria
            .DsLacreBomba = Me._dsLacreBomba
            .DtAplicacaoLacreBomba = Me._dtAplicacaoLacreBomba
            .IcSincronizado = Me._icSincronizado
        End With

        Return _clone
    End Function

    Friend Function _objetoEIgual(ByVal LacreBombaBO As LacreBombaBO) As Boolean
        With LacreBombaBO
            If .CdBomba <> Me._cdBomba Then Return False
            If .CdLacreBomba <> Me._cdLacreBomba Then Return False
            If .CdPessoaUsuaria <> Me._cdPessoaUsuaria Then Return False
            If .DsLacreBomba <> Me._dsLacreBomba Then Return False
            If .DtAplicacaoLacreBomba <> Me._dtAplicacaoLacreBomba Then Return False
            If .IcSincronizado <> Me._icSincronizado Then Return False

            Return True
        End With
    End Function

#End Region

#Region "Métodos Privados"
    Private Function _consultarIdentificadorLacreBomba(ByRef dal As ILacreBombaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects every failed rule and throws one ErroValidacaoException, so zero CdBomba and zero
    ''' CdPessoaUsuaria yield two entries in a single exception.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ILacreBombaDAL = FabricaDeDados.FabricarLacreBombaDAL
        Dim exceptionList As New List(Of ExceptionValidacaoVO)()

        Dim existeErro As Boolean = False

        ' An object being synchronized skips every check, checksum included, and returns without
        ' throwing.
        If Me.IcSincronizando Then Return

        ' For Alterar edits the checksum now stored must equal the one loaded into NoCheckSum; a
        ' mismatch is reported as an outdated record. An object never loaded carries 0 here.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar AndAlso dal._obterNoCheckSum(Me.BDados, Me.CdBomba, Me.CdLacreBomba, Me.CdPessoaUsuaria) <> Me.NoCheckSum Then
            exceptionList.Add(New ExceptionValidacaoVO("CdLacreBomba", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            existeErro = True
        End If

        If Me.CdPessoaUsuaria = 0 Then
            exceptionList.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            existeErro = True
        End If

        If Me.CdLacreBomba = 0 Then
            exceptionList.Add(New ExceptionValidacaoVO("CdLacreBomba", "Obrigatório"))
            existeErro = True
        End If

        If Me.CdBomba = 0 Then
            exceptionList.Add(New ExceptionValidacaoVO("CdBomba", "Obrigatório"))
            existeErro = True
        End If

        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Lacre Bomba {0}", Me.CdLacreBomba.ToString), Nothing, exceptionList)
        End If

    End Sub

    ''' <summary>
    ''' Looks up by CdBomba, CdPessoaUsuaria and the description, passing 0 for CdLacreBomba, which
    ''' is then taken from the row read. A Nothing description compares equal to String.Empty in VB,
    ''' so it throws like an empty one.
    ''' </summary>
    Friend Sub _consultarLacreBomba()
        If Not (Me.CdBomba <> 0 AndAlso Me.DsLacreBomba <> String.Empty) OrElse Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da LacreBomba, não foi informado o código para pesquisa")
        End If

        Dim dal As ILacreBombaDAL = FabricaDeDados.FabricarLacreBombaDAL
        Dim reader As Data.Common.DbDataReader = Nothing

        Try
            With dal
                reader = ._consultar(Me.BDados, Me.CdBomba, 0, Me.CdPessoaUsuaria, Me.DsLacreBomba)

                If reader.Read Then
                    If reader("Cd_Bomba") IsNot DBNull.Value Then Me.CdBomba = reader("Cd_Bomba") Else Me.CdBomba = Nothing
                    If reader("Cd_LacreBomba") IsNot DBNull.Value Then Me.CdLacreBomba = reader("Cd_LacreBomba") Else Me.CdLacreBomba = Nothing
                    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = reader("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                    If reader("Ds_LacreBomba") IsNot DBNull.Value Then Me.DsLacreBomba = reader("Ds_LacreBomba") Else Me.DsLacreBomba = String.Empty
                    If reader("Dt_AplicacaoLacreBomba") IsNot DBNull.Value Then Me.DtAplicacaoLacreBomba = reader("Dt_AplicacaoLacreBomba") Else Me.DtAplicacaoLacreBomba = Nothing
                    If reader("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = reader("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                    If reader("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = reader("No_CheckSum") Else Me.NoCheckSum = 0

                End If

                Me._icFoiAtualizado = False
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

#End Region

End Class
