' Builds SQL statement text as strings for the LogSitefPos and TransacaoPosSitef tables and runs
' nothing itself. Callers bind the named parameters and execute the returned text. For LogSitefPos
' there is a batch that reads and advances an identifier in SequenciadorGeral, selects filtered on
' two optional keys, a checksum-only select, and an insert, update and delete keyed on
' Cd_PessoaUsuaria plus No_LogSitefPos. For TransacaoPosSitef the insert and update change their
' column lists with the optional arguments given. No state is shared, since every function builds
' its own StringBuilder, but the same column is bound under different parameter names depending on
' the function, so callers must bind exactly the names each text contains.
Imports System.Text

''' <summary>
''' The class has no fields and only Shared functions. Each function's output depends only on its
''' arguments, so calls can come in any order and none needs a prior call.
''' </summary>
Friend Class LogSitefPosDALSQL

    ''' <summary>
    ''' Returns one batch that reads the identifier and then advances the sequence, so the caller
    ''' receives the value from before the increment. The next call gets that value plus one.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' The result is two statements in one text, separated only by line breaks. The SELECT
        ' produces the only result set, so the caller reads the identifier from that first result
        ' set. The UPDATE returns no rows.
        Dim sqlText As New StringBuilder

        ' The sequence number and No_BD are joined as text and then converted to integer. For
        ' example, sequence 42 and No_BD 3 give "423", which becomes 423. The conversion fails
        ' once the joined digits go past the integer range.
        sqlText.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")

        ' The two tables are listed with no join condition. Every row of Parametro that passes the
        ' filter pairs with the matching sequencer row, so if Parametro held two rows the SELECT
        ' would return two identifiers.
        sqlText.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        ' The attribute name in this filter must match the one in the UPDATE below exactly.
        ' Otherwise the value read and the value advanced would belong to different sequencer
        ' rows.
        sqlText.AppendLine("WHERE  Nm_Atributo = 'No_LogSitefPos'")

        ' This must stay after the SELECT. If it ran first, the returned identifier would skip a
        ' value.
        sqlText.AppendLine("UPDATE SequenciadorGeral ")
        ' Only No_Sequencial advances, and No_BD is appended anew on every read. With No_BD 3,
        ' successive calls starting at sequence 42 return 423, then 433, then 443.
        sqlText.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sqlText.AppendLine("WHERE  Nm_Atributo = 'No_LogSitefPos'")

        ' The text holds no parameters, so the caller binds nothing before executing it.
        Return sqlText.ToString()
    End Function
    ''' <summary>
    ''' A key of 0 adds no filter. With both keys at 0, every row in the table is returned.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoLogSitefPos As Int32 = 0) As String
        ' Filters are emitted in a fixed order, Cd_PessoaUsuaria first and then No_LogSitefPos.
        ' Only placeholders go into the text, never the argument values, so the caller must still
        ' bind each parameter whose key it passed as nonzero.
        Dim sqlText As New StringBuilder

        ' The column list and its order match _obterSQLSelect line for line. A reader that maps
        ' columns by position can therefore take either result, and a change here must be copied
        ' there.
        sqlText.AppendLine("SELECT ")
        sqlText.AppendLine("       LogSitefPos.BANDEIRA,")
        sqlText.AppendLine("       LogSitefPos.Cd_PessoaUsuaria,")
        sqlText.AppendLine("       LogSitefPos.COD_AUTORIZACAO,")
        sqlText.AppendLine("       LogSitefPos.COD_CLIENTE,")
        sqlText.AppendLine("       LogSitefPos.CODRESP,")
        sqlText.AppendLine("       LogSitefPos.CODTRANS,")
        sqlText.AppendLine("       LogSitefPos.COMP_CUPOM_FISCAL,")
        sqlText.AppendLine("       LogSitefPos.COMP_DATA_FISCAL,")
        sqlText.AppendLine("       LogSitefPos.COMP_HORA_FISCAL,")
        sqlText.AppendLine("       LogSitefPos.DATAHORA_SITEF,")
        sqlText.AppendLine("       LogSitefPos.EMPRESA,")
        sqlText.AppendLine("       LogSitefPos.Ic_Sincronizado,")
        sqlText.AppendLine("       LogSitefPos.MOD_TRN,")
        sqlText.AppendLine("       LogSitefPos.No_BDFezAtualizacao,")
        sqlText.AppendLine("       LogSitefPos.No_LogSitefPos,")
        sqlText.AppendLine("       LogSitefPos.No_TransacaoTEF,")
        sqlText.AppendLine("       LogSitefPos.NOME_PORTADOR,")
        sqlText.AppendLine("       LogSitefPos.NSU_HOST,")
        sqlText.AppendLine("       LogSitefPos.NSU_HOST_DIGITADO,")
        sqlText.AppendLine("       LogSitefPos.NSU_HOST_RECARGA,")
        sqlText.AppendLine("       LogSitefPos.NSU_SITEF,")
        sqlText.AppendLine("       LogSitefPos.NSU_SITEF_RECARGA,")
        sqlText.AppendLine("       LogSitefPos.NUM_PARC,")
        sqlText.AppendLine("       LogSitefPos.PAN_CARTAO_MASCARADO,")
        sqlText.AppendLine("       LogSitefPos.REDE_AUT,")
        sqlText.AppendLine("       LogSitefPos.REENVIO,")
        sqlText.AppendLine("       LogSitefPos.SUB_NOME_FANTASIA,")
        sqlText.AppendLine("       LogSitefPos.TERMINAL,")
        sqlText.AppendLine("       LogSitefPos.TIPO_PARC,")
        sqlText.AppendLine("       LogSitefPos.TIPO_TRN,")
        sqlText.AppendLine("       LogSitefPos.VALOR,")
        sqlText.AppendLine("       LogSitefPos.VENCIMENTO_CARTAO,")
        sqlText.AppendLine("       LogSitefPos.VLTROCO,")
        ' BINARY_CHECKSUM(*) covers every column of the row. _obterNoCheckSumSQLSelect computes
        ' the same expression, so values from both can be compared for the same row.
        sqlText.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' No alias is given, so every column stays qualified with the table name LogSitefPos.
        ' Adding an alias would require rewriting each qualified column and filter.
        sqlText.AppendLine("FROM   LogSitefPos")
        ' This flag records whether WHERE has been written. The first filter emits WHERE and any
        ' later filter emits And, whichever keys are present.
        Dim exibeAnd As Boolean
        ' A negative key is nonzero and still adds the filter. Only exactly 0 means no filter on
        ' this column.
        If CdPessoaUsuaria <> 0 Then
            If Not (exibeAnd) Then
                sqlText.AppendLine("WHERE    ")
                exibeAnd = True
            Else
                sqlText.AppendLine("         And ")
            End If
            ' The filter parameters here are named @CdPessoaUsuaria and @NoLogSitefPos, without
            ' underscores. The insert, update and delete statements use @Cd_PessoaUsuaria and
            ' @No_LogSitefPos instead.
            sqlText.AppendLine("LogSitefPos.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Trace with CdPessoaUsuaria 7 and NoLogSitefPos 15. The first block writes WHERE and the
        ' user filter and sets exibeAnd, and this block then writes And and the log filter. The
        ' result is WHERE Cd_PessoaUsuaria=@CdPessoaUsuaria And No_LogSitefPos=@NoLogSitefPos.
        ' With only NoLogSitefPos 15, this block writes WHERE itself.
        If NoLogSitefPos <> 0 Then
            If Not (exibeAnd) Then
                sqlText.AppendLine("WHERE    ")
                exibeAnd = True
            Else
                sqlText.AppendLine("         And ")
            End If
            sqlText.AppendLine("LogSitefPos.No_LogSitefPos=@NoLogSitefPos")
        End If

        ' There is no ORDER BY, so when several rows match, their order is whatever the server
        ' returns.
        Return sqlText.ToString()
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, with the same rule that a 0 key adds no
    ''' filter. The ByRef arguments are only read here.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoLogSitefPos As Int32) As String
        ' The column list, checksum and filter blocks must stay identical to _consultarSQLSelect.
        ' The two functions differ only in how their arguments are passed.
        Dim sqlText As New StringBuilder

        sqlText.AppendLine("SELECT ")
        sqlText.AppendLine("       LogSitefPos.BANDEIRA,")
        sqlText.AppendLine("       LogSitefPos.Cd_PessoaUsuaria,")
        sqlText.AppendLine("       LogSitefPos.COD_AUTORIZACAO,")
        sqlText.AppendLine("       LogSitefPos.COD_CLIENTE,")
        sqlText.AppendLine("       LogSitefPos.CODRESP,")
        sqlText.AppendLine("       LogSitefPos.CODTRANS,")
        sqlText.AppendLine("       LogSitefPos.COMP_CUPOM_FISCAL,")
        sqlText.AppendLine("       LogSitefPos.COMP_DATA_FISCAL,")
        sqlText.AppendLine("       LogSitefPos.COMP_HORA_FISCAL,")
        sqlText.AppendLine("       LogSitefPos.DATAHORA_SITEF,")
        sqlText.AppendLine("       LogSitefPos.EMPRESA,")
        sqlText.AppendLine("       LogSitefPos.Ic_Sincronizado,")
        sqlText.AppendLine("       LogSitefPos.MOD_TRN,")
        sqlText.AppendLine("       LogSitefPos.No_BDFezAtualizacao,")
        sqlText.AppendLine("       LogSitefPos.No_LogSitefPos,")
        sqlText.AppendLine("       LogSitefPos.No_TransacaoTEF,")
        sqlText.AppendLine("       LogSitefPos.NOME_PORTADOR,")
        sqlText.AppendLine("       LogSitefPos.NSU_HOST,")
        sqlText.AppendLine("       LogSitefPos.NSU_HOST_DIGITADO,")
        sqlText.AppendLine("       LogSitefPos.NSU_HOST_RECARGA,")
        sqlText.AppendLine("       LogSitefPos.NSU_SITEF,")
        sqlText.AppendLine("       LogSitefPos.NSU_SITEF_RECARGA,")
        sqlText.AppendLine("       LogSitefPos.NUM_PARC,")
        sqlText.AppendLine("       LogSitefPos.PAN_CARTAO_MASCARADO,")
        sqlText.AppendLine("       LogSitefPos.REDE_AUT,")
        sqlText.AppendLine("       LogSitefPos.REENVIO,")
        sqlText.AppendLine("       LogSitefPos.SUB_NOME_FANTASIA,")
        sqlText.AppendLine("       LogSitefPos.TERMINAL,")
        sqlText.AppendLine("       LogSitefPos.TIPO_PARC,")
        sqlText.AppendLine("       LogSitefPos.TIPO_TRN,")
        sqlText.AppendLine("       LogSitefPos.VALOR,")
        sqlText.AppendLine("       LogSitefPos.VENCIMENTO_CARTAO,")
        sqlText.AppendLine("       LogSitefPos.VLTROCO,")
        ' Because this expression matches the one in _obterNoCheckSumSQLSelect, a No_CheckSum read
        ' here can be compared with one read later for the same keys. Equal values do not prove
        ' equal rows, since different data can give the same checksum.
        sqlText.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlText.AppendLine("FROM   LogSitefPos")
        Dim exibeAnd As Boolean
        ' Here the filter parameters are also @CdPessoaUsuaria and @NoLogSitefPos without
        ' underscores, as in _consultarSQLSelect.
        If CdPessoaUsuaria <> 0 Then
            If Not (exibeAnd) Then
                sqlText.AppendLine("WHERE    ")
                exibeAnd = True
            Else
                sqlText.AppendLine("         And ")
            End If
            sqlText.AppendLine("LogSitefPos.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Passing 0 for one key and nonzero for the other returns every row for that single key.
        ' For example, CdPessoaUsuaria 7 with NoLogSitefPos 0 returns all log rows of user 7.
        If NoLogSitefPos <> 0 Then
            If Not (exibeAnd) Then
                sqlText.AppendLine("WHERE    ")
                exibeAnd = True
            Else
                sqlText.AppendLine("         And ")
            End If
            sqlText.AppendLine("LogSitefPos.No_LogSitefPos=@NoLogSitefPos")
        End If

        Return sqlText.ToString()
    End Function

    ''' <summary>
    ''' Same filters as the other selects, but without the checksum column, and Cd_PessoaUsuaria
    ''' comes first in the column list.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoLogSitefPos As Int32) As String
        ' The text returns full rows rather than a count or EXISTS test. Whether a matching row
        ' exists is known only by whether the result contains any row, and every matching row is
        ' transferred.
        Dim sqlText As New StringBuilder

        sqlText.AppendLine("SELECT ")
        ' Cd_PessoaUsuaria is first here while BANDEIRA is first in the other two selects. Any
        ' reader using column positions must treat this result separately.
        sqlText.AppendLine("       LogSitefPos.Cd_PessoaUsuaria,")
        sqlText.AppendLine("       LogSitefPos.BANDEIRA,")
        sqlText.AppendLine("       LogSitefPos.COD_AUTORIZACAO,")
        sqlText.AppendLine("       LogSitefPos.COD_CLIENTE,")
        sqlText.AppendLine("       LogSitefPos.CODRESP,")
        sqlText.AppendLine("       LogSitefPos.CODTRANS,")
        sqlText.AppendLine("       LogSitefPos.COMP_CUPOM_FISCAL,")
        sqlText.AppendLine("       LogSitefPos.COMP_DATA_FISCAL,")
        sqlText.AppendLine("       LogSitefPos.COMP_HORA_FISCAL,")
        sqlText.AppendLine("       LogSitefPos.DATAHORA_SITEF,")
        sqlText.AppendLine("       LogSitefPos.EMPRESA,")
        sqlText.AppendLine("       LogSitefPos.Ic_Sincronizado,")
        sqlText.AppendLine("       LogSitefPos.MOD_TRN,")
        sqlText.AppendLine("       LogSitefPos.No_BDFezAtualizacao,")
        sqlText.AppendLine("       LogSitefPos.No_LogSitefPos,")
        sqlText.AppendLine("       LogSitefPos.No_TransacaoTEF,")
        sqlText.AppendLine("       LogSitefPos.NOME_PORTADOR,")
        sqlText.AppendLine("       LogSitefPos.NSU_HOST,")
        sqlText.AppendLine("       LogSitefPos.NSU_HOST_DIGITADO,")
        sqlText.AppendLine("       LogSitefPos.NSU_HOST_RECARGA,")
        sqlText.AppendLine("       LogSitefPos.NSU_SITEF,")
        sqlText.AppendLine("       LogSitefPos.NSU_SITEF_RECARGA,")
        sqlText.AppendLine("       LogSitefPos.NUM_PARC,")
        sqlText.AppendLine("       LogSitefPos.PAN_CARTAO_MASCARADO,")
        sqlText.AppendLine("       LogSitefPos.REDE_AUT,")
        sqlText.AppendLine("       LogSitefPos.REENVIO,")
        sqlText.AppendLine("       LogSitefPos.SUB_NOME_FANTASIA,")
        sqlText.AppendLine("       LogSitefPos.TERMINAL,")
        sqlText.AppendLine("       LogSitefPos.TIPO_PARC,")
        sqlText.AppendLine("       LogSitefPos.TIPO_TRN,")
        sqlText.AppendLine("       LogSitefPos.VALOR,")
        sqlText.AppendLine("       LogSitefPos.VENCIMENTO_CARTAO,")
        ' This is the last column, so it has no trailing comma. Appending another column after it
        ' requires adding the comma here.
        sqlText.AppendLine("       LogSitefPos.VLTROCO")
        ' With both keys at 0 there is no WHERE, so any row in the table counts.
        sqlText.AppendLine("FROM   LogSitefPos")
        Dim exibeAnd As Boolean
        ' The filters use the same unqualified-underscore parameter names as the other LogSitefPos
        ' selects, so one set of bindings serves all of them.
        If CdPessoaUsuaria <> 0 Then
            If Not (exibeAnd) Then
                sqlText.AppendLine("WHERE    ")
                exibeAnd = True
            Else
                sqlText.AppendLine("         And ")
            End If
            sqlText.AppendLine("LogSitefPos.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLogSitefPos <> 0 Then
            If Not (exibeAnd) Then
                sqlText.AppendLine("WHERE    ")
                exibeAnd = True
            Else
                sqlText.AppendLine("         And ")
            End If
            sqlText.AppendLine("LogSitefPos.No_LogSitefPos=@NoLogSitefPos")
        End If

        Return sqlText.ToString()
    End Function

    ''' <summary>
    ''' Returns only the checksum. With both keys at 0 it returns one checksum per row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoLogSitefPos As Int32) As String
        ' Only BINARY_CHECKSUM(*) is selected. A caller can get a value comparable to No_CheckSum
        ' from the full selects without transferring the other columns. The filter rules are the
        ' same as in those selects.
        Dim sqlText As New StringBuilder

        sqlText.AppendLine("SELECT ")
        sqlText.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlText.AppendLine("FROM   LogSitefPos")
        Dim exibeAnd As Boolean
        ' With CdPessoaUsuaria 7 and NoLogSitefPos 0, the result holds one checksum per log row of
        ' user 7, not a single combined value.
        If CdPessoaUsuaria <> 0 Then
            If Not (exibeAnd) Then
                sqlText.AppendLine("WHERE    ")
                exibeAnd = True
            Else
                sqlText.AppendLine("         And ")
            End If
            sqlText.AppendLine("LogSitefPos.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLogSitefPos <> 0 Then
            If Not (exibeAnd) Then
                sqlText.AppendLine("WHERE    ")
                exibeAnd = True
            Else
                sqlText.AppendLine("         And ")
            End If
            sqlText.AppendLine("LogSitefPos.No_LogSitefPos=@NoLogSitefPos")
        End If

        Return sqlText.ToString()
    End Function

    ''' <summary>
    ''' Inserts one LogSitefPos row with every listed column supplied. Each parameter is named @
    ''' plus its column name, with underscores. No_LogSitefPos is among the inserted columns, so the
    ''' caller provides the key value instead of the table generating it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sqlText As New StringBuilder

        ' The column list holds 33 names and the VALUES list holds 33 placeholders in the same
        ' order. Adding, removing or moving one entry requires the same change in the other list.
        sqlText.AppendLine("INSERT INTO LogSitefPos")
        sqlText.AppendLine("           (BANDEIRA")
        sqlText.AppendLine("           ,Cd_PessoaUsuaria")
        sqlText.AppendLine("           ,COD_AUTORIZACAO")
        sqlText.AppendLine("           ,COD_CLIENTE")
        sqlText.AppendLine("           ,CODRESP")
        sqlText.AppendLine("           ,CODTRANS")
        sqlText.AppendLine("           ,COMP_CUPOM_FISCAL")
        sqlText.AppendLine("           ,COMP_DATA_FISCAL")
        sqlText.AppendLine("           ,COMP_HORA_FISCAL")
        sqlText.AppendLine("           ,DATAHORA_SITEF")
        sqlText.AppendLine("           ,EMPRESA")
        sqlText.AppendLine("           ,Ic_Sincronizado")
        sqlText.AppendLine("           ,MOD_TRN")
        sqlText.AppendLine("           ,No_BDFezAtualizacao")
        ' The two key columns are bound as @Cd_PessoaUsuaria and @No_LogSitefPos, the same names
        ' the update and delete use. They differ from the @CdPessoaUsuaria and @NoLogSitefPos
        ' names in the selects.
        sqlText.AppendLine("           ,No_LogSitefPos")
        sqlText.AppendLine("           ,No_TransacaoTEF")
        sqlText.AppendLine("           ,NOME_PORTADOR")
        sqlText.AppendLine("           ,NSU_HOST")
        sqlText.AppendLine("           ,NSU_HOST_DIGITADO")
        sqlText.AppendLine("           ,NSU_HOST_RECARGA")
        sqlText.AppendLine("           ,NSU_SITEF")
        sqlText.AppendLine("           ,NSU_SITEF_RECARGA")
        sqlText.AppendLine("           ,NUM_PARC")
        sqlText.AppendLine("           ,PAN_CARTAO_MASCARADO")
        sqlText.AppendLine("           ,REDE_AUT")
        sqlText.AppendLine("           ,REENVIO")
        sqlText.AppendLine("           ,SUB_NOME_FANTASIA")
        sqlText.AppendLine("           ,TERMINAL")
        sqlText.AppendLine("           ,TIPO_PARC")
        sqlText.AppendLine("           ,TIPO_TRN")
        sqlText.AppendLine("           ,VALOR")
        sqlText.AppendLine("           ,VENCIMENTO_CARTAO")
        sqlText.AppendLine("           ,VLTROCO)")
        ' The values are placeholders only, so the statement text stays the same for every row and
        ' all data arrives through parameters.
        sqlText.AppendLine("VALUES")
        sqlText.AppendLine("           (@BANDEIRA")
        sqlText.AppendLine("           ,@Cd_PessoaUsuaria")
        sqlText.AppendLine("           ,@COD_AUTORIZACAO")
        sqlText.AppendLine("           ,@COD_CLIENTE")
        sqlText.AppendLine("           ,@CODRESP")
        sqlText.AppendLine("           ,@CODTRANS")
        sqlText.AppendLine("           ,@COMP_CUPOM_FISCAL")
        sqlText.AppendLine("           ,@COMP_DATA_FISCAL")
        sqlText.AppendLine("           ,@COMP_HORA_FISCAL")
        sqlText.AppendLine("           ,@DATAHORA_SITEF")
        sqlText.AppendLine("           ,@EMPRESA")
        sqlText.AppendLine("           ,@Ic_Sincronizado")
        sqlText.AppendLine("           ,@MOD_TRN")
        sqlText.AppendLine("           ,@No_BDFezAtualizacao")
        sqlText.AppendLine("           ,@No_LogSitefPos")
        sqlText.AppendLine("           ,@No_TransacaoTEF")
        sqlText.AppendLine("           ,@NOME_PORTADOR")
        sqlText.AppendLine("           ,@NSU_HOST")
        sqlText.AppendLine("           ,@NSU_HOST_DIGITADO")
        sqlText.AppendLine("           ,@NSU_HOST_RECARGA")
        sqlText.AppendLine("           ,@NSU_SITEF")
        sqlText.AppendLine("           ,@NSU_SITEF_RECARGA")
        sqlText.AppendLine("           ,@NUM_PARC")
        sqlText.AppendLine("           ,@PAN_CARTAO_MASCARADO")
        sqlText.AppendLine("           ,@REDE_AUT")
        sqlText.AppendLine("           ,@REENVIO")
        sqlText.AppendLine("           ,@SUB_NOME_FANTASIA")
        sqlText.AppendLine("           ,@TERMINAL")
        sqlText.AppendLine("           ,@TIPO_PARC")
        sqlText.AppendLine("           ,@TIPO_TRN")
        sqlText.AppendLine("           ,@VALOR")
        sqlText.AppendLine("           ,@VENCIMENTO_CARTAO")
        sqlText.AppendLine("           ,@VLTROCO)")

        Return sqlText.ToString()
    End Function

    ''' <summary>
    ''' The key columns Cd_PessoaUsuaria and No_LogSitefPos are left out of SET because they
    ''' identify the row being rewritten. Every other column is overwritten, even if it is
    ''' unchanged.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' The SET list has 31 assignments, the 33 inserted columns minus the two keys. A column
        ' added to the insert must also be added here, or updates will leave it untouched.
        Dim sqlText As New StringBuilder

        sqlText.AppendLine("Update LogSitefPos")
        sqlText.AppendLine("SET    BANDEIRA = @BANDEIRA")
        sqlText.AppendLine("      ,COD_AUTORIZACAO = @COD_AUTORIZACAO")
        sqlText.AppendLine("      ,COD_CLIENTE = @COD_CLIENTE")
        sqlText.AppendLine("      ,CODRESP = @CODRESP")
        sqlText.AppendLine("      ,CODTRANS = @CODTRANS")
        sqlText.AppendLine("      ,COMP_CUPOM_FISCAL = @COMP_CUPOM_FISCAL")
        sqlText.AppendLine("      ,COMP_DATA_FISCAL = @COMP_DATA_FISCAL")
        sqlText.AppendLine("      ,COMP_HORA_FISCAL = @COMP_HORA_FISCAL")
        sqlText.AppendLine("      ,DATAHORA_SITEF = @DATAHORA_SITEF")
        sqlText.AppendLine("      ,EMPRESA = @EMPRESA")
        sqlText.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sqlText.AppendLine("      ,MOD_TRN = @MOD_TRN")
        sqlText.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        sqlText.AppendLine("      ,No_TransacaoTEF = @No_TransacaoTEF")
        sqlText.AppendLine("      ,NOME_PORTADOR = @NOME_PORTADOR")
        sqlText.AppendLine("      ,NSU_HOST = @NSU_HOST")
        sqlText.AppendLine("      ,NSU_HOST_DIGITADO = @NSU_HOST_DIGITADO")
        sqlText.AppendLine("      ,NSU_HOST_RECARGA = @NSU_HOST_RECARGA")
        sqlText.AppendLine("      ,NSU_SITEF = @NSU_SITEF")
        sqlText.AppendLine("      ,NSU_SITEF_RECARGA = @NSU_SITEF_RECARGA")
        sqlText.AppendLine("      ,NUM_PARC = @NUM_PARC")
        sqlText.AppendLine("      ,PAN_CARTAO_MASCARADO = @PAN_CARTAO_MASCARADO")
        sqlText.AppendLine("      ,REDE_AUT = @REDE_AUT")
        sqlText.AppendLine("      ,REENVIO = @REENVIO")
        sqlText.AppendLine("      ,SUB_NOME_FANTASIA = @SUB_NOME_FANTASIA")
        sqlText.AppendLine("      ,TERMINAL = @TERMINAL")
        sqlText.AppendLine("      ,TIPO_PARC = @TIPO_PARC")
        sqlText.AppendLine("      ,TIPO_TRN = @TIPO_TRN")
        sqlText.AppendLine("      ,VALOR = @VALOR")
        sqlText.AppendLine("      ,VENCIMENTO_CARTAO = @VENCIMENTO_CARTAO")
        sqlText.AppendLine("      ,VLTROCO = @VLTROCO")
        ' If no row matches the key pair, the statement changes nothing and raises no error. The
        ' caller can tell only from the affected-row count.
        sqlText.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlText.AppendLine("       And No_LogSitefPos = @No_LogSitefPos")

        Return sqlText.ToString()
    End Function

    ''' <summary>
    ''' Both keys are required here, unlike the selects, where a 0 key drops its filter.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' At most the rows matching both keys are deleted, and a pair that matches nothing deletes
        ' nothing without error. The parameter names match those in the insert and update.
        Dim sqlText As New StringBuilder

        sqlText.AppendLine("DELETE ")
        sqlText.AppendLine("FROM   LogSitefPos")
        sqlText.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlText.AppendLine("       And No_LogSitefPos = @No_LogSitefPos")

        Return sqlText.ToString()
    End Function

    ''' <summary>
    ''' An empty DsIdentificacao adds no filter. In Visual Basic, Nothing compares equal to
    ''' String.Empty, so a Nothing value also adds no filter.
    ''' </summary>
    Friend Shared Function _existeTransacaoPosSitefSQL(ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificacao As String) As String
        ' Only Cd_PessoaUsuaria and Ds_Identificacao are selected, so the result can show whether
        ' matching rows exist but carries no other data. Trace with CdPessoaUsuaria 0 and
        ' DsIdentificacao "ABC": the first block is skipped, and the second writes WHERE
        ' TransacaoPosSitef.Ds_Identificacao =@DsIdentificacao.
        Dim sqlText As New StringBuilder

        sqlText.AppendLine("SELECT ")
        sqlText.AppendLine("       TransacaoPosSitef.Cd_PessoaUsuaria,")
        sqlText.AppendLine("       TransacaoPosSitef.Ds_Identificacao")
        sqlText.AppendLine("FROM   TransacaoPosSitef")

        Dim exibeAnd As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not (exibeAnd) Then
                sqlText.AppendLine("WHERE    ")
                exibeAnd = True
            Else
                sqlText.AppendLine("         And ")
            End If
            ' The filter parameters here are @CdPessoaUsuaria and @DsIdentificacao.
            ' _obterTransacaoPosSitefSQL uses the underscored names for the same columns.
            sqlText.AppendLine("TransacaoPosSitef.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        End If
        ' The comparison is exact, not trimmed, so a string of one space counts as non-empty and
        ' adds the filter with that space as its value.
        If DsIdentificacao <> String.Empty Then
            If Not (exibeAnd) Then
                sqlText.AppendLine("WHERE    ")
                exibeAnd = True
            Else
                sqlText.AppendLine("         And ")
            End If
            sqlText.AppendLine("TransacaoPosSitef.Ds_Identificacao =@DsIdentificacao")
        End If

        Return sqlText.ToString()
    End Function
    Friend Shared Function _obterTransacaoPosSitefSQL(ByVal CdPessoaUsuaria As Int32, ByVal DsIdentificacao As String) As String
        Dim sqlText As New StringBuilder

        ' The 14 columns listed here match the columns the insert can write, apart from
        ' Ic_Sincronizado, which is set only by the update and is not read back here.
        sqlText.AppendLine("Select Cd_PessoaUsuaria")
        sqlText.AppendLine("      ,Ds_Identificacao")
        sqlText.AppendLine("      ,Cd_Abastecimento")
        sqlText.AppendLine("      ,Cd_Caixa")
        sqlText.AppendLine("      ,Cd_Funcionario")
        sqlText.AppendLine("      ,Cd_TipoRecebimento")
        sqlText.AppendLine("      ,Nm_TipoRecebimento")
        sqlText.AppendLine("      ,TERMINAL")
        sqlText.AppendLine("      ,NUMERO_SERIE")
        sqlText.AppendLine("      ,VERSAO_APL")
        sqlText.AppendLine("      ,MODALIDADE_APL")
        sqlText.AppendLine("      ,No_Andamento")
        sqlText.AppendLine("      ,No_TransacaoTEF")
        sqlText.AppendLine("      ,Cd_ResgateFidelidadeAdministradora")
        sqlText.AppendLine("FROM   TransacaoPosSitef")
        ' Both filters are always present, so a 0 key or empty identifier still filters on that
        ' value instead of dropping the condition.
        sqlText.AppendLine("Where  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlText.AppendLine("       And Ds_Identificacao =@Ds_Identificacao")


        Return sqlText.ToString()
    End Function

    ''' <summary>
    ''' Each optional column appears only when its value differs from the default. For Int32,
    ''' Nothing is 0, so a real value of 0 is left out. For a String, &lt;&gt; Nothing is true only
    ''' when the string is non-empty, so both "" and Nothing are left out. Omitted columns take
    ''' whatever the table gives them on insert. Cd_PessoaUsuaria, Ds_Identificacao and No_Andamento
    ''' are always inserted, even when NoAndamento is 0.
    ''' </summary>
    Friend Shared Function _consultarTransacaoPosSitefSqlInsert(ByVal CdPessoaUsuaria As Int32, ByVal DsIdentificacao As String, NoAndamento As Int32,
                                                                Optional CdAbastecimento As Int32 = Nothing, Optional CdCaixa As Int32 = Nothing, Optional CdFuncionario As Int32 = Nothing, Optional CdTipoRecebimento As Int32 = Nothing,
                                                                Optional NmTipoRecebimento As String = "", Optional TERMINAL As String = "", Optional NUMEROSERIE As String = "", Optional VERSAOAPL As String = "",
                                                                Optional MODALIDADEAPL As String = "", Optional NoTransacaoTEF As Int32 = Nothing, Optional CdResgateFidelidadeAdministradora As Int32 = Nothing) As String
        ' Trace with CdCaixa 9, TERMINAL "T1" and all other optional arguments left at their
        ' defaults. The column list becomes Cd_PessoaUsuaria, Cd_Caixa, TERMINAL,
        ' Ds_Identificacao, No_Andamento. The VALUES list becomes @Cd_PessoaUsuaria, @Cd_Caixa,
        ' @TERMINAL, @Ds_Identificacao, @No_Andamento.
        Dim sqlText As New StringBuilder


        sqlText.AppendLine("INSERT INTO TransacaoPosSitef")
        sqlText.AppendLine("           (Cd_PessoaUsuaria")
        ' Each condition here must be repeated with the same test and in the same position in the
        ' VALUES block below. Otherwise the column and value counts, or their pairing, no longer
        ' match.
        If CdAbastecimento <> Nothing Then sqlText.AppendLine("           ,Cd_Abastecimento")
        If CdCaixa <> Nothing Then sqlText.AppendLine("           ,Cd_Caixa")
        If CdFuncionario <> Nothing Then sqlText.AppendLine("           ,Cd_Funcionario")
        If CdTipoRecebimento <> Nothing Then sqlText.AppendLine("           ,Cd_TipoRecebimento")
        If NmTipoRecebimento <> Nothing Then sqlText.AppendLine("           ,Nm_TipoRecebimento")
        If TERMINAL <> Nothing Then sqlText.AppendLine("           ,TERMINAL")
        ' The argument NUMEROSERIE maps to the column NUMERO_SERIE and the placeholder
        ' @NUMERO_SERIE, and VERSAOAPL and MODALIDADEAPL follow the same pattern. The caller must
        ' bind the underscored names.
        If NUMEROSERIE <> Nothing Then sqlText.AppendLine("           ,NUMERO_SERIE")
        If VERSAOAPL <> Nothing Then sqlText.AppendLine("           ,VERSAO_APL")
        If MODALIDADEAPL <> Nothing Then sqlText.AppendLine("           ,MODALIDADE_APL")
        If NoTransacaoTEF <> Nothing Then sqlText.AppendLine("           ,No_TransacaoTEF")
        If CdResgateFidelidadeAdministradora <> Nothing Then sqlText.AppendLine("           ,Cd_ResgateFidelidadeAdministradora")
        ' Ds_Identificacao and No_Andamento come last so the optional columns above can be placed
        ' between the first and last fixed columns, each with a leading comma.
        sqlText.AppendLine("           ,Ds_Identificacao")
        sqlText.AppendLine("           ,No_Andamento)")
        ' The argument values never enter the text. The caller must bind a parameter for each
        ' placeholder emitted, so it has to apply the same presence tests when adding parameters.
        sqlText.AppendLine("VALUES")
        sqlText.AppendLine("           (@Cd_PessoaUsuaria")
        If CdAbastecimento <> Nothing Then sqlText.AppendLine("           ,@Cd_Abastecimento")
        If CdCaixa <> Nothing Then sqlText.AppendLine("           ,@Cd_Caixa")
        If CdFuncionario <> Nothing Then sqlText.AppendLine("           ,@Cd_Funcionario")
        If CdTipoRecebimento <> Nothing Then sqlText.AppendLine("           ,@Cd_TipoRecebimento")
        If NmTipoRecebimento <> Nothing Then sqlText.AppendLine("           ,@Nm_TipoRecebimento")
        If TERMINAL <> Nothing Then sqlText.AppendLine("           ,@TERMINAL")
        If NUMEROSERIE <> Nothing Then sqlText.AppendLine("           ,@NUMERO_SERIE")
        If VERSAOAPL <> Nothing Then sqlText.AppendLine("           ,@VERSAO_APL")
        If MODALIDADEAPL <> Nothing Then sqlText.AppendLine("           ,@MODALIDADE_APL")
        If NoTransacaoTEF <> Nothing Then sqlText.AppendLine("           ,@No_TransacaoTEF")
        If CdResgateFidelidadeAdministradora <> Nothing Then sqlText.AppendLine("           ,@Cd_ResgateFidelidadeAdministradora")
        ' These two placeholders close the list in the same order as the column list above,
        ' Ds_Identificacao before No_Andamento.
        sqlText.AppendLine("           ,@Ds_Identificacao")
        sqlText.AppendLine("           ,@No_Andamento)")


        Return sqlText.ToString()
    End Function

    ''' <summary>
    ''' The same presence rules as the insert apply. A 0 or empty argument leaves its column
    ''' unchanged, so this statement cannot clear a column to 0 or empty. Unlike the insert,
    ''' No_Andamento is skipped when NoAndamento is 0.
    ''' </summary>
    Friend Shared Function _consultarTransacaoPosSitefSqlUpDate(ByVal CdPessoaUsuaria As Int32, ByVal DsIdentificacao As String, NoAndamento As Int32, Optional CdAbastecimento As Int32 = Nothing, Optional CdCaixa As Int32 = Nothing, Optional CdFuncionario As Int32 = Nothing, Optional CdTipoRecebimento As Int32 = Nothing,
                                                                    Optional NmTipoRecebimento As String = "", Optional TERMINAL As String = "", Optional NUMEROSERIE As String = "", Optional VERSAOAPL As String = "",
                                                                    Optional MODALIDADEAPL As String = "", Optional NoTransacaoTEF As Int32 = Nothing, Optional CdResgateFidelidadeAdministradora As Int32 = Nothing) As String


        ' Trace with NoAndamento 2 and every optional argument at its default. The text becomes
        ' SET Ic_Sincronizado = 1, then No_Andamento=@No_Andamento, then the WHERE on both keys.
        Dim sqlText As New StringBuilder
        sqlText.AppendLine("UPDATE TransacaoPosSitef")
        ' This assignment is always written. That keeps SET non-empty and makes each optional line
        ' valid with its leading comma, even when no optional value is given.
        sqlText.AppendLine("SET    Ic_Sincronizado = 1")
        ' Each optional assignment is emitted independently. Unlike the insert, no paired list has
        ' to stay aligned, so the order of these lines does not affect the result.
        If CdAbastecimento <> Nothing Then sqlText.AppendLine("           ,Cd_Abastecimento=@Cd_Abastecimento")
        If CdCaixa <> Nothing Then sqlText.AppendLine("           ,Cd_Caixa=@Cd_Caixa")
        If CdFuncionario <> Nothing Then sqlText.AppendLine("           ,Cd_Funcionario=@Cd_Funcionario")
        If CdTipoRecebimento <> Nothing Then sqlText.AppendLine("           ,Cd_TipoRecebimento=@Cd_TipoRecebimento")
        If NmTipoRecebimento <> Nothing Then sqlText.AppendLine("           ,Nm_TipoRecebimento=@Nm_TipoRecebimento")
        If TERMINAL <> Nothing Then sqlText.AppendLine("           ,TERMINAL=@TERMINAL")
        If NUMEROSERIE <> Nothing Then sqlText.AppendLine("           ,NUMERO_SERIE=@NUMERO_SERIE")
        If VERSAOAPL <> Nothing Then sqlText.AppendLine("           ,VERSAO_APL=@VERSAO_APL")
        If MODALIDADEAPL <> Nothing Then sqlText.AppendLine("           ,MODALIDADE_APL=@MODALIDADE_APL")
        ' This test sits between MODALIDADE_APL and No_TransacaoTEF, while the insert places
        ' No_Andamento last. Order within SET makes no difference to the outcome.
        If NoAndamento <> Nothing Then sqlText.AppendLine("           ,No_Andamento=@No_Andamento")
        If NoTransacaoTEF <> Nothing Then sqlText.AppendLine("           ,No_TransacaoTEF=@No_TransacaoTEF")
        If CdResgateFidelidadeAdministradora <> Nothing Then sqlText.AppendLine("           ,Cd_ResgateFidelidadeAdministradora=@Cd_ResgateFidelidadeAdministradora")
        ' Both keys are always required and bound as @Cd_PessoaUsuaria and @Ds_Identificacao, so
        ' at most the rows matching that pair are changed.
        sqlText.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlText.AppendLine("       And Ds_Identificacao = @Ds_Identificacao")

        Return sqlText.ToString()
    End Function
    Friend Shared Function _consultarSQLDeleteTransacaoPosSitef() As String
        Dim sqlText As New StringBuilder

        sqlText.AppendLine("DELETE ")
        sqlText.AppendLine("FROM   TransacaoPosSitef")
        ' Both conditions are always present. A key pair that matches no row deletes nothing and
        ' raises no error.
        sqlText.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlText.AppendLine("       And Ds_Identificacao = @DsIdentificacao")

        Return sqlText.ToString()
    End Function

    Friend Shared Function _excluirTransacaoPosSitefSQL(ByVal CdPessoaUsuaria As Int32, ByVal DsIdentificacao As String) As String
        Dim sqlText As New StringBuilder

        sqlText.AppendLine("DELETE ")
        sqlText.AppendLine("FROM   TransacaoPosSitef")
        ' The key values appear only as placeholders, so the caller must bind them before
        ' execution, just as with the other delete.
        sqlText.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlText.AppendLine("       And Ds_Identificacao = @DsIdentificacao")

        Return sqlText.ToString()
    End Function

End Class
