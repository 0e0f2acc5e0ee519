' Reads LayoutCheque rows through the ILayoutChequeDAL built by FabricaDeDados and turns each row
' into a LayoutChequeBO bound to this class's BDados. Consultar and Obter are the public entry
' points: each opens the connection, checks "Consultar" access, reads, and closes the connection
' in Finally. _consultar and _obter repeat the same mapping for Friend callers that manage the
' connection themselves, so they neither open nor close it and only close their reader. Consultar
' and _consultar return every row as a list, while Obter and _obter return the first row or
' Nothing.
Imports System.Data.Common

Partial Public Class LayoutChequeBP



    ''' <summary>
    ''' Returns one LayoutChequeBO per row the DAL yields for CdBanco. With no rows the result is an
    ''' empty list, not Nothing. When the argument is omitted, CdBanco is Nothing, which for an
    ''' Integer is 0, and that 0 is what reaches LayoutChequeDAL._consultar.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdBanco As Integer = Nothing) As List(Of LayoutChequeBO)

        ' The DAL is built before the Try, so an exception from the factory reaches the caller
        ' before any connection is opened and without the Finally running.
        Dim LayoutChequeDAL As ILayoutChequeDAL = FabricaDeDados.FabricarLayoutChequeDAL
        ' Starts as Nothing so the Finally can tell whether the DAL ever returned a reader; if
        ' AbrirConexao or the access check throws, there is no reader to close.
        Dim LayoutChequeDTR As DbDataReader = Nothing
        Dim LayoutChequeListaBO As New List(Of LayoutChequeBO)

        Try

            ' The connection is opened first because the access check passes BDados to
            ' Contexto._obterUsuario, and the DAL query below reads through the same BDados.
            BDados.AbrirConexao()

            ' A refusal surfaces as ErroGenericoException, raised either inside _acessoPermitido
            ' or here.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader is tied to the open connection, so every row must be consumed inside this
            ' Try, before the Finally closes BDados.
            LayoutChequeDTR = LayoutChequeDAL._consultar(BDados, CdBanco)

            ' Read moves one row forward and returns False after the last row, which ends the
            ' loop; a result with zero rows never enters it.
            While LayoutChequeDTR.Read

                ' Each BO receives this class's BDados instance, so the returned objects carry the
                ' same database object into later calls such as _alterar or _excluir.
                Dim LayoutChequeBO As New LayoutChequeBO(BDados)

                With LayoutChequeBO
                    ' Columns are looked up by name, so their order in the query does not matter,
                    ' but a column missing from the result makes the indexer throw. DBNull.Value
                    ' is a single shared instance, so the IsNot reference test detects NULL
                    ' reliably.
                    If LayoutChequeDTR("Cd_Banco") IsNot DBNull.Value Then
                        ' CInt rounds a fractional value to the nearest even integer (for example
                        ' 2.5 becomes 2 and 3.5 becomes 4), and it throws OverflowException for
                        ' values outside the Int32 range.
                        .CdBanco = CInt(LayoutChequeDTR("Cd_Banco"))
                    Else : .CdBanco = Nothing
                    End If

                    ' CBool turns a nonzero number into True and zero into False. A NULL flag is
                    ' assigned Nothing, which reads as False if the property is a plain Boolean.
                    If LayoutChequeDTR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(LayoutChequeDTR("Ic_Sincronizado"))
                    Else : .IcSincronizado = Nothing
                    End If

                    ' Every remaining column follows the same pattern: a non-NULL value goes
                    ' through CInt, and a NULL sets the property to Nothing, which is 0 for a
                    ' plain Integer property and null for a nullable one.
                    If LayoutChequeDTR("Qt_CaracteresExtenso1") IsNot DBNull.Value Then
                        .QtCaracteresExtenso1 = CInt(LayoutChequeDTR("Qt_CaracteresExtenso1"))
                    Else : .QtCaracteresExtenso1 = Nothing
                    End If

                    ' The fields are mapped one block at a time with no loop over the schema. A
                    ' column added to the table needs a new block here and in each of the other
                    ' three mapping methods of this file.
                    If LayoutChequeDTR("Qt_CaracteresExtenso2") IsNot DBNull.Value Then
                        .QtCaracteresExtenso2 = CInt(LayoutChequeDTR("Qt_CaracteresExtenso2"))
                    Else : .QtCaracteresExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresFavorecido") IsNot DBNull.Value Then
                        .QtCaracteresFavorecido = CInt(LayoutChequeDTR("Qt_CaracteresFavorecido"))
                    Else : .QtCaracteresFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresValor") IsNot DBNull.Value Then
                        .QtCaracteresValor = CInt(LayoutChequeDTR("Qt_CaracteresValor"))
                    Else : .QtCaracteresValor = Nothing
                    End If

                    ' The Qt_DistanciaEsquerda* blocks run from here through
                    ' Qt_DistanciaEsquerdaValor. Each block is independent, so a NULL in one
                    ' column leaves the neighbouring properties untouched.
                    If LayoutChequeDTR("Qt_DistanciaEsquerdaAno") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaAno = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaAno"))
                    Else : .QtDistanciaEsquerdaAno = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaDiaMes") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaDiaMes = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaDiaMes"))
                    Else : .QtDistanciaEsquerdaDiaMes = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso1") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtenso1 = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso1"))
                    Else : .QtDistanciaEsquerdaExtenso1 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso2") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtenso2 = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso2"))
                    Else : .QtDistanciaEsquerdaExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtensoMes") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtensoMes = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtensoMes"))
                    Else : .QtDistanciaEsquerdaExtensoMes = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaFavorecido") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaFavorecido = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaFavorecido"))
                    Else : .QtDistanciaEsquerdaFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaIdentificacaoChequeEmitido") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaIdentificacaoChequeEmitido = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaIdentificacaoChequeEmitido"))
                    Else : .QtDistanciaEsquerdaIdentificacaoChequeEmitido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaLocalidade") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaLocalidade = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaLocalidade"))
                    Else : .QtDistanciaEsquerdaLocalidade = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaObservacao") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaObservacao = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaObservacao"))
                    Else : .QtDistanciaEsquerdaObservacao = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaValor") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaValor = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaValor"))
                    Else : .QtDistanciaEsquerdaValor = Nothing
                    End If

                    ' The Qt_DistanciaTopo* blocks follow. They do not pair one to one with the
                    ' Esquerda group: there are seven Topo columns against ten Esquerda ones, and
                    ' Topo has Data where Esquerda has Ano and DiaMes.
                    If LayoutChequeDTR("Qt_DistanciaTopoData") IsNot DBNull.Value Then
                        .QtDistanciaTopoData = CInt(LayoutChequeDTR("Qt_DistanciaTopoData"))
                    Else : .QtDistanciaTopoData = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoExtenso1") IsNot DBNull.Value Then
                        .QtDistanciaTopoExtenso1 = CInt(LayoutChequeDTR("Qt_DistanciaTopoExtenso1"))
                    Else : .QtDistanciaTopoExtenso1 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoExtenso2") IsNot DBNull.Value Then
                        .QtDistanciaTopoExtenso2 = CInt(LayoutChequeDTR("Qt_DistanciaTopoExtenso2"))
                    Else : .QtDistanciaTopoExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoFavorecido") IsNot DBNull.Value Then
                        .QtDistanciaTopoFavorecido = CInt(LayoutChequeDTR("Qt_DistanciaTopoFavorecido"))
                    Else : .QtDistanciaTopoFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoIdentificacaoChequeEmitido") IsNot DBNull.Value Then
                        .QtDistanciaTopoIdentificacaoChequeEmitido = CInt(LayoutChequeDTR("Qt_DistanciaTopoIdentificacaoChequeEmitido"))
                    Else : .QtDistanciaTopoIdentificacaoChequeEmitido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoObservacao") IsNot DBNull.Value Then
                        .QtDistanciaTopoObservacao = CInt(LayoutChequeDTR("Qt_DistanciaTopoObservacao"))
                    Else : .QtDistanciaTopoObservacao = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoValor") IsNot DBNull.Value Then
                        .QtDistanciaTopoValor = CInt(LayoutChequeDTR("Qt_DistanciaTopoValor"))
                    Else : .QtDistanciaTopoValor = Nothing
                    End If

                    ' No_CheckSum is only copied into the BO; this method does not compare it with
                    ' the other fields.
                    If LayoutChequeDTR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(LayoutChequeDTR("No_CheckSum"))
                    Else : .NoCheckSum = Nothing
                    End If
                End With

                ' The BO is added only after all of its fields are set. A conversion error partway
                ' through a row therefore leaves that row out and aborts the whole call through
                ' the Catch.
                LayoutChequeListaBO.Add(LayoutChequeBO)

            End While

        Catch ex As Exception
            ' The error is passed on to the caller; the Finally below still runs before the caller
            ' sees it.
            Throw ex
        Finally
            ' On both success and error, the connection is closed here and the reader right after
            ' it.
            BDados.FecharConexao()
            If LayoutChequeDTR IsNot Nothing Then
                LayoutChequeDTR.Close()
            End If
        End Try

        ' Reached only when no exception occurred. The list holds the rows in the order the DAL
        ' returned them.
        Return LayoutChequeListaBO

    End Function


    ''' <summary>
    ''' Returns the layout for one CdBanco, or Nothing when the DAL yields no row. CdBanco is passed
    ''' ByRef but is only read in this method.
    ''' </summary>
    Public Function Obter(ByRef CdBanco As Integer) As LayoutChequeBO

        ' Comparing an Integer with Nothing compares it with 0, so Obter(0) throws before any
        ' connection is opened, and a bank code of 0 cannot be looked up here.
        If CdBanco = Nothing Then
            ' This is a plain Exception rather than ErroGenericoException, so a caller that
            ' catches only ErroGenericoException will not catch this case.
            Throw New Exception("Erro na consulta da LayoutCheque, não foi informado o código para pesquisa")
        End If

        Dim LayoutChequeDAL As ILayoutChequeDAL = FabricaDeDados.FabricarLayoutChequeDAL
        ' No explicit initializer is needed because a local reference starts as Nothing, so the
        ' Finally check still works if the access check or _obter throws.
        Dim LayoutChequeDTR As DbDataReader
        Dim LayoutChequeBO As LayoutChequeBO = Nothing
        Try

            BDados.AbrirConexao()

            ' The "Consultar" permission also covers single-record reads.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader must be read before the Finally closes BDados, as in Consultar.
            LayoutChequeDTR = LayoutChequeDAL._obter(BDados, CdBanco)


            ' Only the first row is mapped. Any further rows the DAL returns are discarded when
            ' the reader is closed.
            If LayoutChequeDTR.Read() Then

                ' LayoutChequeBO stays Nothing unless a row exists, and that Nothing is what the
                ' caller receives for an unknown CdBanco.
                LayoutChequeBO = New LayoutChequeBO(BDados)

                With LayoutChequeBO
                    ' The field mapping below matches Consultar's block for block; a change to one
                    ' mapping must be copied to all four methods.
                    If LayoutChequeDTR("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = CInt(LayoutChequeDTR("Cd_Banco"))
                    Else : .CdBanco = Nothing
                    End If

                    If LayoutChequeDTR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(LayoutChequeDTR("Ic_Sincronizado"))
                    Else : .IcSincronizado = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresExtenso1") IsNot DBNull.Value Then
                        .QtCaracteresExtenso1 = CInt(LayoutChequeDTR("Qt_CaracteresExtenso1"))
                    Else : .QtCaracteresExtenso1 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresExtenso2") IsNot DBNull.Value Then
                        .QtCaracteresExtenso2 = CInt(LayoutChequeDTR("Qt_CaracteresExtenso2"))
                    Else : .QtCaracteresExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresFavorecido") IsNot DBNull.Value Then
                        .QtCaracteresFavorecido = CInt(LayoutChequeDTR("Qt_CaracteresFavorecido"))
                    Else : .QtCaracteresFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresValor") IsNot DBNull.Value Then
                        .QtCaracteresValor = CInt(LayoutChequeDTR("Qt_CaracteresValor"))
                    Else : .QtCaracteresValor = Nothing
                    End If

                    ' CInt is applied even when the column already holds an integer. Because the
                    ' column is read as Object, any numeric value or numeric string the provider
                    ' returns is accepted as well.
                    If LayoutChequeDTR("Qt_DistanciaEsquerdaAno") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaAno = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaAno"))
                    Else : .QtDistanciaEsquerdaAno = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaDiaMes") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaDiaMes = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaDiaMes"))
                    Else : .QtDistanciaEsquerdaDiaMes = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso1") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtenso1 = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso1"))
                    Else : .QtDistanciaEsquerdaExtenso1 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso2") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtenso2 = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso2"))
                    Else : .QtDistanciaEsquerdaExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtensoMes") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtensoMes = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtensoMes"))
                    Else : .QtDistanciaEsquerdaExtensoMes = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaFavorecido") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaFavorecido = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaFavorecido"))
                    Else : .QtDistanciaEsquerdaFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaIdentificacaoChequeEmitido") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaIdentificacaoChequeEmitido = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaIdentificacaoChequeEmitido"))
                    Else : .QtDistanciaEsquerdaIdentificacaoChequeEmitido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaLocalidade") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaLocalidade = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaLocalidade"))
                    Else : .QtDistanciaEsquerdaLocalidade = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaObservacao") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaObservacao = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaObservacao"))
                    Else : .QtDistanciaEsquerdaObservacao = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaValor") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaValor = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaValor"))
                    Else : .QtDistanciaEsquerdaValor = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoData") IsNot DBNull.Value Then
                        .QtDistanciaTopoData = CInt(LayoutChequeDTR("Qt_DistanciaTopoData"))
                    Else : .QtDistanciaTopoData = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoExtenso1") IsNot DBNull.Value Then
                        .QtDistanciaTopoExtenso1 = CInt(LayoutChequeDTR("Qt_DistanciaTopoExtenso1"))
                    Else : .QtDistanciaTopoExtenso1 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoExtenso2") IsNot DBNull.Value Then
                        .QtDistanciaTopoExtenso2 = CInt(LayoutChequeDTR("Qt_DistanciaTopoExtenso2"))
                    Else : .QtDistanciaTopoExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoFavorecido") IsNot DBNull.Value Then
                        .QtDistanciaTopoFavorecido = CInt(LayoutChequeDTR("Qt_DistanciaTopoFavorecido"))
                    Else : .QtDistanciaTopoFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoIdentificacaoChequeEmitido") IsNot DBNull.Value Then
                        .QtDistanciaTopoIdentificacaoChequeEmitido = CInt(LayoutChequeDTR("Qt_DistanciaTopoIdentificacaoChequeEmitido"))
                    Else : .QtDistanciaTopoIdentificacaoChequeEmitido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoObservacao") IsNot DBNull.Value Then
                        .QtDistanciaTopoObservacao = CInt(LayoutChequeDTR("Qt_DistanciaTopoObservacao"))
                    Else : .QtDistanciaTopoObservacao = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoValor") IsNot DBNull.Value Then
                        .QtDistanciaTopoValor = CInt(LayoutChequeDTR("Qt_DistanciaTopoValor"))
                    Else : .QtDistanciaTopoValor = Nothing
                    End If

                    If LayoutChequeDTR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(LayoutChequeDTR("No_CheckSum"))
                    Else : .NoCheckSum = Nothing
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The close order is the same as in Consultar: the connection first, then the reader.
            BDados.FecharConexao()
            If LayoutChequeDTR IsNot Nothing Then
                LayoutChequeDTR.Close()
            End If
        End Try

        ' Returns Nothing when no row was read.
        Return LayoutChequeBO

    End Function

    ''' <summary>
    ''' Friend variant of Consultar for callers in this assembly that handle the connection
    ''' themselves. It does not open BDados, so the caller must already have done so, and it does
    ''' not close it afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdBanco As Integer = Nothing) As List(Of LayoutChequeBO)

        Dim LayoutChequeDAL As ILayoutChequeDAL = FabricaDeDados.FabricarLayoutChequeDAL
        Dim LayoutChequeDTR As DbDataReader = Nothing
        Dim LayoutChequeListaBO As New List(Of LayoutChequeBO)

        Try

            ' Access is still checked even though the connection belongs to the caller.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on whatever connection state BDados has at this point, including any
            ' transaction scope the caller opened it in.
            LayoutChequeDTR = LayoutChequeDAL._consultar(BDados, CdBanco)

            While LayoutChequeDTR.Read

                Dim LayoutChequeBO As New LayoutChequeBO(BDados)

                With LayoutChequeBO
                    ' Each new BO is created with BDados, the same database object the caller is
                    ' using.
                    If LayoutChequeDTR("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = CInt(LayoutChequeDTR("Cd_Banco"))
                    Else : .CdBanco = Nothing
                    End If

                    ' IcSincronizado is the only column converted with CBool; every other column
                    ' in this mapping goes through CInt.
                    If LayoutChequeDTR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(LayoutChequeDTR("Ic_Sincronizado"))
                    Else : .IcSincronizado = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresExtenso1") IsNot DBNull.Value Then
                        .QtCaracteresExtenso1 = CInt(LayoutChequeDTR("Qt_CaracteresExtenso1"))
                    Else : .QtCaracteresExtenso1 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresExtenso2") IsNot DBNull.Value Then
                        .QtCaracteresExtenso2 = CInt(LayoutChequeDTR("Qt_CaracteresExtenso2"))
                    Else : .QtCaracteresExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresFavorecido") IsNot DBNull.Value Then
                        .QtCaracteresFavorecido = CInt(LayoutChequeDTR("Qt_CaracteresFavorecido"))
                    Else : .QtCaracteresFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresValor") IsNot DBNull.Value Then
                        .QtCaracteresValor = CInt(LayoutChequeDTR("Qt_CaracteresValor"))
                    Else : .QtCaracteresValor = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaAno") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaAno = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaAno"))
                    Else : .QtDistanciaEsquerdaAno = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaDiaMes") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaDiaMes = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaDiaMes"))
                    Else : .QtDistanciaEsquerdaDiaMes = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso1") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtenso1 = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso1"))
                    Else : .QtDistanciaEsquerdaExtenso1 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso2") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtenso2 = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso2"))
                    Else : .QtDistanciaEsquerdaExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtensoMes") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtensoMes = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtensoMes"))
                    Else : .QtDistanciaEsquerdaExtensoMes = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaFavorecido") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaFavorecido = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaFavorecido"))
                    Else : .QtDistanciaEsquerdaFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaIdentificacaoChequeEmitido") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaIdentificacaoChequeEmitido = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaIdentificacaoChequeEmitido"))
                    Else : .QtDistanciaEsquerdaIdentificacaoChequeEmitido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaLocalidade") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaLocalidade = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaLocalidade"))
                    Else : .QtDistanciaEsquerdaLocalidade = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaObservacao") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaObservacao = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaObservacao"))
                    Else : .QtDistanciaEsquerdaObservacao = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaValor") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaValor = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaValor"))
                    Else : .QtDistanciaEsquerdaValor = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoData") IsNot DBNull.Value Then
                        .QtDistanciaTopoData = CInt(LayoutChequeDTR("Qt_DistanciaTopoData"))
                    Else : .QtDistanciaTopoData = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoExtenso1") IsNot DBNull.Value Then
                        .QtDistanciaTopoExtenso1 = CInt(LayoutChequeDTR("Qt_DistanciaTopoExtenso1"))
                    Else : .QtDistanciaTopoExtenso1 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoExtenso2") IsNot DBNull.Value Then
                        .QtDistanciaTopoExtenso2 = CInt(LayoutChequeDTR("Qt_DistanciaTopoExtenso2"))
                    Else : .QtDistanciaTopoExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoFavorecido") IsNot DBNull.Value Then
                        .QtDistanciaTopoFavorecido = CInt(LayoutChequeDTR("Qt_DistanciaTopoFavorecido"))
                    Else : .QtDistanciaTopoFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoIdentificacaoChequeEmitido") IsNot DBNull.Value Then
                        .QtDistanciaTopoIdentificacaoChequeEmitido = CInt(LayoutChequeDTR("Qt_DistanciaTopoIdentificacaoChequeEmitido"))
                    Else : .QtDistanciaTopoIdentificacaoChequeEmitido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoObservacao") IsNot DBNull.Value Then
                        .QtDistanciaTopoObservacao = CInt(LayoutChequeDTR("Qt_DistanciaTopoObservacao"))
                    Else : .QtDistanciaTopoObservacao = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoValor") IsNot DBNull.Value Then
                        .QtDistanciaTopoValor = CInt(LayoutChequeDTR("Qt_DistanciaTopoValor"))
                    Else : .QtDistanciaTopoValor = Nothing
                    End If

                    If LayoutChequeDTR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(LayoutChequeDTR("No_CheckSum"))
                    Else : .NoCheckSum = Nothing
                    End If
                End With

                ' The same rule as Consultar holds here: a row is added only after all its fields
                ' converted without error.
                LayoutChequeListaBO.Add(LayoutChequeBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection is left open for the caller, and this is
            ' the one difference in cleanup from Consultar.
            If LayoutChequeDTR IsNot Nothing Then
                LayoutChequeDTR.Close()
            End If
        End Try

        ' Returns an empty list when the DAL yields no rows.
        Return LayoutChequeListaBO

    End Function


    ''' <summary>
    ''' Friend variant of Obter that leaves the connection to the caller. The same rules apply: 0 is
    ''' rejected as not informed, and the first row or Nothing is returned.
    ''' </summary>
    Friend Function _obter(ByRef CdBanco As Integer) As LayoutChequeBO

        If CdBanco = Nothing Then
            Throw New Exception("Erro na consulta da LayoutCheque, não foi informado o código para pesquisa")
        End If

        Dim LayoutChequeDAL As ILayoutChequeDAL = FabricaDeDados.FabricarLayoutChequeDAL
        Dim LayoutChequeDTR As DbDataReader
        Dim LayoutChequeBO As LayoutChequeBO = Nothing
        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL query uses the caller's already-open BDados.
            LayoutChequeDTR = LayoutChequeDAL._obter(BDados, CdBanco)

            If LayoutChequeDTR.Read() Then

                LayoutChequeBO = New LayoutChequeBO(BDados)

                With LayoutChequeBO
                    ' Cd_Banco is read back from the row rather than copied from the argument, so
                    ' the BO holds the value stored in the database.
                    If LayoutChequeDTR("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = CInt(LayoutChequeDTR("Cd_Banco"))
                    Else : .CdBanco = Nothing
                    End If

                    If LayoutChequeDTR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(LayoutChequeDTR("Ic_Sincronizado"))
                    Else : .IcSincronizado = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresExtenso1") IsNot DBNull.Value Then
                        .QtCaracteresExtenso1 = CInt(LayoutChequeDTR("Qt_CaracteresExtenso1"))
                    Else : .QtCaracteresExtenso1 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresExtenso2") IsNot DBNull.Value Then
                        .QtCaracteresExtenso2 = CInt(LayoutChequeDTR("Qt_CaracteresExtenso2"))
                    Else : .QtCaracteresExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresFavorecido") IsNot DBNull.Value Then
                        .QtCaracteresFavorecido = CInt(LayoutChequeDTR("Qt_CaracteresFavorecido"))
                    Else : .QtCaracteresFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_CaracteresValor") IsNot DBNull.Value Then
                        .QtCaracteresValor = CInt(LayoutChequeDTR("Qt_CaracteresValor"))
                    Else : .QtCaracteresValor = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaAno") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaAno = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaAno"))
                    Else : .QtDistanciaEsquerdaAno = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaDiaMes") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaDiaMes = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaDiaMes"))
                    Else : .QtDistanciaEsquerdaDiaMes = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso1") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtenso1 = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso1"))
                    Else : .QtDistanciaEsquerdaExtenso1 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso2") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtenso2 = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtenso2"))
                    Else : .QtDistanciaEsquerdaExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaExtensoMes") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaExtensoMes = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaExtensoMes"))
                    Else : .QtDistanciaEsquerdaExtensoMes = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaFavorecido") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaFavorecido = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaFavorecido"))
                    Else : .QtDistanciaEsquerdaFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaIdentificacaoChequeEmitido") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaIdentificacaoChequeEmitido = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaIdentificacaoChequeEmitido"))
                    Else : .QtDistanciaEsquerdaIdentificacaoChequeEmitido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaLocalidade") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaLocalidade = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaLocalidade"))
                    Else : .QtDistanciaEsquerdaLocalidade = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaObservacao") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaObservacao = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaObservacao"))
                    Else : .QtDistanciaEsquerdaObservacao = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaEsquerdaValor") IsNot DBNull.Value Then
                        .QtDistanciaEsquerdaValor = CInt(LayoutChequeDTR("Qt_DistanciaEsquerdaValor"))
                    Else : .QtDistanciaEsquerdaValor = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoData") IsNot DBNull.Value Then
                        .QtDistanciaTopoData = CInt(LayoutChequeDTR("Qt_DistanciaTopoData"))
                    Else : .QtDistanciaTopoData = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoExtenso1") IsNot DBNull.Value Then
                        .QtDistanciaTopoExtenso1 = CInt(LayoutChequeDTR("Qt_DistanciaTopoExtenso1"))
                    Else : .QtDistanciaTopoExtenso1 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoExtenso2") IsNot DBNull.Value Then
                        .QtDistanciaTopoExtenso2 = CInt(LayoutChequeDTR("Qt_DistanciaTopoExtenso2"))
                    Else : .QtDistanciaTopoExtenso2 = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoFavorecido") IsNot DBNull.Value Then
                        .QtDistanciaTopoFavorecido = CInt(LayoutChequeDTR("Qt_DistanciaTopoFavorecido"))
                    Else : .QtDistanciaTopoFavorecido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoIdentificacaoChequeEmitido") IsNot DBNull.Value Then
                        .QtDistanciaTopoIdentificacaoChequeEmitido = CInt(LayoutChequeDTR("Qt_DistanciaTopoIdentificacaoChequeEmitido"))
                    Else : .QtDistanciaTopoIdentificacaoChequeEmitido = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoObservacao") IsNot DBNull.Value Then
                        .QtDistanciaTopoObservacao = CInt(LayoutChequeDTR("Qt_DistanciaTopoObservacao"))
                    Else : .QtDistanciaTopoObservacao = Nothing
                    End If

                    If LayoutChequeDTR("Qt_DistanciaTopoValor") IsNot DBNull.Value Then
                        .QtDistanciaTopoValor = CInt(LayoutChequeDTR("Qt_DistanciaTopoValor"))
                    Else : .QtDistanciaTopoValor = Nothing
                    End If

                    If LayoutChequeDTR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(LayoutChequeDTR("No_CheckSum"))
                    Else : .NoCheckSum = Nothing
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing only the reader keeps the caller's connection usable for its next commands.
            If LayoutChequeDTR IsNot Nothing Then
                LayoutChequeDTR.Close()
            End If
        End Try

        Return LayoutChequeBO

    End Function

End Class
