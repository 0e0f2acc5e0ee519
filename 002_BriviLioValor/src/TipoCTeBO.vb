' Holds one TipoCTe row identified by the pair CdPessoaUsuaria and CdTipoCTe, and moves it to and
' from the database through the ITipoCTeDAL that FabricaDeDados builds. Every call uses the shared
' BancoDeDados given at construction or through DefinirBDados. Property setters raise a dirty flag
' only on a real change, and _consultar clears it after loading. _salvar picks insert or update
' from NoEdicaoObjeto, or from an existence check when neither mode is set. Updates first run
' _validar, which rejects a stale NoCheckSum, and then write only when a fresh read of the row
' differs from the values held in memory.
Imports Newtonsoft.Json

Public Class TipoCTeBO
    '			# Fim geração automatica

#Region "Propriedades"

    Private _conexao As System.Data.Common.DbConnection

    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get

        Set(ByVal value As Integer)
            ' Flags the object as changed only when the new value differs, so assigning 7 over 7
            ' leaves FoiAtualizado as it was.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdTipoCTe As Integer
    Public Property CdTipoCTe() As Integer
        Get
            Return _cdTipoCTe
        End Get

        Set(ByVal value As Integer)
            If _cdTipoCTe <> value Then
                _cdTipoCTe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dsTipoCte As String
    Public Property DsTipoCte() As String
        Get
            Return _dsTipoCte
        End Get

        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between those two does not raise the flag.
            If _dsTipoCte <> value Then
                _dsTipoCte = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icSincronizado As Boolean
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

    Private _noModelo As Integer
    Public Property NoModelo() As Integer
        Get
            Return _noModelo
        End Get

        Set(ByVal value As Integer)
            If _noModelo <> value Then
                _noModelo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noSerie As Integer
    Public Property NoSerie() As Integer
        Get
            Return _noSerie
        End Get

        Set(ByVal value As Integer)
            If _noSerie <> value Then
                _noSerie = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Version value read with the row; its setter never raises the dirty flag, and _validar
    ''' compares it with the database copy before an update.
    ''' </summary>
    Private _noCheckSum As Integer
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get

        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get

        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' When True, _validar returns before any check, so writes made while synchronising skip the
    ''' checksum test.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get

        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property


    Private _BDados As Comum.BancoDeDados
    Public ReadOnly Property BDados() As Comum.BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Dirty flag, set by the change-aware setters, reset at the end of _consultar and exposed
    ''' through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

    ''' <summary>
    ''' Friend, so instances are built inside this assembly around the BancoDeDados that every DAL
    ''' call receives.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Writes the backing fields directly, so the dirty flag, NoEdicaoObjeto and IcSincronizando
    ''' keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0 'C
        _cdTipoCTe = 0 'C
        _dsTipoCte = String.Empty 'C
        _icSincronizado = False 'B
        _noModelo = 0 'I
        _noSerie = 0 'I
        _noCheckSum = 0 'I
        ' Fim geração automatica
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "CRUD"

    Friend Sub _consultar()
        ' For Integer properties Nothing means 0, so a zero in either key part aborts the lookup
        ' before any database call.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.CdTipoCTe = Nothing Then Throw New Exception("Erro na consulta da TipoCTe, não foi informado o código para pesquisa")

        Dim dao As ITipoCTeDAL = Nothing
        dao = FabricaDeDados.FabricarTipoCTeDAL()

        Dim reader As Data.Common.DbDataReader = Nothing
        Try
            ' The call passes the two key values, with an empty string and two zeros for the
            ' remaining arguments.
            reader = dao._consultar(BDados, Me.CdPessoaUsuaria, Me.CdTipoCTe, "", 0, 0)
            ' Only the first row is read; if none comes back, the properties keep the values they
            ' already had.
            If reader.Read Then
                If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = reader("Cd_PessoaUsuaria") 'Pessoa Usuária
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not reader("Cd_TipoCTe") Is DBNull.Value Then
                    Me.CdTipoCTe = reader("Cd_TipoCTe") 'Tipo CTe
                Else
                    Me.CdTipoCTe = Nothing
                End If
                If Not reader("Ds_TipoCte") Is DBNull.Value Then
                    Me.DsTipoCte = reader("Ds_TipoCte") 'Descritivo
                Else
                    Me.DsTipoCte = String.Empty
                End If
                If Not reader("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = reader("Ic_Sincronizado") 'Sincronizado
                Else
                    ' Nothing for a Boolean is False, so a NULL flag loads as not synchronised.
                    Me.IcSincronizado = Nothing
                End If
                If Not reader("No_Modelo") Is DBNull.Value Then
                    Me.NoModelo = reader("No_Modelo") 'Modelo
                Else
                    Me.NoModelo = 0
                End If
                If Not reader("No_Serie") Is DBNull.Value Then
                    Me.NoSerie = reader("No_Serie") 'Série
                Else
                    Me.NoSerie = 0
                End If
                If Not reader("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = reader("No_CheckSum") 'CheckSum
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Reset after loading so database values do not count as user edits; this also runs
            ' when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on both the success and the failure path.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                '######
                Dim dao As ITipoCTeDAL = FabricaDeDados.FabricarTipoCTeDAL()
                ' With no explicit mode, the existence of a row under both key parts decides
                ' between update and insert.
                If dao._existe(BDados, Me.CdPessoaUsuaria, Me.CdTipoCTe) Then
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
            'Inclui TipoCTe
            Dim dao As ITipoCTeDAL = FabricaDeDados.FabricarTipoCTeDAL()
            ' Validation runs before the DAL insert, so an ErroValidacaoException stops the write.
            _validar()

            dao._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()

            Dim dao As ITipoCTeDAL = FabricaDeDados.FabricarTipoCTeDAL()
            ' Skips the DAL update when the stored row already matches every compared field, so
            ' saving an unchanged object sends no write.
            If _registroFoiAlterado() Then
                dao._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dao As ITipoCTeDAL = FabricaDeDados.FabricarTipoCTeDAL()
            dao._excluir(BDados, Me.CdPessoaUsuaria, Me.CdTipoCTe)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Métodos Auxiliares"
    Friend Function _registroFoiAlterado() As Boolean
        ' A copy is refilled from the database so that this object's in-memory values stay
        ' untouched for the comparison.
        Dim objTipoCTe As TipoCTeBO = _clonarObjeto()
        objTipoCTe._consultar()

        Return Not _objetoEIgual(objTipoCTe)

    End Function

    Friend Function _clonarObjeto() As TipoCTeBO
        'Criar classe...'
        Dim result As New TipoCTeBO(BDados)
        With result
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoCTe = Me.CdTipoCTe
            .DsTipoCte = Me.DsTipoCte
            .IcSincronizado = Me.IcSincronizado
            .NoModelo = Me.NoModelo
            .NoSerie = Me.NoSerie
            ' Fim geração automatica
        End With
        Return result
    End Function

    ''' <summary>
    ''' Compares field by field and returns at the first difference; NoCheckSum takes no part in the
    ''' comparison.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TipoCTeBO As TipoCTeBO) As Boolean
        Dim obj As TipoCTeBO

        obj = TipoCTeBO

        If Not obj.CdPessoaUsuaria = Me.CdPessoaUsuaria Then
            Return False
        ElseIf Not obj.CdTipoCTe = Me.CdTipoCTe Then
            Return False
        ElseIf Not obj.DsTipoCte = Me.DsTipoCte Then
            Return False
        ElseIf Not obj.IcSincronizado = Me.IcSincronizado Then
            Return False
        ElseIf Not obj.NoModelo = Me.NoModelo Then
            Return False
        ElseIf Not obj.NoSerie = Me.NoSerie Then
            Return False
            ' Fim geração automatica
        End If

        obj = Nothing

        Return True

    End Function

    Private Function _consultarIdentificadorTipoCTe(ByRef dal As ITipoCTeDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()

        Dim dao As ITipoCTeDAL = FabricaDeDados.FabricarTipoCTeDAL()

        Dim listaException As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False


        If Me.IcSincronizando Then
            Exit Sub

        End If

        ' Optimistic concurrency check: the checksum read with the object must still match the
        ' database, e.g. loaded 5 while the row now holds 6 adds an error and the update is
        ' refused.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            'Checksum
            Dim noCheckSumBanco As Integer = dao._obterNoCheckSum(BDados, Me.CdPessoaUsuaria, Me.CdTipoCTe)
            If Not noCheckSumBanco = Me.NoCheckSum Then
                listaException.Add(New ExceptionValidacaoVO("CdTipoCTe", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        ' Errors are gathered first and thrown together as one ErroValidacaoException carrying the
        ' list.
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdTipoCTe.ToString), , listaException)
        End If

    End Sub

#End Region

End Class 'TipoCTeBO
