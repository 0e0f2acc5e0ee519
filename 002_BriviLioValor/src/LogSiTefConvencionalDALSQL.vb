' Builds the SQL text for reading, writing, deleting and numbering rows of the
' LogSiTefConvencional table; no method opens a connection or runs anything, and each one only
' returns a string whose @ names the caller must bind before executing it. The read builders share
' one column list and one optional filter on Cd_PessoaUsuaria and No_LogSitefConvencional, where a
' zero key drops that condition. Two of them add BINARY_CHECKSUM(*) as No_CheckSum, so a row's
' version can be compared later through the checksum-only query. Insert takes every column, key
' included, as a parameter, while update and delete address one row by the key pair.
Option Explicit On
Option Strict On

Imports System.Text
Imports System.Data.Common

Class LogSiTefConvencionalDALSQL

#Region "Propriedades"

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Retorna o SQL responsável por manter a sincronização de IDs no uso do Windows.
    ''' 
    ''' Está sintaxe não pode ser alterada.
    ''' 
    ''' Qualquer alteração aqui, deve ser feita em "ObterNoSequencial".
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' Returns two statements in one batch: a SELECT that reads the counter row for
        ' No_LogSitefConvencional and an UPDATE that advances it. Because the SELECT runs first,
        ' the caller receives the value as it stood before the increment, and the stored counter
        ' is left one ahead for the next call.
        Dim stbSQL As StringBuilder

        stbSQL = New StringBuilder
        ' The number is built as text, not by arithmetic: both integers are turned into Varchar,
        ' concatenated, and the result is converted back to integer, so Parametro.No_BD becomes
        ' the trailing digits. For example, No_Sequencial 41 and No_BD 3 give '41' + '3' = '413',
        ' read as 413, and after the increment the next call yields 423. With No_BD 12 the same
        ' counter gives 4112, so the digit count of No_BD sets the width of the suffix. If the
        ' joined digits exceed the integer range (above 2147483647), the conversion raises an
        ' error instead of wrapping.
        stbSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' The comma join has no join condition, so each counter row is paired with every Parametro
        ' row. The single value the caller expects depends on Parametro holding exactly one row.
        stbSQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        ' Nm_Atributo picks which counter in SequenciadorGeral is read. The UPDATE below filters
        ' on the same literal, and the two must stay identical, or the value read and the value
        ' advanced would belong to different counters.
        stbSQL.AppendLine("WHERE  Nm_Atributo = 'No_LogSitefConvencional'")

        'Acerta o último ID.
        stbSQL.AppendLine("UPDATE SequenciadorGeral ")
        ' Advancing by exactly 1 after the read keeps consecutive calls distinct for the same
        ' No_BD: counters 41 then 42 produce 413 then 423. Moving this UPDATE above the SELECT
        ' would hand the caller the already advanced value, and the value stored before would
        ' never be returned.
        stbSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        stbSQL.AppendLine("WHERE  Nm_Atributo = 'No_LogSitefConvencional'")
        ' AppendLine ends every piece with a line break, which is the only separator between the
        ' SELECT and the UPDATE; SQL Server accepts both in one batch without a semicolon. The
        ' UPDATE yields only a row count, so the SELECT's result set is the only one returned.
        Return stbSQL.ToString
    End Function

    ''' <summary>
    ''' Retorna o SQL responsável por pesquisar um objeto específico.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLogSitefConvencional As Integer = 0) As String
        ' Builds the full-row query with an optional filter: each non-zero key adds one equality
        ' against a named parameter, and a zero key, the default for both, adds nothing. With both
        ' at zero no WHERE is written and every row in the table comes back. With CdPessoaUsuaria
        ' 5 and NoLogSitefConvencional 0, the text ends in WHERE followed by
        ' LogSiTefConvencional.Cd_PessoaUsuaria=@CdPessoaUsuaria. The key values never enter the
        ' text, so the caller must still bind @CdPessoaUsuaria and @NoLogSitefConvencional for
        ' whichever conditions were emitted.
        Dim stbSQL As StringBuilder
        ' Starts False by the Boolean default and turns True once WHERE has been written, so a
        ' later condition is joined with And rather than opening a second WHERE.
        Dim blnAdicionouAnd As Boolean

        stbSQL = New StringBuilder

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       LogSiTefConvencional.C000_Header,")
        stbSQL.AppendLine("       LogSiTefConvencional.C001_Identificacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C002_RegistroFiscalVinculado,")
        stbSQL.AppendLine("       LogSiTefConvencional.C003_Valor,")
        stbSQL.AppendLine("       LogSiTefConvencional.C004_Moeda,")
        stbSQL.AppendLine("       LogSiTefConvencional.C005_Cmc7,")
        stbSQL.AppendLine("       LogSiTefConvencional.C006_TipoPessoa,")
        stbSQL.AppendLine("       LogSiTefConvencional.C007_DocumentoPessoa,")
        stbSQL.AppendLine("       LogSiTefConvencional.C008_DataDoCheque,")
        stbSQL.AppendLine("       LogSiTefConvencional.C009_StatusTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_BinCartao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_CodBandeira,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_CodRedeAutorizadora,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_Rede,")
        stbSQL.AppendLine("       LogSiTefConvencional.C011_TipoTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C012_NumeroTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C013_CodigoAutorizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C015_DataTransacaoHost,")
        stbSQL.AppendLine("       LogSiTefConvencional.C017_TipoParcelamento,")
        stbSQL.AppendLine("       LogSiTefConvencional.C018_QuantidadeParcelas,")
        stbSQL.AppendLine("       LogSiTefConvencional.C019_DataParcelaTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C020_ValorParcela,")
        stbSQL.AppendLine("       LogSiTefConvencional.C022_DataTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C023_HoraTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C025_NumeroTransacaoCancelada,")
        stbSQL.AppendLine("       LogSiTefConvencional.C026_DataHoraTransacaoCancelada,")
        stbSQL.AppendLine("       LogSiTefConvencional.C027_Finalizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C030_TextoEspecialOperador,")
        stbSQL.AppendLine("       LogSiTefConvencional.C032_Autenticacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C033_Banco,")
        stbSQL.AppendLine("       LogSiTefConvencional.C034_Agencia,")
        stbSQL.AppendLine("       LogSiTefConvencional.C035_AgenciaDC,")
        stbSQL.AppendLine("       LogSiTefConvencional.C036_ContaCorrente,")
        stbSQL.AppendLine("       LogSiTefConvencional.C037_ContaCorrenteDC,")
        stbSQL.AppendLine("       LogSiTefConvencional.C038_NumeroDoCheque,")
        stbSQL.AppendLine("       LogSiTefConvencional.C039_NumeroDoChequeDC,")
        stbSQL.AppendLine("       LogSiTefConvencional.C040_DataExpiraPreAutorizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C042_CodCompensacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C043_NumeroTransacaoSitef,")
        stbSQL.AppendLine("       LogSiTefConvencional.C047_CodResposta,")
        stbSQL.AppendLine("       LogSiTefConvencional.C051_CodRespostaExtendido,")
        stbSQL.AppendLine("       LogSiTefConvencional.C150_CodEstabelecimento,")
        stbSQL.AppendLine("       LogSiTefConvencional.C170_NumeroTransacaoHost,")
        stbSQL.AppendLine("       LogSiTefConvencional.C171_NumeroTransacaoSitef,")
        stbSQL.AppendLine("       LogSiTefConvencional.C172_CodAutorizacaoHost,")
        stbSQL.AppendLine("       LogSiTefConvencional.C173_NomeProdutoRede,")
        stbSQL.AppendLine("       LogSiTefConvencional.C174_CodRedeAutorizadora,")
        stbSQL.AppendLine("       LogSiTefConvencional.C204_DataEmissaoCupom,")
        stbSQL.AppendLine("       LogSiTefConvencional.C204_NumeroCupom,")
        stbSQL.AppendLine("       LogSiTefConvencional.C210_HoraCupomFiscal,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_CodProduto,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_LitrosCombustivel,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_MatriculaMotorista,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_Placa,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_Quilometragem,")
        stbSQL.AppendLine("       LogSiTefConvencional.C400_ChaveDeAcesso,")
        stbSQL.AppendLine("       LogSiTefConvencional.C806_IcPermiteParcelamento,")
        stbSQL.AppendLine("       LogSiTefConvencional.Cd_PessoaUsuaria,")
        stbSQL.AppendLine("       LogSiTefConvencional.Ic_Sincronizado,")
        stbSQL.AppendLine("       LogSiTefConvencional.No_BDFezAtualizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.No_LogSitefConvencional,")
        stbSQL.AppendLine("       LogSiTefConvencional.No_TransacaoTEF,")
        ' BINARY_CHECKSUM(*) is computed over all columns of the LogSiTefConvencional row and
        ' returned as No_CheckSum. A change to the row's data normally changes it, though
        ' different contents can share one value. _obterNoCheckSumSQLSelect evaluates the same
        ' expression under the same filter, so for an unchanged row both queries return the same
        ' number.
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   LogSiTefConvencional")
        ' Zero is the sentinel for no filter, so a real key value of 0 can never be searched for
        ' through this builder.
        If CdPessoaUsuaria <> 0 Then
            If Not blnAdicionouAnd Then
                ' WHERE and its condition land on separate lines because each AppendLine adds a
                ' line break. SQL treats the break as whitespace, so the result still reads as
                ' WHERE followed by the condition.
                stbSQL.AppendLine("WHERE    ")
                blnAdicionouAnd = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("LogSiTefConvencional.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' This condition is judged on its own. With both keys non-zero, the flag set above sends
        ' it through the And branch, giving WHERE Cd_PessoaUsuaria=... And
        ' No_LogSitefConvencional=.... With only this key non-zero, it opens the WHERE itself.
        If NoLogSitefConvencional <> 0 Then
            If Not blnAdicionouAnd Then
                stbSQL.AppendLine("WHERE    ")
                blnAdicionouAnd = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("LogSiTefConvencional.No_LogSitefConvencional=@NoLogSitefConvencional")
        End If
        Return stbSQL.ToString
    End Function

    ''' <summary>
    ''' Retorna o SQL responsável por pesquisar um objeto específico.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoLogSitefConvencional As Int32) As String
        ' Produces exactly the same text as _consultarSQLSelect for the same two values, including
        ' the checksum column. Here both keys must be passed, though either may still be zero to
        ' drop its condition. The ByRef parameters are only read, so the caller's variables are
        ' left as they were.
        Dim stbSQL As StringBuilder
        Dim blnAdicionouAnd As Boolean

        stbSQL = New StringBuilder

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       LogSiTefConvencional.C000_Header,")
        stbSQL.AppendLine("       LogSiTefConvencional.C001_Identificacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C002_RegistroFiscalVinculado,")
        stbSQL.AppendLine("       LogSiTefConvencional.C003_Valor,")
        stbSQL.AppendLine("       LogSiTefConvencional.C004_Moeda,")
        stbSQL.AppendLine("       LogSiTefConvencional.C005_Cmc7,")
        stbSQL.AppendLine("       LogSiTefConvencional.C006_TipoPessoa,")
        stbSQL.AppendLine("       LogSiTefConvencional.C007_DocumentoPessoa,")
        stbSQL.AppendLine("       LogSiTefConvencional.C008_DataDoCheque,")
        stbSQL.AppendLine("       LogSiTefConvencional.C009_StatusTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_BinCartao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_CodBandeira,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_CodRedeAutorizadora,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_Rede,")
        stbSQL.AppendLine("       LogSiTefConvencional.C011_TipoTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C012_NumeroTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C013_CodigoAutorizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C015_DataTransacaoHost,")
        stbSQL.AppendLine("       LogSiTefConvencional.C017_TipoParcelamento,")
        stbSQL.AppendLine("       LogSiTefConvencional.C018_QuantidadeParcelas,")
        stbSQL.AppendLine("       LogSiTefConvencional.C019_DataParcelaTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C020_ValorParcela,")
        stbSQL.AppendLine("       LogSiTefConvencional.C022_DataTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C023_HoraTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C025_NumeroTransacaoCancelada,")
        stbSQL.AppendLine("       LogSiTefConvencional.C026_DataHoraTransacaoCancelada,")
        stbSQL.AppendLine("       LogSiTefConvencional.C027_Finalizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C030_TextoEspecialOperador,")
        stbSQL.AppendLine("       LogSiTefConvencional.C032_Autenticacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C033_Banco,")
        stbSQL.AppendLine("       LogSiTefConvencional.C034_Agencia,")
        stbSQL.AppendLine("       LogSiTefConvencional.C035_AgenciaDC,")
        stbSQL.AppendLine("       LogSiTefConvencional.C036_ContaCorrente,")
        stbSQL.AppendLine("       LogSiTefConvencional.C037_ContaCorrenteDC,")
        stbSQL.AppendLine("       LogSiTefConvencional.C038_NumeroDoCheque,")
        stbSQL.AppendLine("       LogSiTefConvencional.C039_NumeroDoChequeDC,")
        stbSQL.AppendLine("       LogSiTefConvencional.C040_DataExpiraPreAutorizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C042_CodCompensacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C043_NumeroTransacaoSitef,")
        stbSQL.AppendLine("       LogSiTefConvencional.C047_CodResposta,")
        stbSQL.AppendLine("       LogSiTefConvencional.C051_CodRespostaExtendido,")
        stbSQL.AppendLine("       LogSiTefConvencional.C150_CodEstabelecimento,")
        stbSQL.AppendLine("       LogSiTefConvencional.C170_NumeroTransacaoHost,")
        stbSQL.AppendLine("       LogSiTefConvencional.C171_NumeroTransacaoSitef,")
        stbSQL.AppendLine("       LogSiTefConvencional.C172_CodAutorizacaoHost,")
        stbSQL.AppendLine("       LogSiTefConvencional.C173_NomeProdutoRede,")
        stbSQL.AppendLine("       LogSiTefConvencional.C174_CodRedeAutorizadora,")
        stbSQL.AppendLine("       LogSiTefConvencional.C204_DataEmissaoCupom,")
        stbSQL.AppendLine("       LogSiTefConvencional.C204_NumeroCupom,")
        stbSQL.AppendLine("       LogSiTefConvencional.C210_HoraCupomFiscal,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_CodProduto,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_LitrosCombustivel,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_MatriculaMotorista,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_Placa,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_Quilometragem,")
        stbSQL.AppendLine("       LogSiTefConvencional.C400_ChaveDeAcesso,")
        stbSQL.AppendLine("       LogSiTefConvencional.C806_IcPermiteParcelamento,")
        stbSQL.AppendLine("       LogSiTefConvencional.Cd_PessoaUsuaria,")
        stbSQL.AppendLine("       LogSiTefConvencional.Ic_Sincronizado,")
        stbSQL.AppendLine("       LogSiTefConvencional.No_BDFezAtualizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.No_LogSitefConvencional,")
        stbSQL.AppendLine("       LogSiTefConvencional.No_TransacaoTEF,")
        ' As in the other full-row query, the checksum closes the column list and is the last
        ' column of each row read. Because BINARY_CHECKSUM(*) covers every column of the table, a
        ' column added to the table changes the value even if it is not listed here.
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   LogSiTefConvencional")
        ' Both keys at zero leave the query unfiltered and return every row rather than one, so a
        ' caller wanting a single object has to pass at least one non-zero key.
        If CdPessoaUsuaria <> 0 Then
            If Not blnAdicionouAnd Then
                stbSQL.AppendLine("WHERE    ")
                blnAdicionouAnd = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("LogSiTefConvencional.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLogSitefConvencional <> 0 Then
            If Not blnAdicionouAnd Then
                stbSQL.AppendLine("WHERE    ")
                blnAdicionouAnd = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("LogSiTefConvencional.No_LogSitefConvencional=@NoLogSitefConvencional")
        End If
        Return stbSQL.ToString
    End Function

    ''' <summary>
    ''' Retorna o SQL responsável por verificar a existência de um objeto.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoLogSitefConvencional As Int32) As String
        ' Emits the same column list and filter as the two builders above, but without the
        ' checksum column. The statement returns rows, not a count or flag, so existence is
        ' decided from whether any row comes back. With both keys zero, any non-empty table
        ' returns rows.
        Dim stbSQL As StringBuilder
        Dim blnAdicionouAnd As Boolean

        stbSQL = New StringBuilder

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       LogSiTefConvencional.C000_Header,")
        stbSQL.AppendLine("       LogSiTefConvencional.C001_Identificacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C002_RegistroFiscalVinculado,")
        stbSQL.AppendLine("       LogSiTefConvencional.C003_Valor,")
        stbSQL.AppendLine("       LogSiTefConvencional.C004_Moeda,")
        stbSQL.AppendLine("       LogSiTefConvencional.C005_Cmc7,")
        stbSQL.AppendLine("       LogSiTefConvencional.C006_TipoPessoa,")
        stbSQL.AppendLine("       LogSiTefConvencional.C007_DocumentoPessoa,")
        stbSQL.AppendLine("       LogSiTefConvencional.C008_DataDoCheque,")
        stbSQL.AppendLine("       LogSiTefConvencional.C009_StatusTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_BinCartao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_CodBandeira,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_CodRedeAutorizadora,")
        stbSQL.AppendLine("       LogSiTefConvencional.C010_Rede,")
        stbSQL.AppendLine("       LogSiTefConvencional.C011_TipoTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C012_NumeroTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C013_CodigoAutorizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C015_DataTransacaoHost,")
        stbSQL.AppendLine("       LogSiTefConvencional.C017_TipoParcelamento,")
        stbSQL.AppendLine("       LogSiTefConvencional.C018_QuantidadeParcelas,")
        stbSQL.AppendLine("       LogSiTefConvencional.C019_DataParcelaTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C020_ValorParcela,")
        stbSQL.AppendLine("       LogSiTefConvencional.C022_DataTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C023_HoraTransacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C025_NumeroTransacaoCancelada,")
        stbSQL.AppendLine("       LogSiTefConvencional.C026_DataHoraTransacaoCancelada,")
        stbSQL.AppendLine("       LogSiTefConvencional.C027_Finalizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C030_TextoEspecialOperador,")
        stbSQL.AppendLine("       LogSiTefConvencional.C032_Autenticacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C033_Banco,")
        stbSQL.AppendLine("       LogSiTefConvencional.C034_Agencia,")
        stbSQL.AppendLine("       LogSiTefConvencional.C035_AgenciaDC,")
        stbSQL.AppendLine("       LogSiTefConvencional.C036_ContaCorrente,")
        stbSQL.AppendLine("       LogSiTefConvencional.C037_ContaCorrenteDC,")
        stbSQL.AppendLine("       LogSiTefConvencional.C038_NumeroDoCheque,")
        stbSQL.AppendLine("       LogSiTefConvencional.C039_NumeroDoChequeDC,")
        stbSQL.AppendLine("       LogSiTefConvencional.C040_DataExpiraPreAutorizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C042_CodCompensacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.C043_NumeroTransacaoSitef,")
        stbSQL.AppendLine("       LogSiTefConvencional.C047_CodResposta,")
        stbSQL.AppendLine("       LogSiTefConvencional.C051_CodRespostaExtendido,")
        stbSQL.AppendLine("       LogSiTefConvencional.C150_CodEstabelecimento,")
        stbSQL.AppendLine("       LogSiTefConvencional.C170_NumeroTransacaoHost,")
        stbSQL.AppendLine("       LogSiTefConvencional.C171_NumeroTransacaoSitef,")
        stbSQL.AppendLine("       LogSiTefConvencional.C172_CodAutorizacaoHost,")
        stbSQL.AppendLine("       LogSiTefConvencional.C173_NomeProdutoRede,")
        stbSQL.AppendLine("       LogSiTefConvencional.C174_CodRedeAutorizadora,")
        stbSQL.AppendLine("       LogSiTefConvencional.C204_DataEmissaoCupom,")
        stbSQL.AppendLine("       LogSiTefConvencional.C204_NumeroCupom,")
        stbSQL.AppendLine("       LogSiTefConvencional.C210_HoraCupomFiscal,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_CodProduto,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_LitrosCombustivel,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_MatriculaMotorista,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_Placa,")
        stbSQL.AppendLine("       LogSiTefConvencional.C250_Quilometragem,")
        stbSQL.AppendLine("       LogSiTefConvencional.C400_ChaveDeAcesso,")
        stbSQL.AppendLine("       LogSiTefConvencional.C806_IcPermiteParcelamento,")
        stbSQL.AppendLine("       LogSiTefConvencional.Cd_PessoaUsuaria,")
        stbSQL.AppendLine("       LogSiTefConvencional.Ic_Sincronizado,")
        stbSQL.AppendLine("       LogSiTefConvencional.No_BDFezAtualizacao,")
        stbSQL.AppendLine("       LogSiTefConvencional.No_LogSitefConvencional,")
        ' Last column of this list: it carries no trailing comma because no checksum follows, so
        ' adding a column after it means adding a comma here.
        stbSQL.AppendLine("       LogSiTefConvencional.No_TransacaoTEF")
        stbSQL.AppendLine("FROM   LogSiTefConvencional")
        ' Same zero-means-no-filter rule as the other builders. An existence check with
        ' CdPessoaUsuaria 0 and NoLogSitefConvencional 7 tests only the number 7, across every
        ' Cd_PessoaUsuaria.
        If CdPessoaUsuaria <> 0 Then
            If Not blnAdicionouAnd Then
                stbSQL.AppendLine("WHERE    ")
                blnAdicionouAnd = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("LogSiTefConvencional.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLogSitefConvencional <> 0 Then
            If Not blnAdicionouAnd Then
                stbSQL.AppendLine("WHERE    ")
                blnAdicionouAnd = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("LogSiTefConvencional.No_LogSitefConvencional=@NoLogSitefConvencional")
        End If
        Return stbSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum for the rows matched by the same optional key filter, one
    ''' No_CheckSum per row. Comparing it with the No_CheckSum read earlier by _consultarSQLSelect
    ''' or _obterSQLSelect shows whether the row has changed since, without fetching its columns
    ''' again. With both keys zero, it returns one checksum for every row in the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoLogSitefConvencional As Int32) As String
        Dim stbSQL As StringBuilder
        Dim blnAdicionouAnd As Boolean

        stbSQL = New StringBuilder

        stbSQL.AppendLine("SELECT ")
        ' The expression must match the one in the full-row queries, argument included. A checksum
        ' over a different column set gives values that cannot be compared with those read
        ' earlier.
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   LogSiTefConvencional")
        If CdPessoaUsuaria <> 0 Then
            If Not blnAdicionouAnd Then
                stbSQL.AppendLine("WHERE    ")
                blnAdicionouAnd = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("LogSiTefConvencional.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' The filter uses the same parameter names as the full-row reads, @CdPessoaUsuaria and
        ' @NoLogSitefConvencional, so the values bound for a read can be bound again unchanged
        ' here.
        If NoLogSitefConvencional <> 0 Then
            If Not blnAdicionouAnd Then
                stbSQL.AppendLine("WHERE    ")
                blnAdicionouAnd = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("LogSiTefConvencional.No_LogSitefConvencional=@NoLogSitefConvencional")
        End If
        Return stbSQL.ToString
    End Function

    ''' <summary>
    ''' Retorna o SQL responsável por realizar a inserção do objeto.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLInsert() As String
        ' Builds a single-row INSERT whose column list and VALUES list are in the same order, each
        ' value being a parameter named @ plus the column name. Adding a column means adding it at
        ' the same position in both lists and binding the matching parameter, or the statement is
        ' rejected for a count mismatch or an undeclared variable.
        Dim stbSQL As StringBuilder

        stbSQL = New StringBuilder

        stbSQL.AppendLine("INSERT INTO LogSiTefConvencional")
        stbSQL.AppendLine("           (C000_Header")
        stbSQL.AppendLine("           ,C001_Identificacao")
        stbSQL.AppendLine("           ,C002_RegistroFiscalVinculado")
        stbSQL.AppendLine("           ,C003_Valor")
        stbSQL.AppendLine("           ,C004_Moeda")
        stbSQL.AppendLine("           ,C005_Cmc7")
        stbSQL.AppendLine("           ,C006_TipoPessoa")
        stbSQL.AppendLine("           ,C007_DocumentoPessoa")
        stbSQL.AppendLine("           ,C008_DataDoCheque")
        stbSQL.AppendLine("           ,C009_StatusTransacao")
        stbSQL.AppendLine("           ,C010_BinCartao")
        stbSQL.AppendLine("           ,C010_CodBandeira")
        stbSQL.AppendLine("           ,C010_CodRedeAutorizadora")
        stbSQL.AppendLine("           ,C010_Rede")
        stbSQL.AppendLine("           ,C011_TipoTransacao")
        stbSQL.AppendLine("           ,C012_NumeroTransacao")
        stbSQL.AppendLine("           ,C013_CodigoAutorizacao")
        stbSQL.AppendLine("           ,C015_DataTransacaoHost")
        stbSQL.AppendLine("           ,C017_TipoParcelamento")
        stbSQL.AppendLine("           ,C018_QuantidadeParcelas")
        stbSQL.AppendLine("           ,C019_DataParcelaTransacao")
        stbSQL.AppendLine("           ,C020_ValorParcela")
        stbSQL.AppendLine("           ,C022_DataTransacao")
        stbSQL.AppendLine("           ,C023_HoraTransacao")
        stbSQL.AppendLine("           ,C025_NumeroTransacaoCancelada")
        stbSQL.AppendLine("           ,C026_DataHoraTransacaoCancelada")
        stbSQL.AppendLine("           ,C027_Finalizacao")
        stbSQL.AppendLine("           ,C030_TextoEspecialOperador")
        stbSQL.AppendLine("           ,C032_Autenticacao")
        stbSQL.AppendLine("           ,C033_Banco")
        stbSQL.AppendLine("           ,C034_Agencia")
        stbSQL.AppendLine("           ,C035_AgenciaDC")
        stbSQL.AppendLine("           ,C036_ContaCorrente")
        stbSQL.AppendLine("           ,C037_ContaCorrenteDC")
        stbSQL.AppendLine("           ,C038_NumeroDoCheque")
        stbSQL.AppendLine("           ,C039_NumeroDoChequeDC")
        stbSQL.AppendLine("           ,C040_DataExpiraPreAutorizacao")
        stbSQL.AppendLine("           ,C042_CodCompensacao")
        stbSQL.AppendLine("           ,C043_NumeroTransacaoSitef")
        stbSQL.AppendLine("           ,C047_CodResposta")
        stbSQL.AppendLine("           ,C051_CodRespostaExtendido")
        stbSQL.AppendLine("           ,C150_CodEstabelecimento")
        stbSQL.AppendLine("           ,C170_NumeroTransacaoHost")
        stbSQL.AppendLine("           ,C171_NumeroTransacaoSitef")
        stbSQL.AppendLine("           ,C172_CodAutorizacaoHost")
        stbSQL.AppendLine("           ,C173_NomeProdutoRede")
        stbSQL.AppendLine("           ,C174_CodRedeAutorizadora")
        stbSQL.AppendLine("           ,C204_DataEmissaoCupom")
        stbSQL.AppendLine("           ,C204_NumeroCupom")
        stbSQL.AppendLine("           ,C210_HoraCupomFiscal")
        stbSQL.AppendLine("           ,C250_CodProduto")
        stbSQL.AppendLine("           ,C250_LitrosCombustivel")
        stbSQL.AppendLine("           ,C250_MatriculaMotorista")
        stbSQL.AppendLine("           ,C250_Placa")
        stbSQL.AppendLine("           ,C250_Quilometragem")
        stbSQL.AppendLine("           ,C400_ChaveDeAcesso")
        stbSQL.AppendLine("           ,C806_IcPermiteParcelamento")
        stbSQL.AppendLine("           ,Cd_PessoaUsuaria")
        stbSQL.AppendLine("           ,Ic_Sincronizado")
        stbSQL.AppendLine("           ,No_BDFezAtualizacao")
        ' No_LogSitefConvencional is taken from a parameter like any other column. Nothing in this
        ' text generates it, so its value must be known before the statement runs.
        stbSQL.AppendLine("           ,No_LogSitefConvencional")
        stbSQL.AppendLine("           ,No_TransacaoTEF)")
        stbSQL.AppendLine("VALUES")
        ' Values are positional: the n-th entry here fills the n-th column listed above. The two
        ' lists must stay in the same order even though the parameters themselves are bound by
        ' name.
        stbSQL.AppendLine("           (@C000_Header")
        stbSQL.AppendLine("           ,@C001_Identificacao")
        stbSQL.AppendLine("           ,@C002_RegistroFiscalVinculado")
        stbSQL.AppendLine("           ,@C003_Valor")
        stbSQL.AppendLine("           ,@C004_Moeda")
        stbSQL.AppendLine("           ,@C005_Cmc7")
        stbSQL.AppendLine("           ,@C006_TipoPessoa")
        stbSQL.AppendLine("           ,@C007_DocumentoPessoa")
        stbSQL.AppendLine("           ,@C008_DataDoCheque")
        stbSQL.AppendLine("           ,@C009_StatusTransacao")
        stbSQL.AppendLine("           ,@C010_BinCartao")
        stbSQL.AppendLine("           ,@C010_CodBandeira")
        stbSQL.AppendLine("           ,@C010_CodRedeAutorizadora")
        stbSQL.AppendLine("           ,@C010_Rede")
        stbSQL.AppendLine("           ,@C011_TipoTransacao")
        stbSQL.AppendLine("           ,@C012_NumeroTransacao")
        stbSQL.AppendLine("           ,@C013_CodigoAutorizacao")
        stbSQL.AppendLine("           ,@C015_DataTransacaoHost")
        stbSQL.AppendLine("           ,@C017_TipoParcelamento")
        stbSQL.AppendLine("           ,@C018_QuantidadeParcelas")
        stbSQL.AppendLine("           ,@C019_DataParcelaTransacao")
        stbSQL.AppendLine("           ,@C020_ValorParcela")
        stbSQL.AppendLine("           ,@C022_DataTransacao")
        stbSQL.AppendLine("           ,@C023_HoraTransacao")
        stbSQL.AppendLine("           ,@C025_NumeroTransacaoCancelada")
        stbSQL.AppendLine("           ,@C026_DataHoraTransacaoCancelada")
        stbSQL.AppendLine("           ,@C027_Finalizacao")
        stbSQL.AppendLine("           ,@C030_TextoEspecialOperador")
        stbSQL.AppendLine("           ,@C032_Autenticacao")
        stbSQL.AppendLine("           ,@C033_Banco")
        stbSQL.AppendLine("           ,@C034_Agencia")
        stbSQL.AppendLine("           ,@C035_AgenciaDC")
        stbSQL.AppendLine("           ,@C036_ContaCorrente")
        stbSQL.AppendLine("           ,@C037_ContaCorrenteDC")
        stbSQL.AppendLine("           ,@C038_NumeroDoCheque")
        stbSQL.AppendLine("           ,@C039_NumeroDoChequeDC")
        stbSQL.AppendLine("           ,@C040_DataExpiraPreAutorizacao")
        stbSQL.AppendLine("           ,@C042_CodCompensacao")
        stbSQL.AppendLine("           ,@C043_NumeroTransacaoSitef")
        stbSQL.AppendLine("           ,@C047_CodResposta")
        stbSQL.AppendLine("           ,@C051_CodRespostaExtendido")
        stbSQL.AppendLine("           ,@C150_CodEstabelecimento")
        stbSQL.AppendLine("           ,@C170_NumeroTransacaoHost")
        stbSQL.AppendLine("           ,@C171_NumeroTransacaoSitef")
        stbSQL.AppendLine("           ,@C172_CodAutorizacaoHost")
        stbSQL.AppendLine("           ,@C173_NomeProdutoRede")
        stbSQL.AppendLine("           ,@C174_CodRedeAutorizadora")
        stbSQL.AppendLine("           ,@C204_DataEmissaoCupom")
        stbSQL.AppendLine("           ,@C204_NumeroCupom")
        stbSQL.AppendLine("           ,@C210_HoraCupomFiscal")
        stbSQL.AppendLine("           ,@C250_CodProduto")
        stbSQL.AppendLine("           ,@C250_LitrosCombustivel")
        stbSQL.AppendLine("           ,@C250_MatriculaMotorista")
        stbSQL.AppendLine("           ,@C250_Placa")
        stbSQL.AppendLine("           ,@C250_Quilometragem")
        stbSQL.AppendLine("           ,@C400_ChaveDeAcesso")
        stbSQL.AppendLine("           ,@C806_IcPermiteParcelamento")
        stbSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        stbSQL.AppendLine("           ,@Ic_Sincronizado")
        stbSQL.AppendLine("           ,@No_BDFezAtualizacao")
        stbSQL.AppendLine("           ,@No_LogSitefConvencional")
        stbSQL.AppendLine("           ,@No_TransacaoTEF)")
        Return stbSQL.ToString
    End Function

    ''' <summary>
    ''' Retorna o SQL responsável por realizar a alteração do objeto.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Rewrites every non-key column of one row from parameters named like the columns.
        ' Cd_PessoaUsuaria and No_LogSitefConvencional are absent from SET and appear only in the
        ' WHERE, so an update never changes which row it is. The caller binds them as
        ' @Cd_PessoaUsuaria and @No_LogSitefConvencional to locate the row. If no row has that
        ' pair, nothing is changed and the statement raises no error.
        Dim stbSQL As StringBuilder

        stbSQL = New StringBuilder

        stbSQL.AppendLine("Update LogSiTefConvencional")
        ' Every column in SET is written, so the caller must bind all of these parameters with the
        ' row's full values. A column meant to stay unchanged still has to be passed with its
        ' existing value.
        stbSQL.AppendLine("SET    C000_Header = @C000_Header")
        stbSQL.AppendLine("      ,C001_Identificacao = @C001_Identificacao")
        stbSQL.AppendLine("      ,C002_RegistroFiscalVinculado = @C002_RegistroFiscalVinculado")
        stbSQL.AppendLine("      ,C003_Valor = @C003_Valor")
        stbSQL.AppendLine("      ,C004_Moeda = @C004_Moeda")
        stbSQL.AppendLine("      ,C005_Cmc7 = @C005_Cmc7")
        stbSQL.AppendLine("      ,C006_TipoPessoa = @C006_TipoPessoa")
        stbSQL.AppendLine("      ,C007_DocumentoPessoa = @C007_DocumentoPessoa")
        stbSQL.AppendLine("      ,C008_DataDoCheque = @C008_DataDoCheque")
        stbSQL.AppendLine("      ,C009_StatusTransacao = @C009_StatusTransacao")
        stbSQL.AppendLine("      ,C010_BinCartao = @C010_BinCartao")
        stbSQL.AppendLine("      ,C010_CodBandeira = @C010_CodBandeira")
        stbSQL.AppendLine("      ,C010_CodRedeAutorizadora = @C010_CodRedeAutorizadora")
        stbSQL.AppendLine("      ,C010_Rede = @C010_Rede")
        stbSQL.AppendLine("      ,C011_TipoTransacao = @C011_TipoTransacao")
        stbSQL.AppendLine("      ,C012_NumeroTransacao = @C012_NumeroTransacao")
        stbSQL.AppendLine("      ,C013_CodigoAutorizacao = @C013_CodigoAutorizacao")
        stbSQL.AppendLine("      ,C015_DataTransacaoHost = @C015_DataTransacaoHost")
        stbSQL.AppendLine("      ,C017_TipoParcelamento = @C017_TipoParcelamento")
        stbSQL.AppendLine("      ,C018_QuantidadeParcelas = @C018_QuantidadeParcelas")
        stbSQL.AppendLine("      ,C019_DataParcelaTransacao = @C019_DataParcelaTransacao")
        stbSQL.AppendLine("      ,C020_ValorParcela = @C020_ValorParcela")
        stbSQL.AppendLine("      ,C022_DataTransacao = @C022_DataTransacao")
        stbSQL.AppendLine("      ,C023_HoraTransacao = @C023_HoraTransacao")
        stbSQL.AppendLine("      ,C025_NumeroTransacaoCancelada = @C025_NumeroTransacaoCancelada")
        stbSQL.AppendLine("      ,C026_DataHoraTransacaoCancelada = @C026_DataHoraTransacaoCancelada")
        stbSQL.AppendLine("      ,C027_Finalizacao = @C027_Finalizacao")
        stbSQL.AppendLine("      ,C030_TextoEspecialOperador = @C030_TextoEspecialOperador")
        stbSQL.AppendLine("      ,C032_Autenticacao = @C032_Autenticacao")
        stbSQL.AppendLine("      ,C033_Banco = @C033_Banco")
        stbSQL.AppendLine("      ,C034_Agencia = @C034_Agencia")
        stbSQL.AppendLine("      ,C035_AgenciaDC = @C035_AgenciaDC")
        stbSQL.AppendLine("      ,C036_ContaCorrente = @C036_ContaCorrente")
        stbSQL.AppendLine("      ,C037_ContaCorrenteDC = @C037_ContaCorrenteDC")
        stbSQL.AppendLine("      ,C038_NumeroDoCheque = @C038_NumeroDoCheque")
        stbSQL.AppendLine("      ,C039_NumeroDoChequeDC = @C039_NumeroDoChequeDC")
        stbSQL.AppendLine("      ,C040_DataExpiraPreAutorizacao = @C040_DataExpiraPreAutorizacao")
        stbSQL.AppendLine("      ,C042_CodCompensacao = @C042_CodCompensacao")
        stbSQL.AppendLine("      ,C043_NumeroTransacaoSitef = @C043_NumeroTransacaoSitef")
        stbSQL.AppendLine("      ,C047_CodResposta = @C047_CodResposta")
        stbSQL.AppendLine("      ,C051_CodRespostaExtendido = @C051_CodRespostaExtendido")
        stbSQL.AppendLine("      ,C150_CodEstabelecimento = @C150_CodEstabelecimento")
        stbSQL.AppendLine("      ,C170_NumeroTransacaoHost = @C170_NumeroTransacaoHost")
        stbSQL.AppendLine("      ,C171_NumeroTransacaoSitef = @C171_NumeroTransacaoSitef")
        stbSQL.AppendLine("      ,C172_CodAutorizacaoHost = @C172_CodAutorizacaoHost")
        stbSQL.AppendLine("      ,C173_NomeProdutoRede = @C173_NomeProdutoRede")
        stbSQL.AppendLine("      ,C174_CodRedeAutorizadora = @C174_CodRedeAutorizadora")
        stbSQL.AppendLine("      ,C204_DataEmissaoCupom = @C204_DataEmissaoCupom")
        stbSQL.AppendLine("      ,C204_NumeroCupom = @C204_NumeroCupom")
        stbSQL.AppendLine("      ,C210_HoraCupomFiscal = @C210_HoraCupomFiscal")
        stbSQL.AppendLine("      ,C250_CodProduto = @C250_CodProduto")
        stbSQL.AppendLine("      ,C250_LitrosCombustivel = @C250_LitrosCombustivel")
        stbSQL.AppendLine("      ,C250_MatriculaMotorista = @C250_MatriculaMotorista")
        stbSQL.AppendLine("      ,C250_Placa = @C250_Placa")
        stbSQL.AppendLine("      ,C250_Quilometragem = @C250_Quilometragem")
        stbSQL.AppendLine("      ,C400_ChaveDeAcesso = @C400_ChaveDeAcesso")
        stbSQL.AppendLine("      ,C806_IcPermiteParcelamento = @C806_IcPermiteParcelamento")
        stbSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        stbSQL.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        stbSQL.AppendLine("      ,No_TransacaoTEF = @No_TransacaoTEF")
        ' Both keys are always required here, unlike in the read builders. There is no
        ' zero-skipping, so a zero key is compared literally and matches only a row whose key
        ' really is 0.
        stbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbSQL.AppendLine("       And No_LogSitefConvencional = @No_LogSitefConvencional")
        Return stbSQL.ToString
    End Function

    ''' <summary>
    ''' Retorna o SQL responsável por realizar a exclusão do objeto.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLDelete() As String
        ' Removes the row matching both keys. As in the update, both conditions are always
        ' present, so only rows with that exact pair can be deleted, and a pair with no row
        ' deletes nothing without error.
        Dim stbSQL As StringBuilder

        stbSQL = New StringBuilder

        stbSQL.AppendLine("DELETE ")
        stbSQL.AppendLine("FROM   LogSiTefConvencional")
        ' Parameter names here carry the underscore, matching the insert and update, not the
        ' @CdPessoaUsuaria form used by the read builders.
        stbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbSQL.AppendLine("       And No_LogSitefConvencional = @No_LogSitefConvencional")
        Return stbSQL.ToString
    End Function

#End Region

End Class
