' Runs the card-receivable update routines and a per-closing brand query. Each one goes through a
' data-access object built by FabricaDeDados and the BDados connection held by this partial class.
' Every public method opens BDados, delegates to the Friend method of the same name with a leading
' underscore, and closes BDados in Finally, so the Friend methods expect a connection that is
' already open. AtualizarMovimentoDiarioRecebivelCartao chains the five update steps in a fixed
' order and combines their Boolean results. Query rows are copied from a DbDataReader into
' FechamentoCartaoBandeiraBO objects, with database nulls turned into zero or an empty string.
Partial Public Class FechamentoCartaoBandeiraBP

#Region "Eventos"
    Public Event AndamentoFechamentoCartaoBandeira(DsAndamento As String)
#End Region

#Region "Métodos públicos"
    ''' <summary>
    ''' Runs the two receivable updates (from brand-closing installments, then from electronic EDI
    ''' summaries), then the two settlement updates from the same two sources, then the daily
    ''' movement update. Each step opens and closes its own connection and writes only its own
    ''' warning argument. An exception in any step stops the chain, so the later steps do not run
    ''' and their warning arguments are left as the caller passed them.
    ''' </summary>
    Public Function AtualizarMovimentoDiarioRecebivelCartao(ByVal CdPessoaUsuaria As Int32, ByRef DsAviso1 As String, ByRef DsAviso2 As String, ByRef DsAviso3 As String, ByRef DsAviso4 As String, ByRef DsAviso5 As String) As Boolean
        Dim Sucesso1 As Boolean = RecebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(CdPessoaUsuaria, DsAviso1)
        Dim Sucesso2 As Boolean = RecebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(CdPessoaUsuaria, DsAviso2)
        Dim Sucesso3 As Boolean = BaixaRecebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(CdPessoaUsuaria, DsAviso3)
        Dim Sucesso4 As Boolean = BaixaRecebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(CdPessoaUsuaria, DsAviso4)
        Dim Sucesso5 As Boolean = MovimentoDiarioRecebivelCartaoAtualizar(CdPessoaUsuaria, DsAviso5)
        ' And does not short-circuit, but all five calls have already run above. The result is
        ' True only when every step returned True; for example True, False, True, True, True gives
        ' False even though steps three to five still ran.
        Return Sucesso1 And Sucesso2 And Sucesso3 And Sucesso4 And Sucesso5
    End Function

    Public Function RecebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(ByVal CdPessoaUsuaria As Int32, ByRef DsAviso As String) As Boolean
        Try
            ' The connection is opened before delegating because the Friend method and the DAL use
            ' BDados as they find it. Finally closes it whether the call returns or throws, and
            ' the four wrappers below follow the same pattern.
            Me.BDados.AbrirConexao()

            Return Me._recebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(CdPessoaUsuaria, DsAviso)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    Public Function RecebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(ByVal CdPessoaUsuaria As Int32, ByRef DsAviso As String) As Boolean
        Try
            Me.BDados.AbrirConexao()

            Return Me._recebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(CdPessoaUsuaria, DsAviso)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    Public Function BaixaRecebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(ByVal CdPessoaUsuaria As Int32, ByRef DsAviso As String) As Boolean
        Try
            Me.BDados.AbrirConexao()

            Return Me._baixaRecebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(CdPessoaUsuaria, DsAviso)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    Public Function BaixaRecebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(ByVal CdPessoaUsuaria As Int32, ByRef DsAviso As String) As Boolean
        Try
            Me.BDados.AbrirConexao()

            Return Me._baixaRecebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(CdPessoaUsuaria, DsAviso)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    Public Function MovimentoDiarioRecebivelCartaoAtualizar(ByVal CdPessoaUsuaria As Int32, ByRef DsAviso As String) As Boolean
        Try
            Me.BDados.AbrirConexao()

            Return Me._movimentoDiarioRecebivelCartaoAtualizar(CdPessoaUsuaria, DsAviso)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Returns rows instead of a flag. The list is fully built and the reader closed inside the
    ''' Friend method before this Finally closes the connection.
    ''' </summary>
    Public Function ConsultarFechamentoCartaoBandeira(ByVal CdPessoaUsuaria As Int32, ByVal CdFechamentoCartao As Int32) As List(Of FechamentoCartaoBandeiraBO)
        Try
            Me.BDados.AbrirConexao()

            Return Me._consultarFechamentoCartaoBandeira(CdPessoaUsuaria, CdFechamentoCartao)

        Catch ex As Exception
            Throw
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Métodos internos"
    Friend Function _recebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(ByVal CdPessoaUsuaria As Int32, ByRef DsAviso As String) As Boolean
        ' A new DAL is requested from the factory on every call. DsAviso is passed on ByRef, so
        ' whatever the DAL writes there reaches the public caller.
        Dim DAO As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        Return DAO._recebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(Me.BDados, CdPessoaUsuaria, DsAviso)
    End Function

    Friend Function _recebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(ByVal CdPessoaUsuaria As Int32, ByRef DsAviso As String) As Boolean
        Dim DAO As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        Return DAO._recebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(Me.BDados, CdPessoaUsuaria, DsAviso)
    End Function

    Friend Function _baixaRecebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(ByVal CdPessoaUsuaria As Int32, ByRef DsAviso As String) As Boolean
        Dim DAO As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        Return DAO._baixaRecebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(Me.BDados, CdPessoaUsuaria, DsAviso)
    End Function

    Friend Function _baixaRecebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(ByVal CdPessoaUsuaria As Int32, ByRef DsAviso As String) As Boolean
        Dim DAO As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        Return DAO._baixaRecebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(Me.BDados, CdPessoaUsuaria, DsAviso)
    End Function

    Friend Function _movimentoDiarioRecebivelCartaoAtualizar(ByVal CdPessoaUsuaria As Int32, ByRef DsAviso As String) As Boolean
        Dim DAO As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        Return DAO._movimentoDiarioRecebivelCartaoAtualizar(Me.BDados, CdPessoaUsuaria, DsAviso)
    End Function


    ''' <summary>
    ''' Assumes BDados is already open: the caller handles the connection, while this method owns
    ''' and closes the reader. It maps fewer columns than the general queries, with no sync flag or
    ''' checksum but with the brand name.
    ''' </summary>
    Friend Function _consultarFechamentoCartaoBandeira(CdPessoaUsuaria As Int32, CdFechamentoCartao As Int32) As List(Of FechamentoCartaoBandeiraBO)
        Dim DAO As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim Lista As New List(Of FechamentoCartaoBandeiraBO)

        Try
            dr = DAO._consultarFechamentoCartaoBandeira(Me.BDados, CdPessoaUsuaria, CdFechamentoCartao)
            ' Each row becomes a new BO bound to the same BDados; a query with no rows yields an
            ' empty list, not Nothing.
            Do While dr.Read
                Dim _FechamentoCartaoBandeiraBO As New FechamentoCartaoBandeiraBO(Me.BDados)
                With _FechamentoCartaoBandeiraBO
                    ' Each column is checked against DBNull before conversion. Null codes and a
                    ' null sale value become 0 and a null brand name becomes String.Empty, so
                    ' callers cannot tell a stored zero from a missing value.
                    If dr.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = CInt(dr.Item("Cd_FechamentoCartao"))
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = CInt(dr.Item("Cd_BandeiraCartao"))
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If dr.Item("Vl_Venda") IsNot DBNull.Value Then
                        .VlVenda = CDec(dr.Item("Vl_Venda"))
                    Else
                        .VlVenda = 0
                    End If
                    If dr.Item("Nm_BandeiraCartao") IsNot DBNull.Value Then
                        .NmBandeiraCartao = CStr(dr.Item("Nm_BandeiraCartao"))
                    Else
                        .NmBandeiraCartao = String.Empty
                    End If
                End With
                Lista.Add(_FechamentoCartaoBandeiraBO)
            Loop
        Catch ex As Exception
            Throw
        Finally
            ' dr is still Nothing if the DAL call threw, hence the check before closing.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return Lista
    End Function

#End Region

End Class
