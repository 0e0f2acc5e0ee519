' Builds SQL Server query text for two SPED registers and returns it as strings; neither method
' touches the database. The caller runs each string with its named parameters bound. The 0150
' batch creates the temporary table #Participante and fills it with one INSERT…SELECT per source
' of participants. It then ends with a SELECT over that table. Which inserts are emitted depends
' on the two integer arguments. The 0175 query reads one person's change history within the same
' kind of date range.
Imports System.Text

Partial Friend Class SpedFiscalDALSQL

#Region "Registro 0150"

    Friend Shared Function _registroSped0150SQL(ByRef NoTipoSped As Integer, _
                                                ByVal NoModoControleVendaCartao As Integer) As String
        Dim SQL As New StringBuilder

        ' Every INSERT below has no column list, so each SELECT must return these eleven columns
        ' in this exact order with compatible types. Adding a column here means adding it to every
        ' insert.
        SQL.AppendLine("CREATE TABLE #Participante(")
        SQL.AppendLine("       Cd_Pessoa int NOT NULL,")
        SQL.AppendLine("       Nm_Pessoa varchar(100) NULL,")
        SQL.AppendLine("       No_TipoPessoa int NULL,")
        SQL.AppendLine("       Cd_CgcCpf varchar(18) NULL,")
        SQL.AppendLine("       Cd_IEstRg varchar(25) NULL,")
        SQL.AppendLine("       Cd_CidadeIBGE int NULL,")
        SQL.AppendLine("       Cd_Suframa varchar(25) NULL,")
        SQL.AppendLine("       Ds_Endereco varchar(100) NULL,")
        SQL.AppendLine("       No_Imovel int NULL,")
        SQL.AppendLine("       Ds_Complemento varchar(60) NULL,")
        SQL.AppendLine("       Nm_Bairro varchar(50) NULL)")
        SQL.AppendLine("")

        ' AppendLine ends each fragment with a line break, and that break is what ends this and
        ' the other T-SQL -- comments. Joining fragments without line breaks would comment out the
        ' statement that follows.
        SQL.AppendLine("-- Nota de Entrada - Fornecedor")
        SQL.AppendLine("INSERT INTO #Participante")
        ' Distinct removes repeats within this insert only, such as a supplier with several notes
        ' in the range. Repeats across inserts stay in #Participante until the final SELECT.
        SQL.AppendLine("SELECT Distinct ")
        SQL.AppendLine("       A.Cd_Pessoa, ")
        SQL.AppendLine("       A.Nm_Pessoa,")
        SQL.AppendLine("       A.No_TipoPessoa,")
        SQL.AppendLine("       A.Cd_CgcCpf,")

        SQL.AppendLine("       A.Cd_IEstRg,")
        SQL.AppendLine("       B.Cd_CidadeIBGE,")
        ' Cd_Suframa is an empty string in every insert of this batch.
        SQL.AppendLine("       '' As Cd_Suframa,")
        ' With no street name, the complement moves into Ds_Endereco and Ds_Complemento becomes
        ' empty. Otherwise the abbreviated street type, a space and the street name are joined.
        ' For type 'R.' and street 'Flores' this gives 'R. Flores'. With no type it gives '
        ' Flores', with a leading space, because only RTrim is applied.
        SQL.AppendLine("       Case When IsNull(A.Nm_Logradouro,'') = '' then A.Ds_Complemento")
        SQL.AppendLine("            Else RTrim(IsNull(E.Ds_AbreviadoTipoLogradouro,'')) + ' ' + RTrim(IsNull(A.Nm_Logradouro,''))")
        SQL.AppendLine("       End As Ds_Endereco,")

        SQL.AppendLine("       A.No_Imovel,")
        SQL.AppendLine("       Case When IsNull(A.Nm_Logradouro,'') = '' Then ''")
        SQL.AppendLine("            Else A.Ds_Complemento")
        SQL.AppendLine("       End As Ds_Complemento,")

        SQL.AppendLine("       IsNull(F.Nm_Bairro,'') As Nm_Bairro")
        SQL.AppendLine("From   Pessoa A")
        ' The inner joins drop anyone whose city or state has no match. The left joins keep people
        ' without a street type or neighbourhood, and IsNull then yields '' for the neighbourhood.
        ' UF is joined only to require that match, since none of its columns are selected.
        SQL.AppendLine("       INNER JOIN Cidade B On B.Cd_Cidade = A.Cd_Cidade")
        SQL.AppendLine("       INNER JOIN UF As C On C.Cd_UF = A.Cd_UF")
        SQL.AppendLine("       LEFT  JOIN TipoLogradouro As E On E.Cd_TipoLogradouro = A.Cd_TipoLogradouro")
        SQL.AppendLine("       LEFT  JOIN Bairro As F On F.Cd_Bairro = A.Cd_Bairro")
        ' A person enters here only as the supplier of an incoming note of this user whose note
        ' type also exists in TipoNF for the same user.
        SQL.AppendLine("       INNER JOIN NotaEntrada G ON G.Cd_Fornecedor = A.Cd_Pessoa")
        SQL.AppendLine("       INNER JOIN TipoNF H On H.Cd_PessoaUsuaria = G.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And H.Cd_TipoNF = G.Cd_TipoNF")
        ' Only the documents are limited to @CdPessoaUsuaria. Pessoa itself carries no user filter
        ' and is reached solely through those documents.
        SQL.AppendLine("WHERE  G.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Convert(Date, G.Dt_Entrega) Between  @DtInicio  and  @DtFinal")


        ' NoTipoSped = 1 keeps the shorter type list, and any other value uses the same list plus
        ' type 255.
        If NoTipoSped = 1 Then
            SQL.AppendLine("         And H.Cd_TipoNF In (1, 3, 6, 21, 28, 29, 103)")
        Else
            SQL.AppendLine("         And H.Cd_TipoNF IN (1,3,6,21,28,29,103,255)")
        End If

        SQL.AppendLine("ORDER BY A.Cd_Pessoa")

        ' Recipients of outgoing notes. Notes with No_StatusNFe 2, 3 or 5 are left out. With
        ' NoTipoSped = 1 only types 101 and 103 count, while any other value accepts every note
        ' type.
        SQL.AppendLine("--Nota Saida")
        SQL.AppendLine("INSERT INTO #Participante")
        SQL.AppendLine("SELECT Distinct")
        SQL.AppendLine("       A.Cd_Pessoa, ")
        SQL.AppendLine("       A.Nm_Pessoa, ")
        SQL.AppendLine("       A.No_TipoPessoa,")
        SQL.AppendLine("       A.Cd_CgcCpf,")

        SQL.AppendLine("       A.Cd_IEstRg, ")
        SQL.AppendLine("       B.Cd_CidadeIBGE,")
        SQL.AppendLine("       '' As Cd_Suframa,")
        SQL.AppendLine("       Case When IsNull(A.Nm_Logradouro,'') = '' then A.Ds_Complemento")
        SQL.AppendLine("            Else RTrim(IsNull(E.Ds_AbreviadoTipoLogradouro,'')) + ' ' + RTrim(IsNull(A.Nm_Logradouro,''))")
        SQL.AppendLine("       End As Ds_Endereco,")

        SQL.AppendLine("       A.No_Imovel,")
        SQL.AppendLine("       Case When IsNull(A.Nm_Logradouro,'') = '' Then ''")
        SQL.AppendLine("            Else A.Ds_Complemento")
        SQL.AppendLine("       End As Ds_Complemento,")

        SQL.AppendLine("       IsNull(F.Nm_Bairro,'') As Nm_Bairro")
        SQL.AppendLine("From   Pessoa A")
        SQL.AppendLine("       INNER JOIN Cidade B On B.Cd_Cidade = A.Cd_Cidade")
        SQL.AppendLine("       INNER JOIN UF As C On C.Cd_UF = A.Cd_UF")
        SQL.AppendLine("       LEFT JOIN TipoLogradouro As E On E.Cd_TipoLogradouro = A.Cd_TipoLogradouro")
        SQL.AppendLine("       LEFT JOIN Bairro As F On F.Cd_Bairro = A.Cd_Bairro")
        SQL.AppendLine("       INNER JOIN NotaSaida G ON G.Cd_Destinatario = A.Cd_Pessoa")
        SQL.AppendLine("WHERE  G.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Converting to Date drops the time, so a note issued at any hour of @DtFinal is still
        ' inside BETWEEN, as Dt_Entrega is in the incoming-note insert.
        SQL.AppendLine("       And Convert(Date,G.Dt_Emissao) Between @DtInicio  and @DtFinal")
        SQL.AppendLine("       And G.No_StatusNFe NOT In (2, 3, 5)")

        If NoTipoSped = 1 Then
            SQL.AppendLine("         And G.Cd_TipoNF In (101, 103)")
        End If

        SQL.AppendLine("ORDER BY A.Cd_Pessoa")
        SQL.AppendLine("")


        ' Modes 1 and 3 take card administrators from receipt records. Every other value, zero
        ' included, takes them from card closings and electronic sales summaries instead.
        If NoModoControleVendaCartao = 1 OrElse _
           NoModoControleVendaCartao = 3 Then

            SQL.AppendLine("")
            SQL.AppendLine("INSERT INTO #Participante")
            SQL.AppendLine("SELECT Distinct ")
            SQL.AppendLine("       Pessoa.Cd_Pessoa, ")
            SQL.AppendLine("       Pessoa.Nm_Pessoa,")
            SQL.AppendLine("       Pessoa.No_TipoPessoa,")
            SQL.AppendLine("       Pessoa.Cd_CgcCpf,")

            SQL.AppendLine("       Pessoa.Cd_IEstRg,")
            SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
            SQL.AppendLine("       '' As Cd_Suframa,")
            SQL.AppendLine("       Case When IsNull(Pessoa.Nm_Logradouro,'') = '' Then Pessoa.Ds_Complemento")
            SQL.AppendLine("            Else RTrim(IsNull(TipoLogradouro.Ds_AbreviadoTipoLogradouro,'')) + ' ' + RTrim(IsNull(Pessoa.Nm_Logradouro,''))")
            SQL.AppendLine("       End As Ds_Endereco,")

            SQL.AppendLine("       Pessoa.No_Imovel,")
            SQL.AppendLine("       Case When IsNull(Pessoa.Nm_Logradouro,'') = '' Then ''")
            SQL.AppendLine("            Else Pessoa.Ds_Complemento")
            SQL.AppendLine("       End As Ds_Complemento,")
            SQL.AppendLine("       IsNull(Bairro.Nm_Bairro,'') As Nm_Bairro")
            ' In each receipt-based insert, the person is the card administrator of the brand set
            ' on the receipt type. TipoRecebimento leads to BandeiraCartao by user and brand, and
            ' Cd_AdministradoraCartao then leads to Pessoa.
            SQL.AppendLine("From   TipoRecebimento")
            SQL.AppendLine("       INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
            SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
            SQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
            SQL.AppendLine("       INNER JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
            SQL.AppendLine("       LEFT  JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
            SQL.AppendLine("       LEFT  JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
            ' Receipts are then linked to fiscal coupons, so an administrator is listed only if a
            ' coupon paid with that receipt type falls in the range. The coupon join matches on
            ' printer, coupon number and emission date.
            SQL.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
            SQL.AppendLine("       INNER JOIN RecebimentoCupom On RecebimentoCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And RecebimentoCupom.No_Recebimento = Recebimento.No_Recebimento")
            SQL.AppendLine("       INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And CupomFiscal.No_Impressora = RecebimentoCupom.No_Impressora")
            SQL.AppendLine("                  And CupomFiscal.No_CupomFiscal = RecebimentoCupom.No_CupomFiscal")
            SQL.AppendLine("                  And CupomFiscal.Dt_Emissao = RecebimentoCupom.Dt_Emissao")
            SQL.AppendLine("WHERE  TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            ' Dt_Movimento is compared as stored, without the conversion to Date that the note
            ' inserts apply.
            SQL.AppendLine("       And CupomFiscal.Dt_Movimento Between @DtInicio And @DtFinal")
            SQL.AppendLine("ORDER BY Pessoa.Cd_Pessoa")


            ' Same administrator path, but reached through receipts tied to outgoing notes instead
            ' of coupons, and filtered by the note's emission day.
            SQL.AppendLine("INSERT INTO #Participante")
            SQL.AppendLine("Select Distinct")
            SQL.AppendLine("       Pessoa.Cd_Pessoa,")
            SQL.AppendLine("       Pessoa.Nm_Pessoa,")
            SQL.AppendLine("       Pessoa.No_TipoPessoa,")
            SQL.AppendLine("       Pessoa.Cd_CgcCpf,")

            SQL.AppendLine("       Pessoa.Cd_IEstRg,")
            SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
            SQL.AppendLine("       '' As Cd_Suframa,")
            SQL.AppendLine("    Case When IsNull(Pessoa.Nm_Logradouro,'') = '' Then Pessoa.Ds_Complemento")
            SQL.AppendLine("            Else RTrim(IsNull(TipoLogradouro.Ds_AbreviadoTipoLogradouro,'')) + ' ' + RTrim(IsNull(Pessoa.Nm_Logradouro,''))")
            SQL.AppendLine("       End As Ds_Endereco,")

            SQL.AppendLine("       Pessoa.No_Imovel,")
            SQL.AppendLine("       Case When IsNull(Pessoa.Nm_Logradouro,'') = '' Then ''")
            SQL.AppendLine("            Else Pessoa.Ds_Complemento")
            SQL.AppendLine("       End As Ds_Complemento,")
            SQL.AppendLine("       IsNull(Bairro.Nm_Bairro,'') As Nm_Bairro")
            SQL.AppendLine("From TipoRecebimento")
            SQL.AppendLine("       INNER Join BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
            SQL.AppendLine("       INNER Join Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
            SQL.AppendLine("       INNER Join Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
            SQL.AppendLine("       INNER Join UF On UF.Cd_UF = Pessoa.Cd_UF")
            SQL.AppendLine("       Left  Join TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
            SQL.AppendLine("       Left  Join Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
            SQL.AppendLine("       INNER Join Recebimento On Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
            SQL.AppendLine("       INNER Join RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
            SQL.AppendLine("       INNER Join NotaSaida On NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
            SQL.AppendLine("                  And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
            SQL.AppendLine("WHERE  TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("       And CONVERT(date, NotaSaida.Dt_Emissao) Between @DtInicio And @DtFinal")
            SQL.AppendLine("ORDER BY Pessoa.Cd_Pessoa")

            ' Third receipt source: receipts of document type 10 launched in the range, with no
            ' coupon or note required. This insert is only emitted together with the two above.
            SQL.AppendLine("INSERT INTO #Participante")
            SQL.AppendLine("SELECT Distinct ")
            SQL.AppendLine("       Pessoa.Cd_Pessoa, ")
            SQL.AppendLine("       Pessoa.Nm_Pessoa, ")
            SQL.AppendLine("       Pessoa.No_TipoPessoa,")
            SQL.AppendLine("       Pessoa.Cd_CgcCpf,")

            SQL.AppendLine("       Pessoa.Cd_IEstRg,")
            SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
            SQL.AppendLine("       '' As Cd_Suframa,")
            SQL.AppendLine("       Case When IsNull(Pessoa.Nm_Logradouro,'') = '' Then Pessoa.Ds_Complemento")
            SQL.AppendLine("            Else RTrim(IsNull(TipoLogradouro.Ds_AbreviadoTipoLogradouro,'')) + ' ' + RTrim(IsNull(Pessoa.Nm_Logradouro,''))")
            SQL.AppendLine("       End As Ds_Endereco,")

            SQL.AppendLine("       Pessoa.No_Imovel,")
            SQL.AppendLine("       Case When IsNull(Pessoa.Nm_Logradouro,'') = '' Then ''")
            SQL.AppendLine("            Else Pessoa.Ds_Complemento")
            SQL.AppendLine("       End As Ds_Complemento,")
            SQL.AppendLine("       IsNull(Bairro.Nm_Bairro,'') As Nm_Bairro")
            SQL.AppendLine("From   TipoRecebimento")
            SQL.AppendLine("       INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
            SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
            SQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
            SQL.AppendLine("       INNER JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
            SQL.AppendLine("       LEFT  JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
            SQL.AppendLine("       LEFT  JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
            SQL.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
            SQL.AppendLine("WHERE  TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("       And Recebimento.Dt_Lancamento Between @DtInicio And @DtFinal")
            SQL.AppendLine("       And Recebimento.Tp_DocDebito = 10")
            SQL.AppendLine("")

        Else

            SQL.AppendLine("")
            SQL.AppendLine("INSERT INTO #Participante")
            SQL.AppendLine("SELECT Distinct")
            SQL.AppendLine("       Pessoa.Cd_Pessoa,")
            SQL.AppendLine("       Pessoa.Nm_Pessoa, ")
            SQL.AppendLine("       Pessoa.No_TipoPessoa,")
            SQL.AppendLine("       Pessoa.Cd_CgcCpf,")


            SQL.AppendLine("       Pessoa.Cd_IEstRg,")
            SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
            SQL.AppendLine("       '' As Cd_Suframa,")
            SQL.AppendLine("       Case When IsNull(Pessoa.Nm_Logradouro,'') = '' Then Pessoa.Ds_Complemento")
            SQL.AppendLine("            Else RTrim(IsNull(TipoLogradouro.Ds_AbreviadoTipoLogradouro,'')) + ' ' + RTrim(IsNull(Pessoa.Nm_Logradouro,''))")
            SQL.AppendLine("       End As Ds_Endereco,")

            SQL.AppendLine("       Pessoa.No_Imovel,")
            SQL.AppendLine("       Case When IsNull(Pessoa.Nm_Logradouro,'') = '' Then ''")
            SQL.AppendLine("            Else Pessoa.Ds_Complemento")
            SQL.AppendLine("       End As Ds_Complemento,")
            SQL.AppendLine("       IsNull(Bairro.Nm_Bairro,'') As Nm_Bairro")
            ' Card-closing source. Here the person comes from the closing's own
            ' Cd_AdministradoraCartao, not from the brand. The parcel and brand joins only require
            ' the closing to have at least one parcel whose brand exists for this user.
            SQL.AppendLine("From   FechamentoCartao")
            SQL.AppendLine("       INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
            SQL.AppendLine("       INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
            SQL.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
            SQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
            SQL.AppendLine("       INNER JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
            SQL.AppendLine("       LEFT  JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
            SQL.AppendLine("       LEFT  JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
            SQL.AppendLine("WHERE  FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            ' Dt_FechamentoCartao is compared as stored, with no conversion to Date.
            SQL.AppendLine("       And FechamentoCartao.Dt_FechamentoCartao Between @DtInicio And @DtFinal")
            SQL.AppendLine("")

            ' This insert builds the address without the empty-street test used elsewhere, and it
            ' copies the complement as is. A person with no street type and no street name
            ' therefore gets a single space as Ds_Endereco.
            SQL.AppendLine("    -- Extrato EDi")
            SQL.AppendLine("INSERT INTO #Participante")
            SQL.AppendLine("SELECT Distinct")
            SQL.AppendLine("       Pessoa.Cd_Pessoa, ")
            SQL.AppendLine("       Pessoa.Nm_Pessoa, ")
            SQL.AppendLine("       Pessoa.No_TipoPessoa,")
            SQL.AppendLine("       Pessoa.Cd_CgcCpf,")

            SQL.AppendLine("       Pessoa.Cd_IEstRg,")
            SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
            SQL.AppendLine("       '' As Cd_Suframa,")
            SQL.AppendLine("       RTrim(IsNull(TipoLogradouro.Ds_AbreviadoTipoLogradouro,'')) + ' ' + RTrim(IsNull(Pessoa.Nm_Logradouro,'')) As Ds_Endereco,")

            SQL.AppendLine("       Pessoa.No_Imovel,")
            SQL.AppendLine("       Pessoa.Ds_Complemento, ")
            SQL.AppendLine("       IsNull(Bairro.Nm_Bairro,'') As Nm_Bairro")
            SQL.AppendLine("FROM     ResumoEletronicoCartaoEDI")
            SQL.AppendLine("         INNER JOIN  BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
            SQL.AppendLine("                    And BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
            SQL.AppendLine("                    And BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
            SQL.AppendLine("		 INNER JOIN  BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
            SQL.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = BandeiraCartaoContratoEDI.Cd_BandeiraCartao		")
            SQL.AppendLine("		 INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
            SQL.AppendLine("         INNER JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
            SQL.AppendLine("         INNER JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
            SQL.AppendLine("         LEFT  JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
            SQL.AppendLine("         LEFT  JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
            SQL.AppendLine("WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("         And ResumoEletronicoCartaoEDI.Dt_ResumoVenda Between @DtInicio And @DtFinal")
            ' Only summaries with No_TipoResumoVenda = 1 count. The Ic_Duplicado <> 1 test is
            ' unknown when Ic_Duplicado is NULL, so such rows are excluded as well.
            SQL.AppendLine("         And ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 1")
            SQL.AppendLine("		 And ResumoEletronicoCartaoEDI.Ic_Duplicado <> 1")
        End If

        SQL.AppendLine("INSERT INTO #Participante")
        SQL.AppendLine("SELECT Distinct")
        SQL.AppendLine("       Pessoa.Cd_Pessoa, ")
        SQL.AppendLine("       Pessoa.Nm_Pessoa, ")
        SQL.AppendLine("       Pessoa.No_TipoPessoa,")
        SQL.AppendLine("       Pessoa.Cd_CgcCpf,")

        SQL.AppendLine("       Pessoa.Cd_IEstRg,")
        SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
        SQL.AppendLine("       '' As Cd_Suframa,")
        ' This uses the same address form as the supplier, customer, receipt and closing inserts.
        ' The carrier insert runs in every card mode and for every NoTipoSped.
        SQL.AppendLine("       Case When IsNull(Pessoa.Nm_Logradouro,'') = '' Then Pessoa.Ds_Complemento")
        SQL.AppendLine("            Else RTrim(IsNull(TipoLogradouro.Ds_AbreviadoTipoLogradouro,'')) + ' ' + RTrim(IsNull(Pessoa.Nm_Logradouro,''))")
        SQL.AppendLine("       End As Ds_Endereco,")
        SQL.AppendLine("       Pessoa.No_Imovel,")
        SQL.AppendLine("       Case When IsNull(Pessoa.Nm_Logradouro,'') = '' Then ''")
        SQL.AppendLine("            Else Pessoa.Ds_Complemento")
        SQL.AppendLine("       End As Ds_Complemento,")
        SQL.AppendLine("       IsNull(Bairro.Nm_Bairro,'') As Nm_Bairro")
        ' Carriers come from transport documents through CTRC.Cd_Fornecedor, filtered by
        ' Dt_EmissaoCtrc as stored.
        SQL.AppendLine("From   CTRC")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = CTRC.Cd_Fornecedor")
        SQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        SQL.AppendLine("       INNER JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        SQL.AppendLine("       LEFT  JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        SQL.AppendLine("       LEFT  JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        SQL.AppendLine("WHERE  CTRC.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And CTRC.Dt_EmissaoCtrc Between @DtInicio And @DtFinal")
        SQL.AppendLine("")

        ' QtRegistroRetornado counts the distinct rows of #Participante, so it matches the rows
        ' returned here. The
        ' same count repeats on every row. There is no ORDER BY, so the row order is not
        ' guaranteed, whatever the inserts sorted by.
        SQL.AppendLine("SELECT Distinct")
        SQL.AppendLine("      (Select Count(*) As QtRegistroRetornado")
        ' SQL Server requires the derived table to have an alias, here P, for this subquery to be
        ' accepted.
        SQL.AppendLine("       From    (Select Distinct * From #Participante) As P) As QtRegistroRetornado,")

        ' The result columns drop the underscores, so whatever reads this result must use these
        ' names, not the table's.
        SQL.AppendLine("       Cd_Pessoa As CdPessoa,")
        SQL.AppendLine("       Nm_Pessoa As NmPessoa,")
        SQL.AppendLine("       No_TipoPessoa As NoTipoPessoa,")
        SQL.AppendLine("       Cd_CgcCpf As CdCgcCpf,")

        SQL.AppendLine("       Cd_IEstRg  As CdIEstRg,")
        SQL.AppendLine("       Cd_CidadeIBGE As CdCidadeIBGE,")
        SQL.AppendLine("       Cd_Suframa As CdSuframa,")
        SQL.AppendLine("       Ds_Endereco As DsEndereco,")
        SQL.AppendLine("       No_Imovel As NoImovel,")
        SQL.AppendLine("       Ds_Complemento As DsComplemento,")
        SQL.AppendLine("       Nm_Bairro As NmBairro")
        SQL.AppendLine("FROM   #Participante")
        ' Only text is returned; #Participante exists only once the caller executes the batch.
        Return SQL.ToString
    End Function

#End Region

#Region "Registro 0175"

    Friend Shared Function _registroSped0175SQL() As String
        Dim SQL As New StringBuilder

        ' TOP 1 together with the descending ORDER BY keeps only the latest change in the range.
        SQL.AppendLine("SELECT   TOP 1 ")
        ' The person type comes from the current Pessoa row, while name, document and address come
        ' from the history row.
        SQL.AppendLine("         Pessoa.No_TipoPessoa As NoTipoPessoa,")
        SQL.AppendLine("         CONVERT(Date, HistoricoPessoa.Dt_Alteracao) As DtAlteracao,")
        SQL.AppendLine("         HistoricoPessoa.Nm_Pessoa As NmPessoa,")
        SQL.AppendLine("         HistoricoPessoa.Cd_CgcCpf As CdCgcCpf,")
        ' Unlike register 0150, city and neighbourhood come from left joins without IsNull, so a
        ' history row lacking them returns NULL here. The street type is returned as its code, and
        ' the UF and TipoLogradouro joins contribute no selected column.
        SQL.AppendLine("		 B.Cd_CidadeIBGE As CdCidadeIBGE,")
        SQL.AppendLine("		 HistoricoPessoa.Cd_TipoLogradouro As CdTipoLogradouro,")
        SQL.AppendLine("		 HistoricoPessoa.Nm_Logradouro As NmLogradouro,")
        SQL.AppendLine("		 HistoricoPessoa.No_Imovel As NoImovel,")
        SQL.AppendLine("		 HistoricoPessoa.Ds_Complemento As DsComplemento,")
        SQL.AppendLine("		 F.Nm_Bairro As NmBairro")
        SQL.AppendLine("FROM     HistoricoPessoa")
        SQL.AppendLine("         LEFT JOIN Cidade B On B.Cd_Cidade = HistoricoPessoa.Cd_Cidade")
        SQL.AppendLine("         LEFT JOIN UF As C On C.Cd_UF = HistoricoPessoa.Cd_UF")
        SQL.AppendLine("         LEFT JOIN TipoLogradouro As E On E.Cd_TipoLogradouro = HistoricoPessoa.Cd_TipoLogradouro")
        SQL.AppendLine("         LEFT JOIN Bairro As F On F.Cd_Bairro = HistoricoPessoa.Cd_Bairro")
        ' The inner join to Pessoa requires the person to still exist.
        SQL.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = HistoricoPessoa.Cd_Pessoa")
        SQL.AppendLine("WHERE   HistoricoPessoa.Cd_Pessoa = @CdPessoa")
        ' Converting Dt_Alteracao to Date drops the time, so a change at any hour of @DtFinal is
        ' still inside the range.
        SQL.AppendLine("        And CONVERT(Date, HistoricoPessoa.Dt_Alteracao) Between @DtInicio And @DtFinal")
        SQL.AppendLine("ORDER BY Dt_Alteracao DESC")
        Return SQL.ToString
    End Function

#End Region

End Class
