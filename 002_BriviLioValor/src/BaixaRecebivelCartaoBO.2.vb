' Loads, saves, compares and deletes a card-receivable settlement record keyed by the pair
' CdBaixaRecebivelCartao and CdPessoaUsuaria, using the DAL from FabricaDeDados and the connection
' in BDados. _salvar routes to _incluir or _alterar by NoEdicaoObjeto or by whether the key pair
' already exists. _alterar validates first, then asks _registroFoiAlterado, which clones this
' instance, reloads the clone from the database and compares the two field by field, so the update
' runs only when something differs. Every DAL call here receives both key parts.
Option Explicit On
Option Strict On

Imports System.Data.Common
Imports BriviLio.Valor.Comum

Partial Public Class BaixaRecebivelCartaoBO
    ''' <summary>
    ''' Both key parts must be non-zero; if either is 0, no query is attempted. The first row
    ''' returned fills this instance, and with no row every property keeps its current value.
    ''' </summary>
    Friend Sub _consultar()

        If Me.CdBaixaRecebivelCartao = 0 OrElse Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da BaixaRecebivelCartao, não foi informado o código para pesquisa")
        End If

        Dim dal = FabricaDeDados.FabricarBaixaRecebivelCartaoDAL()
        Dim DtReader As DbDataReader = Nothing

        Try

            DtReader = dal._consultar(BDados, Me.CdBaixaRecebivelCartao, Me.CdPessoaUsuaria)

            If DtReader.Read() Then

                If Not DtReader("Cd_BaixaRecebivelCartao") Is DBNull.Value Then
                    Me.CdBaixaRecebivelCartao = CInt(DtReader("Cd_BaixaRecebivelCartao"))
                Else
                    Me.CdBaixaRecebivelCartao = 0
                End If

                If Not DtReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(DtReader("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If Not DtReader("Cd_RecebivelCartao") Is DBNull.Value Then
                    Me.CdRecebivelCartao = CInt(DtReader("Cd_RecebivelCartao"))
                Else
                    Me.CdRecebivelCartao = 0
                End If

                ' A DBNull date becomes Date.MinValue, the same value Limpar assigns, so a missing
                ' date and a cleared one look alike.
                If Not DtReader("Dt_Recebimento") Is DBNull.Value Then
                    Me.DtRecebimento = CDate(DtReader("Dt_Recebimento"))
                Else
                    Me.DtRecebimento = Date.MinValue
                End If

                If Not DtReader("Ic_Atualizar") Is DBNull.Value Then
                    Me.IcAtualizar = CBool(DtReader("Ic_Atualizar"))
                Else
                    Me.IcAtualizar = False
                End If

                If Not DtReader("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CBool(DtReader("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If

                If Not DtReader("No_TipoBaixaRecebivelCartao") Is DBNull.Value Then
                    Me.NoTipoBaixaRecebivelCartao = CInt(DtReader("No_TipoBaixaRecebivelCartao"))
                Else
                    Me.NoTipoBaixaRecebivelCartao = 0
                End If

                ' Money columns are read as Decimal, and DBNull becomes 0.
                If Not DtReader("Vl_Ajuste") Is DBNull.Value Then
                    Me.VlAjuste = CDec(DtReader("Vl_Ajuste"))
                Else
                    Me.VlAjuste = 0
                End If

                If Not DtReader("Vl_Desconto") Is DBNull.Value Then
                    Me.VlDesconto = CDec(DtReader("Vl_Desconto"))
                Else
                    Me.VlDesconto = 0
                End If

                If Not DtReader("Vl_JurosAntecipacao") Is DBNull.Value Then
                    Me.VlJurosAntecipacao = CDec(DtReader("Vl_JurosAntecipacao"))
                Else
                    Me.VlJurosAntecipacao = 0
                End If

                If Not DtReader("Vl_Recebido") Is DBNull.Value Then
                    Me.VlRecebido = CDec(DtReader("Vl_Recebido"))
                Else
                    Me.VlRecebido = 0
                End If

                ' The checksum is kept so that _validar can tell whether the row changed after
                ' this load.
                If Not DtReader("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(DtReader("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Loading went through the change-flagging setters, so the flag is cleared here to
            ' mark the instance as in step with the database, even when no row was read.
            Me._icFoiAtualizado = False

        Catch ex As Exception

            Throw ex
        Finally

            If DtReader IsNot Nothing Then
                DtReader.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Salva as informações no banco de dados
    ''' </summary>
    Friend Sub _salvar()
        Try

            ' Incluindo and Alterando force the path. For any other mode, the DAL is asked whether
            ' the key pair exists, and the record is updated if it does and inserted otherwise.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else

                Dim dal = FabricaDeDados.FabricarBaixaRecebivelCartaoDAL()
                If dal._existe(BDados, Me.CdBaixaRecebivelCartao, Me.CdPessoaUsuaria) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inclui as informações no banco de dados
    ''' </summary>
    Friend Function _incluir() As Int32
        Try

            ' No identifier is fetched here: the key pair is written as the caller set it, and
            ' _validar checks neither part.
            Dim dal = FabricaDeDados.FabricarBaixaRecebivelCartaoDAL()
            Me._validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Atualiza as informações no banco de dados
    ''' </summary>
    Friend Function _alterar() As Object
        Try

            ' Validation runs before the comparison, so under Alterando a checksum mismatch raises
            ' even when no field changed.
            Me._validar()

            Dim dal = FabricaDeDados.FabricarBaixaRecebivelCartaoDAL()

            If Me._registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Exclui as informações no banco de dados
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim dal = FabricaDeDados.FabricarBaixaRecebivelCartaoDAL()
            dal._excluir(BDados, Me.CdBaixaRecebivelCartao, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone reloads itself through _consultar, which needs both key parts non-zero, so a
        ' zero key part makes this throw. If no stored row exists, the clone keeps the copied
        ' values, compares equal, and the result is False.
        Dim BaixaRecebivelCartaoBO As BaixaRecebivelCartaoBO = Me._clonarObjeto
        BaixaRecebivelCartaoBO._consultar()

        Return Not Me._objetoEIgual(BaixaRecebivelCartaoBO)
    End Function

    ''' <summary>
    ''' Copies eleven fields. NoCheckSum, NoEdicaoObjeto and IcSincronizando stay at their defaults
    ''' in the clone, which shares this instance's BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As BaixaRecebivelCartaoBO
        Dim BaixaRecebivelCartaoBO As New BaixaRecebivelCartaoBO(BDados)
        With BaixaRecebivelCartaoBO
            .CdBaixaRecebivelCartao = Me.CdBaixaRecebivelCartao
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdRecebivelCartao = Me.CdRecebivelCartao
            .DtRecebimento = Me.DtRecebimento
            .IcAtualizar = Me.IcAtualizar
            .IcSincronizado = Me.IcSincronizado
            .NoTipoBaixaRecebivelCartao = Me.NoTipoBaixaRecebivelCartao
            .VlAjuste = Me.VlAjuste
            .VlDesconto = Me.VlDesconto
            .VlJurosAntecipacao = Me.VlJurosAntecipacao
            .VlRecebido = Me.VlRecebido
        End With

        Return BaixaRecebivelCartaoBO
    End Function

    ''' <summary>
    ''' Compares the same eleven fields that _clonarObjeto copies. Decimal comparison is by value,
    ''' so a stored VlRecebido of 10.00 and an edited 10.0 count as equal. Dates are compared to the
    ''' tick.
    ''' </summary>
    Friend Function _objetoEIgual(BaixaRecebivelCartaoBO As BaixaRecebivelCartaoBO) As Boolean
        With BaixaRecebivelCartaoBO
            If .CdBaixaRecebivelCartao <> Me.CdBaixaRecebivelCartao Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdRecebivelCartao <> Me.CdRecebivelCartao Then Return False
            If .DtRecebimento <> Me.DtRecebimento Then Return False
            If .IcAtualizar <> Me.IcAtualizar Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoTipoBaixaRecebivelCartao <> Me.NoTipoBaixaRecebivelCartao Then Return False
            If .VlAjuste <> Me.VlAjuste Then Return False
            If .VlDesconto <> Me.VlDesconto Then Return False
            If .VlJurosAntecipacao <> Me.VlJurosAntecipacao Then Return False
            If .VlRecebido <> Me.VlRecebido Then Return False

        End With

        Return True
    End Function


    ''' <summary>
    ''' Returns whatever identifier the DAL's _consultarIdentificador produces for BDados.
    ''' </summary>
    Private Function _consultarIdentificadorBaixaRecebivelCartao(ByRef dal As IBaixaRecebivelCartaoDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function
End Class
