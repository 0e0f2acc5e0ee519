' Loads, saves and deletes a CartaoFidelidade row keyed by CdCartaoFidelidade, through an
' ICartaoFidelidadeDAL obtained from FabricaDeDados. Saving chooses insert or update from
' NoEdicaoObjeto or from an existence check, and both paths run _validar first. Insert does not
' generate an identifier, so the caller must set CdCartaoFidelidade beforehand or validation
' fails. An update in ALTERACAO mode is refused when the stored checksum differs. An update is
' written only when a freshly loaded clone differs in the four compared fields.
Imports BriviLio.Valor.ExceptionValidacao

Partial Public Class CartaoFidelidadeBO

#Region " Consultar "

    ''' <summary>
    ''' Requires a nonzero code; otherwise a plain Exception is thrown before any database access.
    ''' </summary>
    Friend Sub _consultar()
        If CdCartaoFidelidade <> 0 Then
            Dim dal As ICartaoFidelidadeDAL = FabricaDeDados.FabricarCartaoFidelidadeDAL
            Dim Dr As Common.DbDataReader = Nothing
            Try
                ' The other filters are sent as zero and an empty string, and only the first row
                ' is read.
                Dr = dal._consultar(BDados, CdCartaoFidelidade, 0, "")
                ' Without a match the fields stay as they were. NULL columns become zero, False or
                ' an empty string.
                If Dr.Read Then
                    If Not Dr.Item("Cd_CartaoFidelidade") Is DBNull.Value Then
                        CdCartaoFidelidade = Dr.Item("Cd_CartaoFidelidade")
                    Else
                        CdCartaoFidelidade = 0
                    End If
                    If Not Dr.Item("Cd_ClienteFidelidade") Is DBNull.Value Then
                        CdClienteFidelidade = Dr.Item("Cd_ClienteFidelidade")
                    Else
                        CdClienteFidelidade = 0
                    End If
                    If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        IcSincronizado = Dr.Item("Ic_Sincronizado")
                    Else
                        IcSincronizado = False
                    End If
                    If Not Dr.Item("Nm_Portador") Is DBNull.Value Then
                        NmPortador = Dr.Item("Nm_Portador")
                    Else
                        NmPortador = String.Empty
                    End If
                    If Not Dr.Item("Nm_Pessoa") Is DBNull.Value Then
                        NmPessoa = Dr.Item("Nm_Pessoa")
                    Else
                        NmPessoa = String.Empty
                    End If
                    If Not Dr.Item("No_CheckSum") Is DBNull.Value Then
                        NoCheckSum = Dr.Item("No_CheckSum")
                    Else
                        NoCheckSum = 0
                    End If
                End If
                ' Reset because the property assignments above mark the object as changed.
                _icFoiAtualizado = False
            Catch ex As System.Exception
                Throw ex
            Finally
                If Not Dr Is Nothing Then
                    Dr.Close()
                End If
            End Try
        Else
            Throw New System.Exception("Erro na consulta da CartaoFidelidade, não foi informado o código para pesquisa")
        End If
    End Sub

#End Region

#Region " Gravacao "
    ''' <summary>
    ''' INCLUSAO inserts and ALTERACAO updates. Any other mode inserts or updates depending on
    ''' whether the code already exists, and then the checksum check is skipped because the mode is
    ''' not ALTERACAO.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.INCLUSAO Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO Then
                _alterar()
            Else
                Dim dal As ICartaoFidelidadeDAL = FabricaDeDados.FabricarCartaoFidelidadeDAL
                If dal._existe(BDados, CdCartaoFidelidade) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Validates, inserts and returns the card code that was written.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As ICartaoFidelidadeDAL = FabricaDeDados.FabricarCartaoFidelidadeDAL
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
        Return CdCartaoFidelidade
    End Function

    Friend Function _alterar()
        Try
            ' Validation comes first, so invalid or stale data throws even when the row is
            ' unchanged.
            _validar()
            Dim dal As ICartaoFidelidadeDAL = FabricaDeDados.FabricarCartaoFidelidadeDAL
            ' When the stored row matches, the function leaves early and its Object result stays
            ' Nothing. After a write it returns the code.
            If Not _registroFoiAlterado() Then
                Exit Function
            End If
            dal._alterar(BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
        Return CdCartaoFidelidade
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As ICartaoFidelidadeDAL = FabricaDeDados.FabricarCartaoFidelidadeDAL
            ' Deletes by code alone, without validation or an existence check.
            dal._excluir(BDados, CdCartaoFidelidade)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " Auxiliares "

    ''' <summary>
    ''' Reloads a copy from the database and compares it with this object. If no row is found, the
    ''' copy keeps the current values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objDatabase As CartaoFidelidadeBO = _clonarObjeto()
        objDatabase._consultar()
        Return Not _objetoEIgual(objDatabase)
    End Function

    ''' <summary>
    ''' Copies only the code, client, sync flag and holder name, which are the fields _objetoEIgual
    ''' compares.
    ''' </summary>
    Friend Function _clonarObjeto() As CartaoFidelidadeBO
        Dim objClone As CartaoFidelidadeBO
        objClone = New CartaoFidelidadeBO(BDados)
        With objClone
            .CdCartaoFidelidade = CdCartaoFidelidade
            .CdClienteFidelidade = CdClienteFidelidade
            .IcSincronizado = IcSincronizado
            .NmPortador = NmPortador
        End With
        Return objClone
    End Function

    ''' <summary>
    ''' Returns False at the first differing field. NmPessoa and the checksum are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal CartaoFidelidadeBO As CartaoFidelidadeBO) As Boolean
        With CartaoFidelidadeBO
            If Not .CdCartaoFidelidade = Me.CdCartaoFidelidade Then
                Return False
            ElseIf Not .CdClienteFidelidade = Me.CdClienteFidelidade Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf .NmPortador <> Me.NmPortador Then
                Return False
            End If
        End With
        Return True
    End Function
    Private _idConexaoCarregada As Integer

    Private Function _consultarIdentificadorCartaoFidelidade(ByRef dal As ICartaoFidelidadeDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects all failures and throws them together in one ErroValidacaoException; nothing is
    ''' checked while synchronising.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ICartaoFidelidadeDAL = FabricaDeDados.FabricarCartaoFidelidadeDAL
        Dim lstExcept As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim PossuiErro As Boolean = False
        If (Me.IcSincronizando) Then Exit Sub

        If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO) Then
            ' A stored checksum that differs from the loaded one means the row changed since it
            ' was read, so the update is refused.
            Dim noCheckSumTemp As Integer = dal._obterNoCheckSum(BDados, CdCartaoFidelidade)
            If (noCheckSumTemp <> Me.NoCheckSum) Then
                lstExcept.Add(New ExceptionValidacaoVO("CdCartaoFidelidade", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                PossuiErro = True
            End If
        End If
        If CdCartaoFidelidade = 0 Then
            lstExcept.Add(New ExceptionValidacaoVO("CdCartaoFidelidade", "Obrigatório"))
            PossuiErro = True
        End If
        ' VB string comparison treats Nothing as empty, so an unset holder name fails as well.
        If NmPortador = String.Empty Then
            lstExcept.Add(New ExceptionValidacaoVO("NmPortador", "Obrigatório"))
            PossuiErro = True
        End If

        If (PossuiErro) Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Cartão Fidelidade {0}", CdCartaoFidelidade.ToString), Nothing, lstExcept)
        End If
    End Sub
#End Region

End Class
