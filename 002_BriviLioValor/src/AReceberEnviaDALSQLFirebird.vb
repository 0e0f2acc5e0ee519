''' <summary>
''' Builds SQL text only, for the ARECEBER_ENVIA table. The caller binds the values through the
''' @-named parameters, so each parameter name here must match the one the caller adds.
''' </summary>
Friend Class AReceberEnviaDALSQLFirebird
    ''' <summary>
    ''' CdPessoaUsuaria adds no filter: ARECEBER_ENVIA has no column for it (CODOPERADOR and
    ''' CODEMPRESA hold the other program's codes), and the database is the one this user's
    ''' ParametroIntegracao points at. Each other argument adds a filter only when it is not its
    ''' type's default: 0 for the integer and the byte, Date.MinValue for the date. A 0 or an unset
    ''' date therefore means "no filter on this column", so a real value of 0 cannot be searched
    ''' for. With all three at their defaults there is no WHERE and every row is returned. The
    ''' arguments are ByRef but are never assigned here.
    ''' </summary>
    Friend Shared Function _consultarSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT  CODRCB,")
        strSQL.AppendLine("        DUPLICATA,")
        strSQL.AppendLine("        NROCUPOM,")
        strSQL.AppendLine("        DOCNF,")
        strSQL.AppendLine("        OBS,")
        strSQL.AppendLine("        DTVENDA,")
        strSQL.AppendLine("        CODVENDEDOR,")
        strSQL.AppendLine("        CODCOBRADOR,")
        strSQL.AppendLine("        CODOPERADOR,")
        strSQL.AppendLine("        CODPARCEIRO,")
        strSQL.AppendLine("        QUITADA,")
        strSQL.AppendLine("        LOGADO,")
        strSQL.AppendLine("        NROPEDIDO,")
        strSQL.AppendLine("        CODEMPRESA,")
        strSQL.AppendLine("        GERADO,")
        strSQL.AppendLine("        VALOR,")
        strSQL.AppendLine("        TXJUROS,")
        strSQL.AppendLine("        DTVENC,")
        strSQL.AppendLine("        TIPODOC,")
        strSQL.AppendLine("        NRODUP,")
        strSQL.AppendLine("        CODPDV,")
        strSQL.AppendLine("        IDPGTO,")
        strSQL.AppendLine("        CHAVE")
        strSQL.AppendLine("FROM    ARECEBER_ENVIA")

        ' Starts False, so the first active filter writes WHERE and every later one writes And.
        ' Filters can be reordered or removed without breaking that sequence. Example: with only
        ' DtEmissao and NoImpressora set, the text becomes "WHERE
        ' DTVENDA=@DtEmissao And CODPDV=@NoImpressora".
        Dim flEncontrouWhere As Boolean

        If DtEmissao <> Nothing Then
            If Not flEncontrouWhere Then
                strSQL.AppendLine("WHERE    ")
                flEncontrouWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("DTVENDA=@DtEmissao")
        End If

        If NoCupomFiscal <> Nothing Then
            If Not flEncontrouWhere Then
                strSQL.AppendLine("WHERE    ")
                flEncontrouWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("NROCUPOM=@NoCupomFiscal")
        End If

        If NoImpressora <> Nothing Then
            If Not flEncontrouWhere Then
                strSQL.AppendLine("WHERE    ")
                flEncontrouWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("CODPDV=@NoImpressora")
        End If

        Return strSQL.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim strSQL As New System.Text.StringBuilder
        ' The column list and the VALUES list match by position: 23 entries each, in the same
        ' order. Adding or removing a column means editing both lists at the same place.
        strSQL.AppendLine("INSERT INTO ARECEBER_ENVIA")
        strSQL.AppendLine("       (CODRCB,")
        strSQL.AppendLine("        DUPLICATA,")
        strSQL.AppendLine("        NROCUPOM,")
        strSQL.AppendLine("        DOCNF,")
        strSQL.AppendLine("        OBS,")
        strSQL.AppendLine("        DTVENDA,")
        strSQL.AppendLine("        CODVENDEDOR,")
        strSQL.AppendLine("        CODCOBRADOR,")
        strSQL.AppendLine("        CODOPERADOR,")
        strSQL.AppendLine("        CODPARCEIRO,")
        strSQL.AppendLine("        QUITADA,")
        strSQL.AppendLine("        LOGADO,")
        strSQL.AppendLine("        NROPEDIDO,")
        strSQL.AppendLine("        CODEMPRESA,")
        strSQL.AppendLine("        GERADO,")
        strSQL.AppendLine("        VALOR,")
        strSQL.AppendLine("        TXJUROS,")
        strSQL.AppendLine("        DTVENC,")
        strSQL.AppendLine("        TIPODOC,")
        strSQL.AppendLine("        NRODUP,")
        strSQL.AppendLine("        CODPDV,")
        strSQL.AppendLine("        IDPGTO,")
        strSQL.AppendLine("        CHAVE)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("       (@CODRCB,")
        strSQL.AppendLine("        @DUPLICATA,")
        strSQL.AppendLine("        @NROCUPOM,")
        strSQL.AppendLine("        @DOCNF,")
        strSQL.AppendLine("        @OBS,")
        strSQL.AppendLine("        @DTVENDA,")
        strSQL.AppendLine("        @CODVENDEDOR,")
        strSQL.AppendLine("        @CODCOBRADOR,")
        strSQL.AppendLine("        @CODOPERADOR,")
        strSQL.AppendLine("        @CODPARCEIRO,")
        strSQL.AppendLine("        @QUITADA,")
        strSQL.AppendLine("        @LOGADO,")
        strSQL.AppendLine("        @NROPEDIDO,")
        strSQL.AppendLine("        @CODEMPRESA,")
        strSQL.AppendLine("        @GERADO,")
        strSQL.AppendLine("        @VALOR,")
        strSQL.AppendLine("        @TXJUROS,")
        strSQL.AppendLine("        @DTVENC,")
        strSQL.AppendLine("        @TIPODOC,")
        strSQL.AppendLine("        @NRODUP,")
        strSQL.AppendLine("        @CODPDV,")
        strSQL.AppendLine("        @IDPGTO,")
        strSQL.AppendLine("        @CHAVE)")
        Return strSQL.ToString
    End Function
    Friend Shared Function _consultarSQLUpdate() As String
        Dim strSQL As New System.Text.StringBuilder
        ' CODRCB is the row key. It is left out of SET and used only in WHERE, so an update never
        ' changes it, and a CODRCB with no matching row updates zero rows.
        strSQL.AppendLine("UPDATE ARECEBER_ENVIA")
        strSQL.AppendLine("SET    DUPLICATA =@DUPLICATA,")
        strSQL.AppendLine("       NROCUPOM =@NROCUPOM,")
        strSQL.AppendLine("       DOCNF =@DOCNF,")
        strSQL.AppendLine("       OBS =@OBS,")
        strSQL.AppendLine("       DTVENDA =@DTVENDA,")
        strSQL.AppendLine("       CODVENDEDOR =@CODVENDEDOR,")
        strSQL.AppendLine("       CODCOBRADOR =@CODCOBRADOR,")
        strSQL.AppendLine("       CODOPERADOR =@CODOPERADOR,")
        strSQL.AppendLine("       CODPARCEIRO =@CODPARCEIRO,")
        strSQL.AppendLine("       QUITADA =@QUITADA,")
        strSQL.AppendLine("       LOGADO =@LOGADO,")
        strSQL.AppendLine("       NROPEDIDO =@NROPEDIDO,")
        strSQL.AppendLine("       CODEMPRESA =@CODEMPRESA,")
        strSQL.AppendLine("       GERADO =@GERADO,")
        strSQL.AppendLine("       VALOR =@VALOR,")
        strSQL.AppendLine("       TXJUROS =@TXJUROS,")
        strSQL.AppendLine("       DTVENC =@DTVENC,")
        strSQL.AppendLine("       TIPODOC =@TIPODOC,")
        strSQL.AppendLine("       NRODUP =@NRODUP,")
        strSQL.AppendLine("       CODPDV =@CODPDV,")
        strSQL.AppendLine("       IDPGTO =@IDPGTO,")
        strSQL.AppendLine("       CHAVE =@CHAVE")
        strSQL.AppendLine("WHERE  CODRCB =@CODRCB")
        Return strSQL.ToString
    End Function
    Friend Shared Function _consultarSQLDelete() As String
        Dim strSQL As New System.Text.StringBuilder
        ' Deletes only the rows whose CODRCB equals the parameter. If none match, nothing is
        ' removed.
        strSQL.AppendLine("DELETE FROM  ARECEBER_ENVIA")
        strSQL.AppendLine("WHERE  CODRCB =@CODRCB")
        Return strSQL.ToString
    End Function
End Class
