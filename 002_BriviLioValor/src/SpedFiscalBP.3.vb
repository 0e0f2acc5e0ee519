Imports System.Data.Common
Imports BriviLio.Valor.Comum

Partial Public Class SpedFiscalBP

#Region "Propriedade"

#End Region

#Region " Bloco 0 - ABERTURA, IDENTIFICAÇÃO E REFERÊNCIAS "

#Region "Registro 0100: DADOS DO CONTABILISTA "

    ''' <summary>
    ''' Registro 0100: DADOS DO CONTABILISTA 
    ''' </summary>
    ''' <param name="ConteudoArquivoStringBuilder">Conteudo do arquivo do sped que foi passado ex: ref System.Text.StringBuilder ConteudoArquivoStringBuilder</param>
    ''' <param name="PessoaContadoaBO">Pessoa que é contabilidade </param>
    Private Sub _geraRegistro0100(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal PessoaContadoaBO As PessoaBO, ByVal PessoaContabilidadeBO As PessoaBO, ByVal DtFinal As Date)
        ' Builds the single accountant line, with fields in fixed order; any exception inside,
        ' including the missing e-mail check, is rethrown with a register 0100 prefix.
        Try

            ' The leading "|" below plus the trailing "|" after every field give the SPED form
            ' |0100|field|...|field|.
            Dim mConteudoLinha As String = String.Empty

            mConteudoLinha += "|"
            mConteudoLinha += "0100|"
            mConteudoLinha += PessoaContadoaBO.NmPessoa.Trim + "|"
            mConteudoLinha += ValidarCampo.RetirarMarcadores(PessoaContadoaBO.CdCgcCpf) + "|"
            ' The CRC comes from the user company in Contexto, not from the accountant's PessoaBO,
            ' so the accountant record itself needs no CRC.
            mConteudoLinha += Contexto.EmpresaUsuariaBO.CdCrc.ToString + "|"
            mConteudoLinha += "|"
            ' RetirarMarcadores is applied to the postal code, CNPJ/CPF and phone so that only the
            ' bare value reaches the file.
            mConteudoLinha += ValidarCampo.RetirarMarcadores(PessoaContadoaBO.CdEp) + "|"
            mConteudoLinha += PessoaContadoaBO.NmTipoLogradouro.Trim + " " + PessoaContadoaBO.NmLogradouro.Trim + "|"
            mConteudoLinha += PessoaContadoaBO.NoImovel.ToString.Trim + "|"

            ' In VB a String compared with = to Nothing is also true when it is empty, so both
            ' null and "" produce an empty field here.
            If PessoaContadoaBO.DsComplemento = Nothing Then
                mConteudoLinha += "|"
            Else
                mConteudoLinha += PessoaContadoaBO.DsComplemento.Trim + "|"
            End If

            mConteudoLinha += PessoaContadoaBO.NmBairro.ToString.Trim + "|"

            ' The phone width depends on the period end: before the 2012 cut-off it is 10 digits,
            ' from then on 11. PadLeft then Substring fixes the width, so a 10-digit phone such as
            ' 3133334444 becomes 03133334444 in a later period.
            If DtFinal < CDate("01/01/2012") Then
                mConteudoLinha += ValidarCampo.RetirarMarcadores(PessoaContadoaBO.CdTelefone).ToString.PadLeft(10, "0").Substring(0, 10) + "|"
            Else
                mConteudoLinha += ValidarCampo.RetirarMarcadores(PessoaContadoaBO.CdTelefone).ToString.PadLeft(11, "0").Substring(0, 11) + "|"
            End If
            ' This field is always written empty.
            mConteudoLinha += "|"
            ' The = comparison with String.Empty is also true for Nothing, so a missing e-mail
            ' aborts the whole register rather than writing a blank field.
            If PessoaContadoaBO.DsEmailFornecedor = String.Empty Then
                Throw New Exception("É obrigatório informar o e-mail no cadastro do contador commo Fornecedor")
            End If

            mConteudoLinha += PessoaContadoaBO.DsEmailFornecedor.Trim + "|"
            ' Takes the first seven characters of the city's IBGE code, the width the register
            ' expects for the municipality field.
            mConteudoLinha += PessoaContadoaBO._obterCidade(False).CdCidadeIBGE.ToString.Substring(0, 7).PadLeft(7, "0") + "|"

            ' These counters belong to the class, not the call, so they keep growing across every
            ' register written in this run.
            QtLinhasBloco0 += 1
            QtRegistro0100 += 1

            ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

        Catch ex As Exception

            ' Only the message text is carried forward, prefixed so the caller can tell the
            ' failure came from register 0100.
            Throw New Exception("Houve erro ao gerar o registro 0100 (dados do contador); " + ex.Message)

        End Try
    End Sub

#End Region

#Region "Registro 0140: TABELA DE CADASTRO DE ESTABELECIMENTOS"

    ''' <summary>
    ''' Registro 0140: TABELA DE CADASTRO DE ESTABELECIMENTOS
    ''' </summary>
    ''' <param name="ConteudoArquivoStringBuilder">Conteudo do arquivo do sped que foi passado ex: ref System.Text.StringBuilder ConteudoArquivoStringBuilder</param>
    ''' <param name="PessoaEmitenteBO">Pessoa do estabelecimento </param>
    Private Sub _geraRegistro0140(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal PessoaEmitenteBO As PessoaBO)
        ' Writes one establishment line for the issuing company; the establishment code is fixed
        ' at 0001, so only a single establishment is ever declared here.
        Try

            Dim mConteudoLinha As String = String.Empty

            mConteudoLinha += "|"
            mConteudoLinha += "0140|"
            mConteudoLinha += "0001|" 'Codigo do estabelecimento
            mConteudoLinha += PessoaEmitenteBO.NmPessoa.Trim + "|"
            mConteudoLinha += ValidarCampo.RetirarMarcadores(PessoaEmitenteBO.CdCgcCpf) + "|"
            ' _obterCidade is called twice in this method, once for the state abbreviation (first
            ' two characters) and once for the IBGE code.
            mConteudoLinha += PessoaEmitenteBO._obterCidade(False).DsSiglaUF.Substring(0, 2) + "|"
            mConteudoLinha += ValidarCampo.RetirarMarcadores(PessoaEmitenteBO.CdIEstRg).Trim + "|"
            mConteudoLinha += PessoaEmitenteBO._obterCidade(False).CdCidadeIBGE.ToString.Substring(0, 7).PadLeft(7, "0") + "|"
            ' The last two fields of the line are always left empty.
            mConteudoLinha += "|"
            mConteudoLinha += "|"

            QtLinhasBloco0 += 1
            QtRegistro0140 += 1

            ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

        Catch ex As Exception

            Throw New Exception("Houve erro ao gerar o registro 0140 (dados do estabelecimento); " + ex.Message)

        End Try
    End Sub

#End Region

#Region "Registro 0150: TABELA DE CADASTRO DE PARTICIPANTE"

    ''' <summary>
    ''' Loads every participant row into memory, closes the reader, then writes the lines. The
    ''' reader must be closed first because each participant triggers _geraRegistro0175, which opens
    ''' its own reader on the same BDados. NoTipoSped and the card sale mode from the user company
    ''' are passed to the query to select which participants appear.
    ''' </summary>
    Private Sub _geraRegistro0150(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoTipoSped As Integer)
        Dim SpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim reader As DbDataReader = Nothing
        Dim ListaDePessoa As New List(Of PessoaBO)

        Try
            reader = SpedFiscalDAL._registroSped0150(Me.BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal, NoTipoSped, Contexto.EmpresaUsuariaBO.NoModoControleVendaCartao)
            While reader.Read
                Dim reg As New PessoaBO(Me.BDados)
                With reg
                    ' Each column has a null default so the writing loop below never meets DBNull;
                    ' CdPessoa, CdCidadeIBGE and NoImovel fall back to Nothing, which is 0 for
                    ' numbers.
                    If reader("CdPessoa") IsNot System.DBNull.Value Then
                        .CdPessoa = CInt(reader("CdPessoa"))
                    Else
                        .CdPessoa = Nothing
                    End If
                    If reader("NmPessoa") IsNot System.DBNull.Value Then
                        .NmPessoa = CStr(reader("NmPessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If reader("NoTipoPessoa") IsNot System.DBNull.Value Then
                        .NoTipoPessoa = CByte(reader("NoTipoPessoa"))
                    Else
                        ' A null person type defaults to 1, so the row is written through the
                        ' non-2 (CPF) branch below.
                        .NoTipoPessoa = 1
                    End If
                    If reader("CdCgcCpf") IsNot System.DBNull.Value Then
                        .CdCgcCpf = CStr(reader("CdCgcCpf"))
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If reader("CdIEstRg") IsNot System.DBNull.Value Then
                        .CdIEstRg = CStr(reader("CdIEstRg"))
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If reader("CdCidadeIBGE") IsNot System.DBNull.Value Then
                        .CdCidadeIBGE = CInt(reader("CdCidadeIBGE"))
                    Else
                        .CdCidadeIBGE = Nothing
                    End If
                    ' The DsEndereco column feeds NmLogradouro, the only street field used for
                    ' 0150.
                    If reader("DsEndereco") IsNot System.DBNull.Value Then
                        .NmLogradouro = CStr(reader("DsEndereco"))
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If reader("NoImovel") IsNot System.DBNull.Value Then
                        .NoImovel = CInt(reader("NoImovel"))
                    Else
                        .NoImovel = Nothing
                    End If
                    If reader("DsComplemento") IsNot System.DBNull.Value Then
                        .DsComplemento = CStr(reader("DsComplemento"))
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If reader("NmBairro") IsNot System.DBNull.Value Then
                        .NmBairro = CStr(reader("NmBairro"))
                    Else
                        .NmBairro = String.Empty
                    End If
                End With
                ListaDePessoa.Add(reg)
            End While
            ' The reader is closed here, before the loop, so the nested 0175 queries can run; the
            ' Finally block closes it again on any path.
            If reader IsNot Nothing Then reader.Close()


            For Each Pessoa As PessoaBO In ListaDePessoa
                Dim mConteudoLinha As String = String.Empty

                mConteudoLinha += "|"
                mConteudoLinha += "0150|"
                ' & is used because CdPessoa is numeric; a participant whose code came back null
                ' prints as 0.
                mConteudoLinha += Pessoa.CdPessoa & "|"              'Campo 02: Codigo da pessoa
                mConteudoLinha += Pessoa.NmPessoa.Trim + "|"         'Campo 03 nome
                mConteudoLinha += "1058|"                            'Campo 04: codigo do pais

                ' Type 2 puts the digits in field 05 and leaves field 06 empty; any other type
                ' leaves 05 empty, puts the digits in 06 and leaves 07 empty. For example, a type
                ' 1 person with CPF digits 12345678909 gives |12345678909|| after the country
                ' code.
                If Pessoa.NoTipoPessoa = 2 Then 'Pessoa Jurídica
                    mConteudoLinha += ValidarCampo.RetirarMarcadores(Pessoa.CdCgcCpf) + "||" 'Campo 05 cnpj
                    'Campo 07: inscrição estadual
                    Select Case Pessoa.CdIEstRg
                        ' A blank or exactly "ISENTO" state registration yields an empty field 07;
                        ' any other value is written without markers.
                        Case "" : mConteudoLinha += "|"
                        Case "ISENTO" : mConteudoLinha += "|"
                        Case Else
                            mConteudoLinha += ValidarCampo.RetirarMarcadores(Pessoa.CdIEstRg) + "|"
                    End Select
                Else 'Pessoa Física
                    mConteudoLinha += "|" + ValidarCampo.RetirarMarcadores(Pessoa.CdCgcCpf) + "||"
                End If

                'Campo 08: código da cidade
                If Pessoa.CdCidadeIBGE > 0 Then
                    ' Only a positive IBGE code is accepted; 0 or a negative code stops the whole
                    ' register.
                    mConteudoLinha += Pessoa.CdCidadeIBGE & "|"
                Else
                    ' The message box is shown before throwing. The thrown message is then wrapped
                    ' again at the outer Catch, so the caller sees the generic 0150 prefix
                    ' followed by the participant's name.
                    MsgBox("O Codigo IBGE da cidade " + Pessoa.NmCidade + " está inválido! Será necessário corrigir antes de continuar.", MsgBoxStyle.Exclamation, "Erro no cadastro de pessoa")
                    Throw New Exception("Houve erro ao gerar os registros 0150, dados do participante " + Pessoa.NmPessoa)
                End If

                mConteudoLinha += "|" 'Campo 09: Suframa

                'Campo 10 Logradouro, 11: número, 12: complemento, 13: bairro
                If String.IsNullOrEmpty(Pessoa.NmLogradouro) Then
                    mConteudoLinha += "|"
                Else
                    mConteudoLinha += Pessoa.NmLogradouro.Trim + "|"
                End If
                ' A missing or zero house number is written as S/N rather than left empty.
                If IsNumeric(Pessoa.NoImovel) AndAlso Pessoa.NoImovel > 0 Then
                    mConteudoLinha += Pessoa.NoImovel.ToString.Trim + "|"
                Else
                    mConteudoLinha += "S/N|"
                End If
                If String.IsNullOrEmpty(Pessoa.DsComplemento) Then
                    mConteudoLinha += "|"
                Else
                    mConteudoLinha += Pessoa.DsComplemento.Trim + "|"
                End If
                If String.IsNullOrEmpty(Pessoa.NmBairro) Then
                    mConteudoLinha += "|"
                Else
                    mConteudoLinha += Trim(Pessoa.NmBairro) + "|"
                End If

                ' The counters and the append happen before the 0175 call, so a participant's
                ' change lines always follow its own 0150 line.
                QtLinhasBloco0 += 1
                QtRegistro0150 += 1

                ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

                ' For an Integer, comparing with Nothing tests for 0, so participants read with a
                ' null code get their 0150 line but no 0175 lookup.
                If Pessoa.CdPessoa = Nothing Then Continue For

                _geraRegistro0175(ConteudoArquivoStringBuilder, Pessoa.CdPessoa, DtInicio, DtFinal)

            Next

        Catch ex As Exception

            ' Every failure in reading or writing, including the invalid IBGE case, surfaces with
            ' this prefix and the inner message appended.
            Throw New Exception("Houve erro ao gerar os registros 0150 (dados dos participantes); " & ex.Message)

        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

#End Region

#Region "Registro 0175: ALTERAÇÃO DA TABELA DE CADASTRO DE PARTICIPANTE"

    ''' <summary>
    ''' Writes the change history of one participant within the period. Each reader row can yield up
    ''' to seven 0175 lines, one for every changed column that is not null. Each line carries the
    ''' row's DtAlteracao and a field code: 03 name, 05 or 06 document, 08 city, 10 street, 11
    ''' number, 12 complement, 13 neighbourhood. The method returns no value; callers use it only
    ''' for its appended lines and counter updates.
    ''' </summary>
    Private Function _geraRegistro0175(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoa As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)
        Dim SpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim reader As DbDataReader = Nothing
        ' The same string variable is reset to empty before each change line, so no text leaks
        ' from one line into the next.
        Dim mConteudoLinha As String = Nothing

        Try
            reader = SpedFiscalDAL._registroSped0175(Me.BDados, Contexto.CdPessoaUsuaria, CdPessoa, DtInicio, DtFinal)

            While reader.Read()

                'ALTERAÇÃO RAZÃO SOCIAL/NOME
                If reader("NmPessoa") IsNot DBNull.Value Then

                    mConteudoLinha = String.Empty

                    mConteudoLinha += "|0175|"
                    ' DtAlteracao is written as day, month and four-digit year with no separators,
                    ' the same format used for every 0175 line.
                    mConteudoLinha += Format(reader("DtAlteracao"), "ddMMyyyy") + "|"
                    mConteudoLinha += "03|"
                    ' The new name is trimmed and cut to at most 100 characters before writing.
                    mConteudoLinha += Mid(Trim(CStr(reader("NmPessoa"))), 1, 100) + "|"

                    QtLinhasBloco0 += 1
                    QtRegistro0175 += 1

                    ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

                End If

                'ALTERAÇÃO CNPJ/CPF 
                If reader("CdCgcCpf") IsNot DBNull.Value Then

                    mConteudoLinha = String.Empty

                    mConteudoLinha += "|"
                    mConteudoLinha += "0175|"
                    mConteudoLinha += Format(reader("DtAlteracao"), "ddMMyyyy") + "|"
                    ' The document change takes code 05 when the row's person type is 2 and 06
                    ' otherwise, mirroring the CNPJ/CPF split in 0150.
                    If reader("NoTipoPessoa") = 2 Then
                        mConteudoLinha += "05|"
                    Else
                        mConteudoLinha += "06|"
                    End If
                    mConteudoLinha += ValidarCampo.RetirarMarcadores(CStr(reader("CdCgcCpf"))) + "|"

                    QtLinhasBloco0 += 1
                    QtRegistro0175 += 1

                    ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

                End If

                'ALTERAÇÃO CIDADE
                If reader("CdCidadeIBGE") IsNot DBNull.Value Then

                    mConteudoLinha = String.Empty

                    mConteudoLinha += "|"
                    mConteudoLinha += "0175|"
                    mConteudoLinha += Format(reader("DtAlteracao"), "ddMMyyyy") + "|"
                    mConteudoLinha += "08|"
                    ' &= converts the raw IBGE value to text; unlike 0150, it is not checked for
                    ' being positive here.
                    mConteudoLinha &= reader("CdCidadeIBGE") & "|"

                    QtLinhasBloco0 += 1
                    QtRegistro0175 += 1

                    ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

                End If

                'ALTERAÇÃO LOGRADOURO 
                If reader("NmLogradouro") IsNot DBNull.Value Then

                    mConteudoLinha = String.Empty

                    mConteudoLinha += "|"
                    mConteudoLinha += "0175|"
                    mConteudoLinha += Format(reader("DtAlteracao"), "ddMMyyyy") + "|"
                    mConteudoLinha += "10|"
                    ' Trim is applied to the raw reader value, which VB converts to String late
                    ' bound.
                    mConteudoLinha += Trim(reader("NmLogradouro")) + "|"

                    QtLinhasBloco0 += 1
                    QtRegistro0175 += 1

                    ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

                End If

                'ALTERAÇÃO NÚMERO 
                If reader("NoImovel") IsNot DBNull.Value Then

                    mConteudoLinha = String.Empty

                    mConteudoLinha += "|"
                    mConteudoLinha += "0175|"
                    mConteudoLinha += Format(reader("DtAlteracao"), "ddMMyyyy") + "|"
                    mConteudoLinha += "11|"
                    ' The house number is written as read, with no S/N substitution as in 0150.
                    mConteudoLinha &= reader("NoImovel") & "|"

                    QtLinhasBloco0 += 1
                    QtRegistro0175 += 1

                    ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

                End If

                'ALTERAÇÃO COMPLEMENTO 
                If reader("DsComplemento") IsNot DBNull.Value Then

                    mConteudoLinha = String.Empty

                    mConteudoLinha += "|"
                    mConteudoLinha += "0175|"
                    mConteudoLinha += Format(reader("DtAlteracao"), "ddMMyyyy") + "|"
                    mConteudoLinha += "12|"
                    mConteudoLinha += Trim(reader("DsComplemento")) + "|"

                    QtLinhasBloco0 += 1
                    QtRegistro0175 += 1

                    ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

                End If

                'ALTERAÇÃO BAIRRO 
                If reader("NmBairro") IsNot DBNull.Value Then

                    mConteudoLinha = String.Empty

                    mConteudoLinha += "|"
                    mConteudoLinha += "0175|"
                    mConteudoLinha += Format(reader("DtAlteracao"), "ddMMyyyy") + "|"
                    mConteudoLinha += "13|"
                    mConteudoLinha += Trim(reader("NmBairro")) + "|"

                    QtLinhasBloco0 += 1
                    QtRegistro0175 += 1

                    ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

                End If

            End While

        Catch ex As Exception

            ' Any failure here propagates into _geraRegistro0150's Catch, so the caller sees both
            ' the 0150 and 0175 prefixes.
            Throw New Exception("Houve erro ao gerar o registro 0175 (Alteração de cadastro Do participante); " + ex.Message)

        Finally

            ' Closing in Finally frees the reader even on error, which matters because this runs
            ' once per participant inside 0150's loop.
            If reader IsNot Nothing Then reader.Close()

        End Try

    End Function

#End Region

#Region "Registro 0190: UNIDADE DE MEDIDA"

    ''' <summary>
    ''' Registro 0190: UNIDADE DE MEDIDA
    ''' </summary>
    ''' <param name="ConteudoArquivoStringBuilder">Conteudo do arquivo do sped que foi passado ex: ref System.Text.StringBuilder ConteudoArquivoStringBuilder</param>
    Private Sub _geraRegistro0190(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal DtEstoque As Nullable(Of Date), ByVal DtInventarioApuracaoST As Nullable(Of Date), ByRef NoTipoSped As Integer)

        ' Writes one unit-of-measure line per row the query returns for the period, stock date and
        ' ST inventory date; values are written unchecked, so a null column becomes an empty
        ' field.
        Dim SpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim reader As DbDataReader = Nothing

        Try
            reader = SpedFiscalDAL._registroSped0190(Me.BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal, DtEstoque, DtInventarioApuracaoST, NoTipoSped)
            While reader.Read

                Dim mConteudoLinha As String = String.Empty

                mConteudoLinha += "|"
                mConteudoLinha += "0190|"
                ' ToString on the raw value means a DBNull column is written as an empty field
                ' rather than failing.
                mConteudoLinha += reader("CdUnidade").ToString + "|" 'ID para relacionar com os outros registros
                mConteudoLinha += reader("DsUnidadeMedida").ToString + "|" 'Descricao completa

                QtLinhasBloco0 += 1
                QtRegistro0190 += 1

                ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

            End While

        Catch ex As Exception

            ' The reader is closed in Finally regardless of outcome, since nothing else here holds
            ' it.
            Throw New Exception("Houve erro ao gerar o registros0190 (unidade de medida); " + ex.Message)

        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try

    End Sub

#End Region

#Region "Registro 0200: TABELA DE CADASTRO DO ITENS"

    ''' <summary>
    ''' Registro 0200: TABELA DE CADASTRO DO ITENS
    ''' </summary>
    ''' <param name="ConteudoArquivoStringBuilder">Conteudo do arquivo do sped que foi passado ex: ref System.Text.StringBuilder ConteudoArquivoStringBuilder</param>
    Private Sub _geraRegistro0200(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal DtEstoque As Nullable(Of Date), ByVal DtInventarioApuracaoST As Nullable(Of Date))

        ' Loads all item rows into memory, closes the reader, then writes each 0200 line. The
        ' reader must be closed first because each item calls _geraRegistro0205, which opens its
        ' own reader on the same BDados.
        Dim SpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim reader As DbDataReader = Nothing
        Dim ListaDeProduto As New List(Of ProdutoBO)

        Try

            reader = SpedFiscalDAL._registroSped0200(Me.BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal, DtEstoque, DtInventarioApuracaoST)
            While reader.Read
                Dim reg As New ProdutoBO(Me.BDados)
                With reg

                    If reader("CdProduto") IsNot System.DBNull.Value Then
                        .CdProduto = CInt(reader("CdProduto"))
                    Else
                        .CdProduto = Nothing
                    End If
                    If reader("NmProduto") IsNot System.DBNull.Value Then
                        .NmProduto = CStr(reader("NmProduto"))
                    Else
                        .NmProduto = String.Empty
                    End If
                    If reader("CdCodBarras") IsNot System.DBNull.Value Then
                        .CdCodBarras = CStr(reader("CdCodBarras"))
                    Else
                        ' A null barcode is written as the literal SEM GETIN rather than an empty
                        ' field.
                        .CdCodBarras = "SEM GETIN"
                    End If
                    If reader("CdUnidade") IsNot System.DBNull.Value Then
                        .CdUnidade = reader("CdUnidade")
                    Else
                        ' Null unit and type fall back to UN and 00 so those fields are never
                        ' empty.
                        .CdUnidade = "UN"
                    End If
                    If reader("CdTipo") IsNot System.DBNull.Value Then
                        .NoTipo = reader("CdTipo")
                    Else
                        .NoTipo = "00"
                    End If
                    If reader("DsClassificacaoFiscal") IsNot System.DBNull.Value Then
                        .DsClassificacaoFiscal = CStr(reader("DsClassificacaoFiscal"))
                    Else
                        .DsClassificacaoFiscal = String.Empty
                    End If
                    If reader("TxIcms") IsNot System.DBNull.Value Then
                        .TxIcms = reader("TxIcms")
                    Else
                        ' A null rate leaves TxIcms at Nothing, which the rate field below treats
                        ' as not greater than zero.
                        .TxIcms = Nothing
                    End If
                    If reader("CdProdutoANP") IsNot System.DBNull.Value Then
                        .CdProdutoANP = CInt(reader("CdProdutoANP"))
                    Else
                        ' A null ANP code becomes 0, which later suppresses the 0206 line for that
                        ' item.
                        .CdProdutoANP = 0
                    End If

                    ' A CEST that is null or only blanks is replaced by seven zeros, which the
                    ' CEST field below writes as empty.
                    If reader("CdCEST") IsNot System.DBNull.Value AndAlso reader("CdCEST").ToString.Trim <> String.Empty Then
                        .CdCEST = CStr(reader("CdCEST"))
                    Else
                        .CdCEST = "0000000"
                    End If

                End With
                ListaDeProduto.Add(reg)
            End While
            ' Closed here so the nested 0205 queries can open their own readers; the Finally block
            ' closes it again on any path.
            If reader IsNot Nothing Then reader.Close()

            For Each Produto In ListaDeProduto

                Dim mConteudoLinha As String = String.Empty

                mConteudoLinha += "|"
                mConteudoLinha += "0200|"
                mConteudoLinha += Produto.CdProduto.ToString + "|"                                      'Codigo do produto
                mConteudoLinha += Produto.NmProduto.ToString.Trim + "|"                                 'Descrição
                mConteudoLinha += Format(Trim(Produto.CdCodBarras), "") + "|"                           'Codigo de barras
                mConteudoLinha += "|"                                                                   'Codigo anterior
                mConteudoLinha += Format(Trim(Produto.CdUnidade), "") + "|"                             'Codigo da unidade de medida
                ' Format with "00" renders a numeric type of 4 as 04, giving the two-digit item
                ' type.
                mConteudoLinha += Format(Produto.NoTipo, "00") + "|"                                    'Tipo item
                mConteudoLinha += Format(Trim(Produto.DsClassificacaoFiscal), "") + "|"                 'Codigo nomeclatura comum do mercosul (NCM)
                mConteudoLinha += "|"                                                                   'Codigo da Exceção da Tabela de Incidência do IPI - TIPI (EX_IPI)
                mConteudoLinha += "|"                                                                   'Código do Gênero do Item
                mConteudoLinha += "|"                                                                   'Codigo da lista de servicos
                ' The fallback literal uses a comma, so in a comma-decimal culture a rate of 18
                ' prints as 18,00 and a zero or missing rate as 0,00.
                If Produto.TxIcms > 0 Then
                    mConteudoLinha += Format(Produto.TxIcms, "##0.00") + "|"    'Alíquota de ICMS
                Else
                    mConteudoLinha += "0,00|"    'Alíquota de ICMS
                End If

                ' The CEST field is appended only when the period starts in 2017 or later; earlier
                ' files get a 0200 line one field shorter.
                If DtInicio >= Convert.ToDateTime("01/01/2017") Then
                    Dim CdCEST As String = Produto.CdCEST

                    ' The default 0000000 writes an empty field, while a code such as 1234567 is
                    ' written padded to seven digits.
                    If Not (CdCEST.PadLeft(7, "0").Trim <> "0000000" AndAlso CdCEST <> 0) OrElse CdCEST = Nothing Then
                        mConteudoLinha += "|"   'COD CEST
                    Else
                        mConteudoLinha += CdCEST.PadLeft(7, "0") + "|"   'COD CEST
                    End If

                End If

                ' These are incremented before the nested calls, so each item's 0205 and 0206
                ' lines follow its own 0200 line in the file.
                QtLinhasBloco0 += 1
                QtRegistro0200 += 1

                ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

                _geraRegistro0205(ConteudoArquivoStringBuilder, Produto.CdProduto, DtInicio, DtFinal)

                ' The Integer is used as a Boolean, so any nonzero ANP code writes a 0206 line and
                ' the 0 default skips it.
                If Produto.CdProdutoANP Then _geraRegistro0206(ConteudoArquivoStringBuilder, Produto.CdProdutoANP)

            Next

        Catch ex As Exception

            ' The prefix also wraps failures coming from the nested 0205 and 0206 writers, whose
            ' own prefixes stay in the message.
            Throw New Exception("Houve erro ao gerar o registros0200 (cadastro de produtos); " + ex.Message)

        Finally

            If reader IsNot Nothing Then reader.Close()

        End Try
    End Sub

#End Region

#Region "Registro 0205: ALTERAÇÃO DO ITEM"

    ''' <summary>
    ''' Registro 0205: Alteração do item
    ''' </summary>
    ''' <param name="ConteudoArquivoStringBuilder">Conteudo do arquivo do sped que foi passado ex: ref System.Text.StringBuilder ConteudoArquivoStringBuilder</param>
    Private Sub _geraRegistro0205(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdProduto As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)

        ' Writes one line per description change of an item; the line holds the old description,
        ' the start and end dates of its validity and the item code.
        Dim SpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim reader As DbDataReader = Nothing

        Try
            reader = SpedFiscalDAL._registroSped0205(Me.BDados, Contexto.CdPessoaUsuaria, CdProduto, DtFinal, DtInicio)
            While reader.Read

                Dim mConteudoLinha As String = String.Empty

                mConteudoLinha += "|"
                mConteudoLinha += "0205|"
                ' & is used so the raw reader value is converted to text without an explicit cast.
                mConteudoLinha &= reader("NmProduto") & "|"                                             'Descrição
                ' Both validity dates use the same day, month, four-digit year format without
                ' separators as 0175.
                mConteudoLinha += Format(reader("DtInicioAlteracao"), "ddMMyyyy") + "|"        'Data inicio da vigencia do produto
                mConteudoLinha += Format(reader("DtFimAlteracao"), "ddMMyyyy") + "|"           'Data fim da vigencia do produto
                mConteudoLinha += CdProduto.ToString + "|"                                       'Codigo do produto

                QtLinhasBloco0 += 1
                QtRegistro0205 += 1

                ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

            End While

        Catch ex As Exception

            Throw New Exception("Houve erro ao gerar o registros0205 (alteração do item); " + ex.Message)

        Finally

            ' Closing in Finally releases the reader after every item, since this runs once per
            ' product inside 0200's loop.
            If reader IsNot Nothing Then reader.Close()

        End Try

    End Sub

#End Region

#Region "Registro 0206: CÓDIGO DO PRODUTO CONFORME TABELA PUBLICADA PELA ANP (COMBUSTÍVEIS)"

    ''' <summary>
    ''' Writes the ANP fuel code line for the item just written by 0200; it performs no lookup and
    ''' only formats the code it receives.
    ''' </summary>
    Private Sub _geraRegistro0206(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdProdutoANP As Integer)
        Try

            Dim mConteudoLinha As String = String.Empty

            mConteudoLinha += "|"
            mConteudoLinha += "0206|"
            ' Only nonzero codes reach this method, because the caller tests CdProdutoANP before
            ' calling.
            mConteudoLinha += CdProdutoANP.ToString + "|"

            QtLinhasBloco0 += 1
            QtRegistro0206 += 1

            ConteudoArquivoStringBuilder.AppendLine(mConteudoLinha)

        Catch ex As Exception

            ' The rethrown message reaches 0200's Catch, so it ends up behind the 0200 prefix.
            Throw New Exception("Houve erro ao gerar os registros 0206 (Codigo do produto ANP); " + ex.Message)

        End Try
    End Sub

#End Region

#End Region

End Class
