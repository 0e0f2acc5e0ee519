''' <summary>
''' Represents one check-exchange record keyed by CdPessoaUsuaria and CdTrocaDeCheque. It records
''' in-memory edits and moves the record to and from storage through the DAL that FabricaDeDados
''' returns. _consultar fills the properties from the first row the DAL reader returns, then clears
''' the dirty flag. _salvar chooses _incluir or _alterar from NoEdicaoObjeto, or from whether the
''' row exists. Both write paths call _validar first, which rejects an Alterar when the stored
''' checksum differs from NoCheckSum, and _alterar writes only when a clone re-read from storage
''' differs from this object.
''' </summary>
Public Class TrocaDeChequeBO
    Private _conexao As System.Data.Common.DbConnection
    Private _cdPessoaUsuaria As Int32
    Private _cdTrocaDeCheque As Int32
    Private _dtTrocaDeCheque As Date
    Private _icSincronizado As Char
    Private _noLancamentoCaixaGeral As Int32
    Private _noRecebimentoCheque As Int32
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. A property setter sets it only when the new value differs from the current one,
    ''' _consultar clears it at its end, and FoiAtualizado reads it. The NoCheckSum, NoEdicaoObjeto
    ''' and IcSincronizando setters never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False


    ''' <summary>
    ''' Friend constructor, so instances come from code in the same assembly; the given database
    ''' handle is kept for every DAL call this object makes.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            ' Comparing before assigning keeps the dirty flag false when the same value is written
            ' back, e.g. setting 5 over 5 leaves FoiAtualizado unchanged; the other data setters
            ' follow the same rule.
            If Me._cdPessoaUsuaria <> value Then
                Me._cdPessoaUsuaria = value

                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTrocaDeCheque() As Int32
        Get
            Return Me._cdTrocaDeCheque
        End Get
        Set(ByVal value As Int32)
            If Me._cdTrocaDeCheque <> value Then
                Me._cdTrocaDeCheque = value

                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtTrocaDeCheque() As Date
        Get
            Return Me._dtTrocaDeCheque
        End Get
        Set(ByVal value As Date)
            If Me._dtTrocaDeCheque <> value Then
                Me._dtTrocaDeCheque = value

                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Char
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal value As Char)
            If Me._icSincronizado <> value Then
                Me._icSincronizado = value

                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLancamentoCaixaGeral() As Int32
        Get
            Return Me._noLancamentoCaixaGeral
        End Get
        Set(ByVal value As Int32)
            If Me._noLancamentoCaixaGeral <> value Then
                Me._noLancamentoCaixaGeral = value

                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoRecebimentoCheque() As Int32
        Get
            Return Me._noRecebimentoCheque
        End Get
        Set(ByVal value As Int32)
            If Me._noRecebimentoCheque <> value Then
                Me._noRecebimentoCheque = value

                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Int32
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Int32)
            ' Assigned without the change test, so loading or updating the checksum never marks
            ' the object as edited.
            Me._noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' AVISO: Esta propriedade é apenas para uso interno do VALOR.
    ''' </summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' AVISO: Esta propriedade é apenas para uso interno do VALOR.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' A função Limpar permite voltar os valores dos atributos do objeto ao seus valores padrão. 
    ''' </summary>
    Public Sub Limpar()
        ' Writes the fields directly rather than through the properties, so the dirty flag,
        ' NoEdicaoObjeto, IcSincronizando and the database handle keep their current values.
        Me._cdPessoaUsuaria = 0
        Me._cdTrocaDeCheque = 0
        Me._dtTrocaDeCheque = Nothing
        Me._icSincronizado = String.Empty
        Me._noLancamentoCaixaGeral = 0
        Me._noRecebimentoCheque = 0
        Me._noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle used by every later DAL call; clones made by _clonarObjeto after this
    ''' point share the new handle.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Both key parts must be nonzero before the lookup; a key of (12, 0) throws here without
        ' touching the database.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdTrocaDeCheque = 0 Then
            Throw New Exception("Erro na consulta da TrocaDeCheque, não foi informado o código para pesquisa")
        End If

        Dim iTrocaDeChequeDAL As ITrocaDeChequeDAL
        iTrocaDeChequeDAL = FabricaDeDados.FabricarTrocaDeChequeDAL()

        Dim dtbLeitor As System.Data.Common.DbDataReader = Nothing

        Try
            dtbLeitor = iTrocaDeChequeDAL._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdTrocaDeCheque)
            ' Only the first row is read. When no row matches, every property keeps its previous
            ' value, yet the dirty flag is still cleared below.
            If dtbLeitor.Read() Then
                ' Each DBNull column maps to its type's default (0, Nothing or String.Empty)
                ' instead of being converted.
                If dtbLeitor("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                    Me.CdPessoaUsuaria = dtbLeitor("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If dtbLeitor("Cd_TrocaDeCheque") IsNot System.DBNull.Value Then
                    Me.CdTrocaDeCheque = dtbLeitor("Cd_TrocaDeCheque")
                Else
                    Me.CdTrocaDeCheque = 0
                End If

                If dtbLeitor("Dt_TrocaDeCheque") IsNot System.DBNull.Value Then
                    Me.DtTrocaDeCheque = dtbLeitor("Dt_TrocaDeCheque")
                Else
                    Me.DtTrocaDeCheque = Nothing
                End If

                If dtbLeitor("Ic_Sincronizado") IsNot System.DBNull.Value Then
                    Me.IcSincronizado = dtbLeitor("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = String.Empty
                End If

                If dtbLeitor("No_LancamentoCaixaGeral") IsNot System.DBNull.Value Then
                    Me.NoLancamentoCaixaGeral = dtbLeitor("No_LancamentoCaixaGeral")
                Else
                    Me.NoLancamentoCaixaGeral = 0
                End If

                If dtbLeitor("No_RecebimentoCheque") IsNot System.DBNull.Value Then
                    Me.NoRecebimentoCheque = dtbLeitor("No_RecebimentoCheque")
                Else
                    Me.NoRecebimentoCheque = 0
                End If

                If dtbLeitor("No_CheckSum") IsNot System.DBNull.Value Then
                    Me.NoCheckSum = dtbLeitor("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Must come after the assignments: the setters above raise the flag for every column
            ' that differed, and this marks the freshly loaded state as unedited.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex

        Finally
            ' Closing in Finally releases the reader even when a column conversion throws.
            If dtbLeitor IsNot Nothing Then dtbLeitor.Close()

        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' The explicit Incluir and Alterar modes go straight to the matching write; any other
            ' mode falls through to an existence check on the composite key.
            If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim iTrocaDeChequeDAL As ITrocaDeChequeDAL
                iTrocaDeChequeDAL = FabricaDeDados.FabricarTrocaDeChequeDAL()

                ' Upsert path: an existing row is updated and a missing one is inserted.
                ' NoEdicaoObjeto is not Alterar here, so _validar skips the checksum comparison on
                ' this route.
                If iTrocaDeChequeDAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdTrocaDeCheque) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim iTrocaDeChequeDAL As ITrocaDeChequeDAL
            iTrocaDeChequeDAL = FabricaDeDados.FabricarTrocaDeChequeDAL()

            Me._validar()

            ' The whole object goes to the DAL together with the database handle, after _validar
            ' has returned.
            iTrocaDeChequeDAL._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation comes first, so a stale checksum throws before the extra read done by
            ' _registroFoiAlterado.
            Me._validar()

            Dim iTrocaDeChequeDAL As ITrocaDeChequeDAL
            iTrocaDeChequeDAL = FabricaDeDados.FabricarTrocaDeChequeDAL()

            ' The DAL update is skipped when the stored row already equals this object, so saving
            ' an unedited record issues no write.
            If Me._registroFoiAlterado() Then
                iTrocaDeChequeDAL._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim iTrocaDeChequeDAL As ITrocaDeChequeDAL
            iTrocaDeChequeDAL = FabricaDeDados.FabricarTrocaDeChequeDAL()

            ' Deletes by the composite key alone; no validation or checksum test runs first.
            iTrocaDeChequeDAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdTrocaDeCheque)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the same keys and database handle, and _consultar overwrites its
        ' fields with the stored row, leaving this object untouched.
        Dim objTrocaDeChequeBO As TrocaDeChequeBO = Me._clonarObjeto()
        objTrocaDeChequeBO._consultar()

        ' Example: in memory NoRecebimentoCheque is 40 while the stored row holds 38, so the clone
        ' reads 38, the comparison fails and the result is True. If no row matches, the clone
        ' keeps the copied values and the result is False.
        Return Not Me._objetoEIgual(objTrocaDeChequeBO)
    End Function

    Friend Function _clonarObjeto() As TrocaDeChequeBO
        ' Copies the six data fields through the setters; NoCheckSum, NoEdicaoObjeto and
        ' IcSincronizando keep their defaults on the copy.
        Dim objTrocaDeChequeBO As New TrocaDeChequeBO(Me.BDados)
        With objTrocaDeChequeBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTrocaDeCheque = Me.CdTrocaDeCheque
            .DtTrocaDeCheque = Me.DtTrocaDeCheque
            .IcSincronizado = Me.IcSincronizado
            .NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral
            .NoRecebimentoCheque = Me.NoRecebimentoCheque
        End With

        Return objTrocaDeChequeBO
    End Function

    ''' <summary>
    ''' Field-by-field equality over the same six fields that _clonarObjeto copies. NoCheckSum is
    ''' left out, so a difference only in the checksum counts as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TrocaDeChequeBO As TrocaDeChequeBO) As Boolean
        With TrocaDeChequeBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdTrocaDeCheque <> Me.CdTrocaDeCheque Then Return False
            If .DtTrocaDeCheque <> Me.DtTrocaDeCheque Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoLancamentoCaixaGeral <> Me.NoLancamentoCaixaGeral Then Return False
            If .NoRecebimentoCheque <> Me.NoRecebimentoCheque Then Return False

        End With

        Return True
    End Function

    Private Function _consultarIdentificadorTrocaDeCheque(ByRef dal As ITrocaDeChequeDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim iTrocaDeChequeDAL As ITrocaDeChequeDAL
        iTrocaDeChequeDAL = FabricaDeDados.FabricarTrocaDeChequeDAL()

        Dim listValidacao As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' While IcSincronizando is set, every check is bypassed, so validation never refuses
        ' synchronisation writes.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' Optimistic concurrency test for updates: the stored checksum is read by key and compared
        ' with the one loaded into this object. Example: loaded 7 and stored now 8, so the update
        ' is refused until the record is queried again.
        If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
            'Erro quando o registro não está com o no_checksum atualizado
            If iTrocaDeChequeDAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdTrocaDeCheque) <> Me.NoCheckSum Then
                listValidacao.Add(New ExceptionValidacaoVO("CdTrocaDeCheque", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If

        End If

        If existeErro Then
            ' All collected problems travel in one ErroValidacaoException, whose message names the
            ' CdTrocaDeCheque value.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdTrocaDeCheque.ToString), Nothing, listValidacao)
        End If
    End Sub

End Class
