' Loads, saves and deletes a Cartao row identified by the composite key of card code, user person
' code and card type, through an ICartaoDAL obtained from FabricaDeDados and the shared
' BancoDeDados handle. Saving picks insert or update from NoEdicaoObjeto, or asks the DAL whether
' the key exists. Insert assigns a new card code when it is zero. Both paths run _validar, which
' collects every rule failure and throws them together, and in ALTERACAO mode it also rejects
' stale edits by checksum. An update is written only when a freshly loaded clone differs from the
' in-memory values.
Imports BriviLio.Valor.ExceptionValidacao

Partial Public Class CartaoBO

#Region " Consultar "

    ''' <summary>
    ''' Loads the row matching the composite key into this object. All three key parts must be
    ''' nonzero; otherwise a plain Exception is thrown before any database access.
    ''' </summary>
    Friend Sub _consultar()
        If (CdCartao <> 0 AndAlso CdPessoaUsuaria <> 0) AndAlso CdTipoCartao <> 0 Then

            Dim dal As ICartaoDAL = FabricaDeDados.FabricarCartaoDAL
            Dim Dr As Common.DbDataReader = Nothing
            Try
                Dr = dal._consultar(BDados, CdCartao, "", "", CdPessoaUsuaria, CdTipoCartao, "")
                ' Only the first row is read. When no row matches, the fields keep their current
                ' values and no error is raised.
                If Dr.Read Then
                    ' Each column falls back to zero, False or an empty string when the database
                    ' holds NULL. The assignments go through the properties, so they raise the
                    ' change flag.
                    If Not Dr.Item("Cd_Cartao") Is DBNull.Value Then
                        CdCartao = Dr.Item("Cd_Cartao")
                    Else
                        CdCartao = 0
                    End If
                    If Not Dr.Item("Cd_Cliente") Is DBNull.Value Then
                        CdCliente = Dr.Item("Cd_Cliente")
                    Else
                        CdCliente = 0
                    End If
                    If Not Dr.Item("Cd_CnpjCpf") Is DBNull.Value Then
                        CdCnpjCpf = Dr.Item("Cd_CnpjCpf")
                    Else
                        CdCnpjCpf = String.Empty
                    End If
                    If Not Dr.Item("Cd_IEstRg") Is DBNull.Value Then
                        CdIEstRg = Dr.Item("Cd_IEstRg")
                    Else
                        CdIEstRg = String.Empty
                    End If
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria")
                    Else
                        CdPessoaUsuaria = 0
                    End If
                    If Not Dr.Item("Cd_TipoCartao") Is DBNull.Value Then
                        CdTipoCartao = Dr.Item("Cd_TipoCartao")
                    Else
                        CdTipoCartao = 0
                    End If
                    If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        IcSincronizado = Dr.Item("Ic_Sincronizado")
                    Else
                        IcSincronizado = False
                    End If
                    If Not Dr.Item("Nm_Pessoa") Is DBNull.Value Then
                        NmPessoa = Dr.Item("Nm_Pessoa")
                    Else
                        NmPessoa = String.Empty
                    End If
                    If Not Dr.Item("No_TipoPessoa") Is DBNull.Value Then
                        NoTipoPessoa = Dr.Item("No_TipoPessoa")
                    Else
                        NoTipoPessoa = 0
                    End If
                    If Not Dr.Item("Ds_TipoPessoa") Is DBNull.Value Then
                        DsTipoPessoa = Dr.Item("Ds_TipoPessoa")
                    Else
                        DsTipoPessoa = String.Empty
                    End If
                    If Not Dr.Item("Nm_Cliente") Is DBNull.Value Then
                        NmCliente = Dr.Item("Nm_Cliente")
                    Else
                        NmCliente = String.Empty
                    End If
                    If Not Dr.Item("No_CheckSum") Is DBNull.Value Then
                        NoCheckSum = Dr.Item("No_CheckSum")
                    Else
                        NoCheckSum = 0
                    End If

                End If
                ' Cleared after loading because the property assignments above set it, so the
                ' loaded state counts as unchanged.
                _icFoiAtualizado = False
            Catch ex As System.Exception
                Throw ex
            Finally
                ' The reader is closed whether the read succeeded or threw.
                If Not Dr Is Nothing Then
                    Dr.Close()
                End If
            End Try
        Else
            Throw New System.Exception("Erro na consulta da Cartao, não foi informado o código para pesquisa")
        End If
    End Sub

#End Region

#Region " Gravacao "

    ''' <summary>
    ''' INCLUSAO always inserts and ALTERACAO always updates. Any other mode asks the DAL whether
    ''' the key exists: an existing key goes to _alterar, a new one to _incluir. In that third path
    ''' the mode is not ALTERACAO, so the checksum check is skipped.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.INCLUSAO Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO Then
                _alterar()
            Else
                Dim dal As ICartaoDAL = FabricaDeDados.FabricarCartaoDAL
                If dal._existe(BDados, CdCartao, CdPessoaUsuaria, CdTipoCartao) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dal As ICartaoDAL = FabricaDeDados.FabricarCartaoDAL

            ' A zero card code means there is no key yet. The DAL supplies the next identifier
            ' before validation, which would reject a zero code.
            If CdCartao = 0 Then
                CdCartao = _consultarIdentificadorCartao(dal)
            End If
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation runs before the change test, so stale or incomplete data throws even when
            ' nothing would be written.
            _validar()
            Dim dal As ICartaoDAL = FabricaDeDados.FabricarCartaoDAL
            ' The DAL update is skipped when the stored row already matches the nine compared
            ' fields.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As ICartaoDAL = FabricaDeDados.FabricarCartaoDAL
            ' Deletes by the full composite key, with no validation or existence check.
            dal._excluir(BDados, CdCartao, CdPessoaUsuaria, CdTipoCartao)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Auxiliares "

    ''' <summary>
    ''' Builds a copy with the same key, reloads it from the database and compares. If no row is
    ''' found, the copy keeps the current values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objDatabase As CartaoBO = _clonarObjeto()
        objDatabase._consultar()
        Return Not _objetoEIgual(objDatabase)
    End Function

    ''' <summary>
    ''' Copies only the nine fields that _objetoEIgual compares. The clone shares this object's
    ''' database handle.
    ''' </summary>
    Friend Function _clonarObjeto() As CartaoBO
        Dim objClone As CartaoBO
        objClone = New CartaoBO(BDados)
        With objClone
            .CdCartao = CdCartao
            .CdCliente = CdCliente
            .CdCnpjCpf = CdCnpjCpf
            .CdIEstRg = CdIEstRg
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoCartao = CdTipoCartao
            .IcSincronizado = IcSincronizado
            .NmPessoa = NmPessoa
            .NoTipoPessoa = NoTipoPessoa
        End With
        Return objClone
    End Function

    ''' <summary>
    ''' Returns False at the first differing field and True only when all nine match. The
    ''' descriptive fields and the checksum are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal CartaoBO As CartaoBO) As Boolean
        With CartaoBO
            If Not .CdCartao = Me.CdCartao Then
                Return False
            ElseIf Not .CdCliente = Me.CdCliente Then
                Return False
            ElseIf .CdCnpjCpf <> Me.CdCnpjCpf Then
                Return False
            ElseIf .CdIEstRg <> Me.CdIEstRg Then
                Return False
            ElseIf Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdTipoCartao = Me.CdTipoCartao Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf .NmPessoa <> Me.NmPessoa Then
                Return False
            ElseIf Not .NoTipoPessoa = Me.NoTipoPessoa Then
                Return False
            End If
        End With
        Return True
    End Function

    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' Asks the DAL for a new card identifier on the same database handle.
    ''' </summary>
    Private Function _consultarIdentificadorCartao(ByRef dal As ICartaoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Gathers every failed rule into one list and throws a single ErroValidacaoException, so the
    ''' caller sees all missing fields at once.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ICartaoDAL = FabricaDeDados.FabricarCartaoDAL
        Dim lstExcept As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim PossuiErro As Boolean = False
        If (Me.IcSincronizando) Then Exit Sub

        If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO) Then
            ' Optimistic concurrency: the checksum stored for the key must equal the one loaded
            ' into this object. For example, a stored 7 against a loaded 5 means the row was saved
            ' in between, and the update is refused.
            Dim noCheckSumTemp As Integer = dal._obterNoCheckSum(BDados, CdCartao, CdPessoaUsuaria, CdTipoCartao)
            If (noCheckSumTemp <> Me.NoCheckSum) Then
                lstExcept.Add(New ExceptionValidacaoVO("CdCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                PossuiErro = True
            End If
        End If
        ' Zero counts as missing for each key part and for the client code.
        If CdPessoaUsuaria = 0 Then
            lstExcept.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            PossuiErro = True
        End If
        If CdCartao = 0 Then
            lstExcept.Add(New ExceptionValidacaoVO("CdCartao", "Obrigatório"))
            PossuiErro = True

        End If
        If CdCliente = 0 Then
            lstExcept.Add(New ExceptionValidacaoVO("CdCliente", "Obrigatório"))
            PossuiErro = True

        End If
        If CdTipoCartao = 0 Then
            lstExcept.Add(New ExceptionValidacaoVO("CdTipoCartao", "Obrigatório"))
            PossuiErro = True
        End If

        If (PossuiErro) Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Cartão {0}", CdCartao.ToString), Nothing, lstExcept)
        End If
    End Sub

#End Region

End Class
