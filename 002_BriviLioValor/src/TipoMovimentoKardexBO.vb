''' <summary>
''' Represents one row of a movement-type table (code, description, sync flag and checksum) and
''' sends load, save and delete through a data-access object from FabricaDeDados, always passing the
''' shared BancoDeDados handle. The three data setters raise a dirty flag only when a value really
''' changes, and _consultar clears it after loading. _salvar chooses insert or update from
''' NoEdicaoObjeto, or, when neither mode is set, by asking the data layer whether the code already
''' exists. An update first checks the stored checksum against NoCheckSum, then reloads a clone and
''' skips the write when code, description and sync flag all match.
''' </summary>
Public Class TipoMovimentoKardexBO
    Private _conexao As Common.DbConnection

    Private _cdTipoMovimentoKardex As Integer
    Private _dsTipoMovimentoKardex As String
    Private _icSincronizado As Boolean

    Private _noCheckSum As Integer

    Dim _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Dim _icSincronizando As Boolean
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing on a Boolean is False, so a new object starts as unchanged until a data setter
    ''' assigns a different value.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = Nothing

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdTipoMovimentoKardex As Integer
        Get
            Return _cdTipoMovimentoKardex
        End Get
        Set(ByVal value As Integer)
            ' Leaving early keeps a same-value assignment from marking the object as changed.
            If _cdTipoMovimentoKardex = value Then Exit Property
            _cdTipoMovimentoKardex = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsTipoMovimentoKardex As String
        Get
            Return _dsTipoMovimentoKardex
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and an empty string as equal, so switching between
            ' them does not mark the object as changed.
            If _dsTipoMovimentoKardex = value Then Exit Property
            _dsTipoMovimentoKardex = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado = value Then Exit Property
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property


    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the data setters, this leaves the dirty flag alone; the value is what
            ' _validar compares with the stored checksum on an update.
            _noCheckSum = value
        End Set
    End Property

    ''Indica se o objeto será inserido ou alterado com o comando salvar
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            ' When True, _validar returns at once and the checksum check is skipped.
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


    ''' <summary>
    ''' Writes the fields directly, so the dirty flag, edit mode and sync state keep their current
    ''' values.
    ''' </summary>
    Public Sub Limpar()
        _cdTipoMovimentoKardex = 0
        _dsTipoMovimentoKardex = String.Empty
        _icSincronizado = False

        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Comparing an Integer with Nothing is comparing it with 0, so code 0 counts as not
        ' informed.
        If Me.CdTipoMovimentoKardex = Nothing Then
            Throw New Exception("Erro na consulta da TipoMovimentoKardex, não foi informado o código para pesquisa")
        End If

        Dim dal As ITipoMovimentoKardexDAL = FabricaDeDados.FabricarTipoMovimentoKardexDAL

        Dim dr As Common.DbDataReader = Nothing

        Try

            dr = dal._consultar(BDados, Me.CdTipoMovimentoKardex)

            ' If no row is found, the fields keep their prior values but the dirty flag is still
            ' cleared below.
            If dr.Read Then
                If dr("Cd_TipoMovimentoKardex") IsNot DBNull.Value Then
                    ' Assigning through the properties raises the dirty flag, which the reset
                    ' after loading turns off again.
                    Me.CdTipoMovimentoKardex = dr("Cd_TipoMovimentoKardex")
                Else
                    Me.CdTipoMovimentoKardex = Nothing
                End If
                If dr("Ds_TipoMovimentoKardex") IsNot DBNull.Value Then
                    Me.DsTipoMovimentoKardex = dr("Ds_TipoMovimentoKardex")
                Else
                    Me.DsTipoMovimentoKardex = String.Empty
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including when the exception is rethrown.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    'Esta função inseri ou altera Dependendo do NoEdicaoObjeto
    Friend Sub _salvar()

        Try
            'Caso o NoEdicaoObjeto esteja setado a fução vai direcionar para a função correta 
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
                Exit Sub
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
                Exit Sub
            End If

            'Caso o NoEdicaoObjeto não estaja setado a função verifica se o objeto já existe na tabela baseado na chave primária
            If (FabricaDeDados.FabricarTipoMovimentoKardexDAL._existe(BDados, Me.CdTipoMovimentoKardex)) Then
                _alterar()
            Else
                _incluir()
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    'Esta função executa a validação e inseri um novo objeto na tabela
    Friend Function _incluir() As Integer
        Try
            Dim dal As ITipoMovimentoKardexDAL = FabricaDeDados.FabricarTipoMovimentoKardexDAL

            'Esta função preenche o IDENTIFICADOR caso ele não tenha sido informado
            If Me.CdTipoMovimentoKardex = Nothing Then
                Me.CdTipoMovimentoKardex = _consultarIdentificadorTipoMovimentoKardex(dal)
            End If

            ' On an insert, the checksum check runs only if NoEdicaoObjeto is Alterar, so inserts
            ' chosen through the existence check skip it.
            _validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        Return CdTipoMovimentoKardex
    End Function

    'Esta função executa a validação e altera a tabela
    Friend Function _alterar()
        Try
            ' Validation runs before change detection, so a stale checksum fails even when no
            ' field differs. When reached through the existence check, the mode is not Alterar and
            ' the check is skipped.
            _validar()

            Dim dal As ITipoMovimentoKardexDAL = FabricaDeDados.FabricarTipoMovimentoKardexDAL

            ' Leaving here returns Nothing from this untyped function, whereas a real update
            ' returns the code.
            If Not _registroFoiAlterado() Then Exit Function

            dal._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.CdTipoMovimentoKardex
    End Function

    'Esta função exclui um objeto na tabela
    Friend Sub _excluir()

        Try
            Dim dal As ITipoMovimentoKardexDAL = FabricaDeDados.FabricarTipoMovimentoKardexDAL

            dal._excluir(BDados, Me.CdTipoMovimentoKardex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone is reloaded from the database and compared with this object; if no row exists, the
    ''' clone keeps the copied values and is reported as unchanged.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim bo As TipoMovimentoKardexBO

        bo = _clonarObjeto()

        bo._consultar()

        Return Not _objetoEIgual(bo)
    End Function

    Friend Function _clonarObjeto() As TipoMovimentoKardexBO
        Dim bo As TipoMovimentoKardexBO

        ' The clone shares this object's BancoDeDados; checksum, edit mode and sync state are not
        ' copied.
        bo = New TipoMovimentoKardexBO(BDados)

        With bo
            .CdTipoMovimentoKardex = Me.CdTipoMovimentoKardex
            .DsTipoMovimentoKardex = Me.DsTipoMovimentoKardex
            .IcSincronizado = Me.IcSincronizado

        End With

        Return bo
    End Function

    ''' <summary>
    ''' Only code, description and sync flag are compared; the checksum plays no part in detecting
    ''' changes.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TipoMovimentoKardexBO As TipoMovimentoKardexBO) As Boolean
        With TipoMovimentoKardexBO
            If Not .CdTipoMovimentoKardex = Me.CdTipoMovimentoKardex Then
                Return False
            ElseIf Not .DsTipoMovimentoKardex = Me.DsTipoMovimentoKardex Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            End If

            Return True
        End With
    End Function

    Private Function _consultarIdentificadorTipoMovimentoKardex(ByRef dal As ITipoMovimentoKardexDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As ITipoMovimentoKardexDAL = FabricaDeDados.FabricarTipoMovimentoKardexDAL

        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = Nothing

        If (Me.IcSincronizando) Then
            Exit Sub
        End If

        If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar) Then
            ' For example, an object loaded when the row's checksum was 5 fails here once the row
            ' holds 6, until it is loaded again.
            Dim noCheckSum As Integer = dal._obterNoCheckSum(BDados, Me.CdTipoMovimentoKardex)

            If (noCheckSum <> Me.NoCheckSum) Then
                erros.Add(New ExceptionValidacaoVO("CdTipoMovimentoKardex", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If


        If (icErro) Then
            ' The message carries only the code; field-level details travel in the erros list.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdTipoMovimentoKardex.ToString), Nothing, erros)
        End If
    End Sub
End Class
