''' <summary>
''' Holds one row identified by the pair CdPessoaUsuaria and CdTipoCtrc and moves it to and from the
''' database through the data-access object from FabricaDeDados.FabricarTipoCtrcDAL, using the
''' BancoDeDados kept in BDados. _consultar fills the properties from the first row the reader
''' returns. _salvar picks _incluir or _alterar from NoEdicaoObjeto, or else from whether the key
''' pair already exists. Both write paths call _validar first, which rejects zero keys and, in
''' Alterar mode, a NoCheckSum that no longer matches the database. _alterar sends the update only
''' when _registroFoiAlterado, which reloads a clone and compares it field by field, finds a
''' difference.
''' </summary>
Public Class TipoCtrcBO

    Private _cdModelo As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdSubSerie As Integer
    Private _cdTipoCtrc As Integer
    Private _dsSerie As String
    Private _dsTipoCtrc As String
    Private _icSincronizado As Boolean
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the write path in _salvar and turns on the checksum check in _validar; changing it
    ''' never raises the dirty flag.
    ''' </summary>
    Private _noEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so neither the required-key rules nor the checksum
    ''' check run.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag read by FoiAtualizado: a Boolean set to Nothing is False, so a new object starts
    ''' unchanged; any effective setter change makes it True, and _consultar sets it back to False
    ''' after loading.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property CdModelo As Integer
        Get
            Return Me._cdModelo
        End Get
        Set(value As Integer)
            ' Assigning the value already held leaves the dirty flag untouched, so writing
            ' identical data does not count as a change.
            If Me._cdModelo = value Then Exit Property
            Me._cdModelo = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If Me._cdPessoaUsuaria = value Then Exit Property
            Me._cdPessoaUsuaria = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property CdSubSerie As Integer
        Get
            Return Me._cdSubSerie
        End Get
        Set(value As Integer)
            If Me._cdSubSerie = value Then Exit Property
            Me._cdSubSerie = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property CdTipoCtrc As Integer
        Get
            Return Me._cdTipoCtrc
        End Get
        Set(value As Integer)
            If Me._cdTipoCtrc = value Then Exit Property
            Me._cdTipoCtrc = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property DsSerie As String
        Get
            Return Me._dsSerie
        End Get
        Set(value As String)
            ' VB's = on strings treats Nothing and String.Empty as equal, so swapping one for the
            ' other exits here without raising the dirty flag.
            If Me._dsSerie = value Then Exit Property
            Me._dsSerie = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property DsTipoCtrc As String
        Get
            Return Me._dsTipoCtrc
        End Get
        Set(value As String)
            If Me._dsTipoCtrc = value Then Exit Property
            Me._dsTipoCtrc = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(value As Boolean)
            If Me._icSincronizado = value Then Exit Property
            Me._icSincronizado = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Loaded by _consultar and compared against the database by _validar in Alterar mode; its
    ''' setter does not raise the dirty flag, and it is left out of _clonarObjeto and _objetoEIgual.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(value As Integer)
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Valor.Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly rather than through the setters, so the dirty flag,
    ''' NoEdicaoObjeto, IcSincronizando and BDados keep their values.
    ''' </summary>
    Sub Limpar()
        Me._cdModelo = 0
        Me._cdPessoaUsuaria = 0
        Me._cdSubSerie = 0
        Me._cdTipoCtrc = 0
        Me._dsSerie = String.Empty
        Me._dsTipoCtrc = String.Empty
        Me._icSincronizado = False
        Me._noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the BancoDeDados that every later DAL call made by this object will use.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Both parts of the key are required; a zero in either stops the query before any database
        ' access.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdTipoCtrc = 0 Then
            Throw New System.Exception("Erro na consulta da TipoCtrc, não foi informado o código para pesquisa")
        End If

        Dim DAL As ITipoCtrcDAL = FabricaDeDados.FabricarTipoCtrcDAL()
        Dim _dr As System.Data.Common.DbDataReader = Nothing

        Try

            _dr = DAL._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoCtrc)
            ' Only the first row is read; if none comes back, every property, keys included, keeps
            ' the value it had.
            If _dr.Read Then

                ' Each DBNull column maps to a default: 0 for integers, String.Empty for text and
                ' False for flags.
                If _dr("Cd_Modelo") IsNot DBNull.Value Then
                    Me.CdModelo = CType(_dr("Cd_Modelo"), Integer)
                Else
                    Me.CdModelo = 0
                End If

                If _dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(_dr("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If _dr("Cd_SubSerie") IsNot DBNull.Value Then
                    Me.CdSubSerie = CType(_dr("Cd_SubSerie"), Integer)
                Else
                    Me.CdSubSerie = 0
                End If

                If _dr("Cd_TipoCtrc") IsNot DBNull.Value Then
                    Me.CdTipoCtrc = CType(_dr("Cd_TipoCtrc"), Integer)
                Else
                    Me.CdTipoCtrc = 0
                End If

                If _dr("Ds_Serie") IsNot DBNull.Value Then
                    Me.DsSerie = CType(_dr("Ds_Serie"), String)
                Else
                    Me.DsSerie = String.Empty
                End If

                If _dr("Ds_TipoCtrc") IsNot DBNull.Value Then
                    Me.DsTipoCtrc = CType(_dr("Ds_TipoCtrc"), String)
                Else
                    Me.DsTipoCtrc = String.Empty
                End If

                If _dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CType(_dr("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = False
                End If

                If _dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CType(_dr("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Loading goes through the setters, which may have raised the dirty flag; clearing it
            ' here makes freshly loaded data count as unchanged.
            Me._icFoiAtualizado = Nothing

        Catch ex As System.Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the reader is closed even when a conversion above
            ' throws.
            If _dr IsNot Nothing Then _dr.Close()
        End Try

    End Sub

    Friend Sub _salvar()

        Try
            ' An explicit Incluir or Alterar wins; any other mode asks the database whether the
            ' key pair exists. Example: mode left at another value and the row exists, so _alterar
            ' runs, and _validar then skips the checksum test because the mode is not Alterar.
            If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim _DAL As ITipoCtrcDAL = FabricaDeDados.FabricarTipoCtrcDAL()
                If _DAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoCtrc) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    Friend Function _incluir() As Integer

        Try

            Dim _dal As ITipoCtrcDAL = FabricaDeDados.FabricarTipoCtrcDAL()
            ' Validation runs before the insert, so a zero key raises ErroValidacaoException and
            ' nothing is written.
            Me._validar()
            _dal._incluir(Me.BDados, Me)

        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar()

        Try

            Me._validar()

            Dim _DAL As ITipoCtrcDAL = FabricaDeDados.FabricarTipoCtrcDAL()
            ' Skips the database write when the stored row already holds the same values as this
            ' object.
            If Me._registroFoiAlterado() Then
                _DAL._alterar(Me.BDados, Me)
            End If

        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try
            Dim _DAL As ITipoCtrcDAL = FabricaDeDados.FabricarTipoCtrcDAL()
            _DAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoCtrc)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean

        ' The clone keeps this object's keys, so _consultar on it reads the stored row without
        ' touching this instance. If no row matches, the clone keeps the copied values, compares
        ' equal and the method returns False.
        Dim objTestarAlteracao As TipoCtrcBO
        objTestarAlteracao = Me._clonarObjeto()

        objTestarAlteracao._consultar()

        Return Not Me._objetoEIgual(objTestarAlteracao)

    End Function

    Friend Function _clonarObjeto() As TipoCtrcBO

        '-esta linha não pode ser alterada
        Dim objClone As New TipoCtrcBO(Me.BDados)
        ' Copies the keys and data fields only; NoCheckSum, NoEdicaoObjeto and IcSincronizando
        ' stay at their defaults in the clone.
        With objClone
            .CdModelo = Me.CdModelo
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdSubSerie = Me.CdSubSerie
            .CdTipoCtrc = Me.CdTipoCtrc
            .DsSerie = Me.DsSerie
            .DsTipoCtrc = Me.DsTipoCtrc
            .IcSincronizado = Me.IcSincronizado
        End With

        Return objClone

    End Function

    ''' <summary>
    ''' Compares the same seven properties the clone copies, returning False at the first difference
    ''' and True only when all match.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TipoCtrcBO As TipoCtrcBO) As Boolean
        With TipoCtrcBO

            If Not .CdModelo = Me.CdModelo Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdSubSerie = Me.CdSubSerie Then Return False
            If Not .CdTipoCtrc = Me.CdTipoCtrc Then Return False
            If Not .DsSerie = Me.DsSerie Then Return False
            If Not .DsTipoCtrc = Me.DsTipoCtrc Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
        End With

        Return True

    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier from the database over BDados and returns it unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorTipoCtrc(ByRef dal As ITipoCtrcDAL) As Integer

        Dim noIdentificador As Integer

        noIdentificador = dal._consultarIdentificador(Me.BDados)

        Return noIdentificador

    End Function

    Private Sub _validar()

        Dim dal As ITipoCtrcDAL = FabricaDeDados.FabricarTipoCtrcDAL()

        Dim erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)()
        Dim temErro As Boolean = False

        ' While synchronising, validation ends here, so inserts and updates proceed without key or
        ' checksum checks.
        If Me.IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
            ' The checksum loaded by _consultar must still equal the one now in the database.
            ' Example: loaded 7, another save changed the row to 9, so this update is refused.
            Dim noCampoCalculado As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoCtrc)

            If Not noCampoCalculado = Me.NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdTipoCtrc", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temErro = True
            End If
        End If

        ' Errors are collected instead of thrown one by one, so a single exception can report
        ' every failing field.
        If Me.CdPessoaUsuaria = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            temErro = True
        End If
        If Me.CdTipoCtrc = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdTipoCtrc", "Obrigatório"))
            temErro = True
        End If

        ' One ErroValidacaoException carries the whole list of ExceptionValidacaoVO entries
        ' gathered above.
        If temErro Then
            Throw New BriviLio.Valor.ErroValidacaoException(String.Format("Erro na validação da Tipo Ctrc {0}", Me.CdTipoCtrc.ToString()), Nothing, erros)
        End If

    End Sub

End Class
