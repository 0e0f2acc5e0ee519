' Builds SQL text for the ENTREGADOR table by string concatenation and runs it through the
' BancoDeDados passed into each method, using PostgreSQL sequence functions to produce new keys.
' Inserir, Alterar and Excluir only write, except that Inserir copies the new key back into the
' EntregadorBO. The read methods join ENTREGADOR to VWPESSOA and return an open DbDataReader,
' which the caller must close. Every read method returns the same column list under the same
' aliases, and EntregadorBP reads those aliases by name.
Imports Npgsql
Imports System.Text

Partial Public Class EntregadorDAL
    Implements IEntregadorDAL

    ''' <summary>
    ''' Inserts a row keyed by a sequence, then reads that key back with currval. Both statements go
    ''' through the same _BDados. On one connection, currval returns the value nextval produced in
    ''' that session, even while other sessions insert at the same time.
    ''' </summary>
    Public Sub Inserir(ByRef _BDados As BancoDeDados, ByRef EntregadorBO As EntregadorBO) Implements IEntregadorDAL.Inserir
        Try
            Dim strSqlC As New StringBuilder,
                strSqlC_sequence As New StringBuilder

            With strSqlC
                ' Only four columns are written; every other EntregadorBO property comes from
                ' VWPESSOA and is never stored here. Cd_PessoaUsuaria takes _BDados.CdSequencia
                ' rather than a value from the object, and Ic_Sincronizado always starts at 0.
                .Append("INSERT INTO ENTREGADOR 
                            (                                       
                                Cd_Entregador,
                                Cd_PessoaUsuaria,
                                Ic_Sincronizado,
                                Cd_Pessoa)
                        VALUES (")
                ' ModoHomologacao selects which of two sequences supplies the key, and the currval
                ' statement below must name the same sequence. Calling currval on a sequence not
                ' yet advanced by nextval in the session raises an error.
                If (_BDados.UsuarioVO.ModoHomologacao) Then
                    .Append("nextval('sq_cd_entregadorH'),")
                Else
                    .Append("nextval('sq_cd_entregador'),")
                End If
                ' Atributo Cd_PessoaUsuaria
                .Append(_BDados.CdSequencia & ",")
                ' Atributo Ic_Sincronizado
                .Append("0,")
                ' Atributo Cd_Pessoa
                .Append(EntregadorBO.CdPessoa & ")")

            End With

            strSqlC_sequence.Append("SELECT ")
            If (_BDados.UsuarioVO.ModoHomologacao) Then
                strSqlC_sequence.AppendFormat("currval('sq_cd_entregadorH') as currentval")
            Else
                strSqlC_sequence.AppendFormat("currval('sq_cd_entregador') as currentval")
            End If


            ' The insert must run before currval. The scalar result becomes CdEntregador on the
            ' object passed in, so the caller's object carries its new key after the call.
            _BDados.ExecutarManipulacao(CommandType.Text, strSqlC.ToString)
            EntregadorBO.CdEntregador = _BDados.ExecutarScalar(CommandType.Text, strSqlC_sequence.ToString)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites all four columns of the row whose Cd_Entregador equals the object's.
    ''' Cd_PessoaUsuaria is replaced with _BDados.CdSequencia, so a save under a different
    ''' BancoDeDados changes that column. Numeric values are concatenated without quotes.
    ''' </summary>
    Public Sub Alterar(ByRef _BDados As BancoDeDados, ByRef EntregadorBO As EntregadorBO) Implements IEntregadorDAL.Alterar
        Try
            Dim strSqlC As New StringBuilder

            ' Montagem do comando de atualização do registro de Entregador
            With strSqlC
                .Append("UPDATE ENTREGADOR SET ")
                ' Atributo Cd_Entregador
                .Append("Cd_Entregador =" & EntregadorBO.CdEntregador & ",")
                ' Atributo Cd_PessoaUsuaria
                .Append("Cd_PessoaUsuaria =" & _BDados.CdSequencia & ",")
                ' Atributo Ic_Sincronizado
                .Append("Ic_Sincronizado =" & EntregadorBO.IcSincronizado & ",")
                ' Atributo Cd_Pessoa
                .Append("Cd_Pessoa =" & EntregadorBO.CdPessoa & "")
                ' The key appears both in SET and in WHERE, so assigning it to itself leaves it
                ' unchanged.
                .Append(" WHERE" & _
                       " Cd_Entregador =" & EntregadorBO.CdEntregador & "")
            End With

            _BDados.ExecutarManipulacao(CommandType.Text, strSqlC.ToString)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by Cd_Entregador alone. For example, an object with CdEntregador 42 produces a WHERE
    ''' clause of Cd_Entregador =42.
    ''' </summary>
    Public Sub Excluir(ByRef _BDados As BancoDeDados, ByRef EntregadorBO As EntregadorBO) Implements IEntregadorDAL.Excluir
        Try

            Dim strSqlC As New StringBuilder

            strSqlC.Append("DELETE FROM ENTREGADOR WHERE" & _
                       " Cd_Entregador =" & EntregadorBO.CdEntregador & "")

            _BDados.ExecutarManipulacao(CommandType.Text, strSqlC.ToString)


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Implements IEntregadorDAL._consultar, so EntregadorBP's calls to EntregadorDAL._consultar
    ''' land here despite the different name.
    ''' </summary>
    Public Function Consultar(ByRef _BDados As BancoDeDados, Optional ByVal CdEntregador As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmEntregador As String = "") As System.Data.Common.DbDataReader Implements IEntregadorDAL._consultar

        Dim strSqlC As New StringBuilder

        With strSqlC
            .Append("SELECT")
            .Append(" ENTREGADOR.CD_ENTREGADOR,")
            .Append(" ENTREGADOR.CD_PESSOAUSUARIA,")
            .Append(" ENTREGADOR.IC_SINCRONIZADO,")
            .Append(" ENTREGADOR.CD_PESSOA,")
            .Append(" PESSOA.NM_PESSOA AS NM_ENTREGADOR,")
            .Append(" PESSOA.CD_CGCCPF AS CD_CGCCPF,")
            ' DS_ENDERECOBAIRRO is selected under three aliases (CD_EPCOB, CD_BAIRRO,
            ' CD_BAIRROCOB). DS_ENDERECOMUNICIPIO, DS_SIGLAUF and DS_CIDADECOB are repeated the
            ' same way, so the matching EntregadorBO properties load equal values.
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_EPCOB,")
            .Append(" PESSOA.DS_ENDERECO AS CD_EP,")
            .Append(" PESSOA.CD_IEST_RG AS CD_IESTRG,")
            .Append(" PESSOA.CD_TELEFONE AS CD_TELEFONE,")
            .Append(" PESSOA.NO_TIPOPESSOA AS NO_TIPOPESSOA,")
            .Append(" PESSOA.DT_CONSTITEMP AS DT_FUNDNASC,")
            .Append(" PESSOA.NM_FANTASIA AS NM_FANTASIA,")
            .Append(" PESSOA.NM_FILIACAO AS NM_FILIACAO,")
            .Append(" PESSOA.FL_ISSRETIDO AS FL_ISSRETIDO,")
            .Append(" PESSOA.NO_IMOVEL AS NO_IMOVEL,")
            .Append(" PESSOA.DS_ENDERECOCOMPL AS DS_COMPLEMENTOCOB,")
            .Append(" PESSOA.NO_IMOVELCOB AS NO_IMOVELCOB,")
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_BAIRRO,")
            .Append(" PESSOA.NM_LOGRADOURO AS NM_LOGRADOUROCOB,")
            .Append(" PESSOA.NM_LOGRADOUROCOB AS NM_LOGRADOURO,")
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_BAIRROCOB,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_CIDADECOB,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_UFCOB,")
            .Append(" PESSOA.CD_UF AS CD_UF,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_CIDADE,")
            .Append(" PESSOA.DT_INCLUSAO AS DT_INCLUSAO,")
            .Append(" PESSOA.CD_IMUNICIPAL AS CD_IMUNICIPAL,")
            .Append(" PESSOA.DS_ENDERECOCOMPL AS DS_COMPLEMENTO,")
            .Append(" PESSOA.NO_CHECKSUMPAF AS NO_CHECKSUMPAF,")
            .Append(" PESSOA.NM_GRUPOPESSOA AS NM_GRUPOCLIENTE,")
            .Append(" PESSOA.DS_SIGLAUF AS DS_SIGLAUF,")
            .Append(" PESSOA.DS_SIGLAUF AS DS_SIGLAUFCOB,")
            .Append(" PESSOA.DS_CIDADECOB AS NM_CIDADE,")
            .Append(" PESSOA.DS_CIDADECOB AS NM_CIDADECOB,")
            .Append(" PESSOA.NO_BAIRRO AS NM_BAIRRO,")
            .Append(" PESSOA.NO_BAIRROCOB AS NM_BAIRROCOB,")
            .Append(" PESSOA.CD_LOGR_TPLOGR AS CD_TIPOLOGRADOURO,")
            .Append(" PESSOA.CD_LOGRCOB_TPLOGRCOB AS CD_TIPOLOGRADOUROCOB,")
            .Append(" PESSOA.NO_CHECKSUM AS NO_CHECKSUM")
            .Append(" FROM ENTREGADOR ENTREGADOR")
            ' The LEFT OUTER JOIN keeps Entregador rows that have no matching VWPESSOA row. Their
            ' PESSOA columns come back NULL, and EntregadorBP turns those into String.Empty.
            .Append(" LEFT OUTER JOIN VWPESSOA PESSOA ON PESSOA.CD_PESSOA = ENTREGADOR.CD_PESSOA ")
            ' The 1=1 lets each optional filter below start with AND, whether or not an earlier
            ' filter was added.
            .Append(" WHERE 1=1 ")

            ' A value of 0 or an empty string means no filter. CdEntregador = 7 with the other
            ' arguments at their defaults adds only the CD_ENTREGADOR condition, and all defaults
            ' return every row.
            If CdEntregador <> 0 Then
                .Append(" AND ENTREGADOR.CD_ENTREGADOR " & gObterOperadorComparacao(CdEntregador) & gFormatarInteiro(CdEntregador))
            End If
            If CdPessoaUsuaria <> 0 Then
                .Append(" AND ENTREGADOR.CD_PESSOAUSUARIA " & gObterOperadorComparacao(CdPessoaUsuaria) & gFormatarInteiro(CdPessoaUsuaria))
            End If
            If CdCgcCpf <> String.Empty Then
                ' Text filters are wrapped in single quotes around the result of gFormatarTexto,
                ' while integer filters are inserted unquoted.
                .Append(" AND PESSOA.CD_CGCCPF " & gObterOperadorComparacao(CdCgcCpf) & " '" & gFormatarTexto(CdCgcCpf) & "'")
            End If
            If NmEntregador <> String.Empty Then
                .Append(" AND PESSOA.NM_PESSOA " & gObterOperadorComparacao(NmEntregador) & " '" & gFormatarTexto(NmEntregador) & "'")
            End If


            ' The fixed ordering means a caller that reads only the first row gets the lowest
            ' CD_ENTREGADOR among the matches.
            .Append(" ORDER BY ENTREGADOR.CD_ENTREGADOR")
        End With

        Return _BDados.ExecutarConsulta(CommandType.Text, strSqlC.ToString)

    End Function

    ''' <summary>
    ''' Implements IEntregadorDAL._obter, which EntregadorBP calls. The WHERE clause filters on
    ''' CD_ENTREGADOR alone.
    ''' </summary>
    Public Function Obter(ByRef _BDados As BancoDeDados, ByRef CdEntregador As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IEntregadorDAL._obter

        Dim strSqlC As New StringBuilder

        With strSqlC
            .Append("SELECT")
            .Append(" ENTREGADOR.CD_ENTREGADOR,")
            .Append(" ENTREGADOR.CD_PESSOAUSUARIA,")
            .Append(" ENTREGADOR.IC_SINCRONIZADO,")
            .Append(" ENTREGADOR.CD_PESSOA,")
            .Append(" PESSOA.NM_PESSOA AS NM_ENTREGADOR,")
            .Append(" PESSOA.CD_CGCCPF AS CD_CGCCPF,")
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_EPCOB,")
            .Append(" PESSOA.DS_ENDERECO AS CD_EP,")
            .Append(" PESSOA.CD_IEST_RG AS CD_IESTRG,")
            .Append(" PESSOA.CD_TELEFONE AS CD_TELEFONE,")
            .Append(" PESSOA.NO_TIPOPESSOA AS NO_TIPOPESSOA,")
            .Append(" PESSOA.DT_CONSTITEMP AS DT_FUNDNASC,")
            .Append(" PESSOA.NM_FANTASIA AS NM_FANTASIA,")
            .Append(" PESSOA.NM_FILIACAO AS NM_FILIACAO,")
            .Append(" PESSOA.FL_ISSRETIDO AS FL_ISSRETIDO,")
            .Append(" PESSOA.NO_IMOVEL AS NO_IMOVEL,")
            .Append(" PESSOA.DS_ENDERECOCOMPL AS DS_COMPLEMENTOCOB,")
            .Append(" PESSOA.NO_IMOVELCOB AS NO_IMOVELCOB,")
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_BAIRRO,")
            .Append(" PESSOA.NM_LOGRADOURO AS NM_LOGRADOUROCOB,")
            .Append(" PESSOA.NM_LOGRADOUROCOB AS NM_LOGRADOURO,")
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_BAIRROCOB,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_CIDADECOB,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_UFCOB,")
            .Append(" PESSOA.CD_UF AS CD_UF,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_CIDADE,")
            .Append(" PESSOA.DT_INCLUSAO AS DT_INCLUSAO,")
            .Append(" PESSOA.CD_IMUNICIPAL AS CD_IMUNICIPAL,")
            .Append(" PESSOA.DS_ENDERECOCOMPL AS DS_COMPLEMENTO,")
            .Append(" PESSOA.NO_CHECKSUMPAF AS NO_CHECKSUMPAF,")
            .Append(" PESSOA.NM_GRUPOPESSOA AS NM_GRUPOCLIENTE,")
            .Append(" PESSOA.DS_SIGLAUF AS DS_SIGLAUF,")
            .Append(" PESSOA.DS_SIGLAUF AS DS_SIGLAUFCOB,")
            .Append(" PESSOA.DS_CIDADECOB AS NM_CIDADE,")
            .Append(" PESSOA.DS_CIDADECOB AS NM_CIDADECOB,")
            .Append(" PESSOA.NO_BAIRRO AS NM_BAIRRO,")
            .Append(" PESSOA.NO_BAIRROCOB AS NM_BAIRROCOB,")
            .Append(" PESSOA.CD_LOGR_TPLOGR AS CD_TIPOLOGRADOURO,")
            .Append(" PESSOA.CD_LOGRCOB_TPLOGRCOB AS CD_TIPOLOGRADOUROCOB,")
            .Append(" PESSOA.NO_CHECKSUM AS NO_CHECKSUM")
            .Append(" FROM ENTREGADOR ENTREGADOR")
            .Append(" LEFT OUTER JOIN VWPESSOA PESSOA ON PESSOA.CD_PESSOA = ENTREGADOR.CD_PESSOA ")
            .Append(" WHERE")
            .Append(" ENTREGADOR.CD_ENTREGADOR= " & gFormatarInteiro(CdEntregador))

        End With
        Return _BDados.ExecutarConsulta(CommandType.Text, strSqlC.ToString)

    End Function

    ''' <summary>
    ''' Implements IEntregadorDAL._obterPessoa. It filters on the ENTREGADOR side of the join, so it
    ''' matches even when the person row is missing from VWPESSOA, and it has no ORDER BY.
    ''' </summary>
    Public Function ObterPessoa(ByRef _BDados As BancoDeDados, ByRef CdPessoa As Integer) As System.Data.Common.DbDataReader Implements IEntregadorDAL._obterPessoa
        Dim strSqlC As New StringBuilder

        With strSqlC
            .Append("SELECT")
            .Append(" ENTREGADOR.CD_ENTREGADOR,")
            .Append(" ENTREGADOR.CD_PESSOAUSUARIA,")
            .Append(" ENTREGADOR.IC_SINCRONIZADO,")
            .Append(" ENTREGADOR.CD_PESSOA,")
            .Append(" PESSOA.NM_PESSOA AS NM_ENTREGADOR,")
            .Append(" PESSOA.CD_CGCCPF AS CD_CGCCPF,")
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_EPCOB,")
            .Append(" PESSOA.DS_ENDERECO AS CD_EP,")
            .Append(" PESSOA.CD_IEST_RG AS CD_IESTRG,")
            .Append(" PESSOA.CD_TELEFONE AS CD_TELEFONE,")
            .Append(" PESSOA.NO_TIPOPESSOA AS NO_TIPOPESSOA,")
            .Append(" PESSOA.DT_CONSTITEMP AS DT_FUNDNASC,")
            .Append(" PESSOA.NM_FANTASIA AS NM_FANTASIA,")
            .Append(" PESSOA.NM_FILIACAO AS NM_FILIACAO,")
            .Append(" PESSOA.FL_ISSRETIDO AS FL_ISSRETIDO,")
            .Append(" PESSOA.NO_IMOVEL AS NO_IMOVEL,")
            .Append(" PESSOA.DS_ENDERECOCOMPL AS DS_COMPLEMENTOCOB,")
            .Append(" PESSOA.NO_IMOVELCOB AS NO_IMOVELCOB,")
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_BAIRRO,")
            .Append(" PESSOA.NM_LOGRADOURO AS NM_LOGRADOUROCOB,")
            .Append(" PESSOA.NM_LOGRADOUROCOB AS NM_LOGRADOURO,")
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_BAIRROCOB,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_CIDADECOB,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_UFCOB,")
            .Append(" PESSOA.CD_UF AS CD_UF,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_CIDADE,")
            .Append(" PESSOA.DT_INCLUSAO AS DT_INCLUSAO,")
            .Append(" PESSOA.CD_IMUNICIPAL AS CD_IMUNICIPAL,")
            .Append(" PESSOA.DS_ENDERECOCOMPL AS DS_COMPLEMENTO,")
            .Append(" PESSOA.NO_CHECKSUMPAF AS NO_CHECKSUMPAF,")
            .Append(" PESSOA.NM_GRUPOPESSOA AS NM_GRUPOCLIENTE,")
            .Append(" PESSOA.DS_SIGLAUF AS DS_SIGLAUF,")
            .Append(" PESSOA.DS_SIGLAUF AS DS_SIGLAUFCOB,")
            .Append(" PESSOA.DS_CIDADECOB AS NM_CIDADE,")
            .Append(" PESSOA.DS_CIDADECOB AS NM_CIDADECOB,")
            .Append(" PESSOA.NO_BAIRRO AS NM_BAIRRO,")
            .Append(" PESSOA.NO_BAIRROCOB AS NM_BAIRROCOB,")
            .Append(" PESSOA.CD_LOGR_TPLOGR AS CD_TIPOLOGRADOURO,")
            .Append(" PESSOA.CD_LOGRCOB_TPLOGRCOB AS CD_TIPOLOGRADOUROCOB,")
            .Append(" PESSOA.NO_CHECKSUM AS NO_CHECKSUM")
            .Append(" FROM ENTREGADOR ENTREGADOR")
            .Append(" LEFT OUTER JOIN VWPESSOA PESSOA ON PESSOA.CD_PESSOA = ENTREGADOR.CD_PESSOA ")
            .Append(" WHERE")
            .Append(" ENTREGADOR.CD_PESSOA = " & gFormatarInteiro(CdPessoa))
        End With
        Return _BDados.ExecutarConsulta(CommandType.Text, strSqlC.ToString)
    End Function

    ''' <summary>
    ''' Filters on the VWPESSOA side instead, by user code and CdCgcCpf, so unlike the other readers
    ''' it cannot return an Entregador whose person row is missing. There is no ORDER BY.
    ''' </summary>
    Public Function ObterEntregadorPeloCdCgcCpf(ByRef _BDados As BancoDeDados, ByRef CdCgcCpf As String) As System.Data.Common.DbDataReader Implements IEntregadorDAL.ObterEntregadorPeloCdCgcCpf
        Dim strSqlC As New StringBuilder

        With strSqlC
            .Append("SELECT")
            .Append(" ENTREGADOR.CD_ENTREGADOR,")
            .Append(" ENTREGADOR.CD_PESSOAUSUARIA,")
            .Append(" ENTREGADOR.IC_SINCRONIZADO,")
            .Append(" ENTREGADOR.CD_PESSOA,")
            .Append(" PESSOA.NM_PESSOA AS NM_ENTREGADOR,")
            .Append(" PESSOA.CD_CGCCPF AS CD_CGCCPF,")
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_EPCOB,")
            .Append(" PESSOA.DS_ENDERECO AS CD_EP,")
            .Append(" PESSOA.CD_IEST_RG AS CD_IESTRG,")
            .Append(" PESSOA.CD_TELEFONE AS CD_TELEFONE,")
            .Append(" PESSOA.NO_TIPOPESSOA AS NO_TIPOPESSOA,")
            .Append(" PESSOA.DT_CONSTITEMP AS DT_FUNDNASC,")
            .Append(" PESSOA.NM_FANTASIA AS NM_FANTASIA,")
            .Append(" PESSOA.NM_FILIACAO AS NM_FILIACAO,")
            .Append(" PESSOA.FL_ISSRETIDO AS FL_ISSRETIDO,")
            .Append(" PESSOA.NO_IMOVEL AS NO_IMOVEL,")
            .Append(" PESSOA.DS_ENDERECOCOMPL AS DS_COMPLEMENTOCOB,")
            .Append(" PESSOA.NO_IMOVELCOB AS NO_IMOVELCOB,")
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_BAIRRO,")
            .Append(" PESSOA.NM_LOGRADOURO AS NM_LOGRADOUROCOB,")
            .Append(" PESSOA.NM_LOGRADOUROCOB AS NM_LOGRADOURO,")
            .Append(" PESSOA.DS_ENDERECOBAIRRO AS CD_BAIRROCOB,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_CIDADECOB,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_UFCOB,")
            .Append(" PESSOA.CD_UF AS CD_UF,")
            .Append(" PESSOA.DS_ENDERECOMUNICIPIO AS CD_CIDADE,")
            .Append(" PESSOA.DT_INCLUSAO AS DT_INCLUSAO,")
            .Append(" PESSOA.CD_IMUNICIPAL AS CD_IMUNICIPAL,")
            .Append(" PESSOA.DS_ENDERECOCOMPL AS DS_COMPLEMENTO,")
            .Append(" PESSOA.NO_CHECKSUMPAF AS NO_CHECKSUMPAF,")
            .Append(" PESSOA.NM_GRUPOPESSOA AS NM_GRUPOCLIENTE,")
            .Append(" PESSOA.DS_SIGLAUF AS DS_SIGLAUF,")
            .Append(" PESSOA.DS_SIGLAUF AS DS_SIGLAUFCOB,")
            .Append(" PESSOA.DS_CIDADECOB AS NM_CIDADE,")
            .Append(" PESSOA.DS_CIDADECOB AS NM_CIDADECOB,")
            .Append(" PESSOA.NO_BAIRRO AS NM_BAIRRO,")
            .Append(" PESSOA.NO_BAIRROCOB AS NM_BAIRROCOB,")
            .Append(" PESSOA.CD_LOGR_TPLOGR AS CD_TIPOLOGRADOURO,")
            .Append(" PESSOA.CD_LOGRCOB_TPLOGRCOB AS CD_TIPOLOGRADOUROCOB,")
            .Append(" PESSOA.NO_CHECKSUM AS NO_CHECKSUM")
            .Append(" FROM ENTREGADOR ENTREGADOR")
            .Append(" LEFT OUTER JOIN VWPESSOA PESSOA ON PESSOA.CD_PESSOA = ENTREGADOR.CD_PESSOA ")
            .Append(" WHERE")
            ' CdSequencia is written here as a quoted text literal, whereas the integer filters in
            ' Consultar are unquoted.
            .Append(" PESSOA.CD_PESSOAUSUARIA =  '" & _BDados.CdSequencia & "'")
            ' Each apostrophe in CdCgcCpf is doubled so it stays inside the SQL literal: 12'3
            ' becomes '12''3'.
            .Append(" AND PESSOA.CD_CGCCPF = '" & Replace(CdCgcCpf, "'", "''") & "'")

        End With
        Return _BDados.ExecutarConsulta(CommandType.Text, strSqlC.ToString)
    End Function

End Class
