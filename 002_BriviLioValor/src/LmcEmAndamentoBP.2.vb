' Loads the records matching a user, product and date from the data layer and returns them as a
' list of LmcEmAndamentoBO objects. Consultar gets its data-access object from FabricaDeDados,
' opens the shared BDados connection, checks permission through _acessoPermitido, and then asks
' the DAL's _consultar for a DbDataReader. It copies the named columns of each row into a new
' business object. Each column is tested against DBNull first and replaced by a fixed default when
' absent, so none of the properties set here ever receives DBNull. The Finally block closes the
' connection and the reader whether the load finishes or throws.
Imports BriviLio.Valor.GlobalResources
Imports BriviLio.Valor.Comum.Utilitarios
Imports BriviLio.Valor.Comum.BancoDeDados
Imports BriviLio.Valor.Comum.Constantes
Imports System.Transactions
Imports BriviLio.Valor.Comum

Partial Public Class LmcEmAndamentoBP
    ''' <summary>
    ''' The three filters are optional: zero for the two codes and #1/1/0001# (Date.MinValue) for
    ''' the date. They are passed unchanged to _consultar, so what a zero code or the minimum date
    ''' means as a filter is decided there, not here. The result is a new list built on each call,
    ''' one object per reader row, in the order the reader returns the rows. When no row matches,
    ''' the list is returned empty rather than Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal DtLmc As Date = #1/1/0001#) As List(Of LmcEmAndamentoBO)
        ' The DAL is obtained through the factory's interface rather than created directly, so
        ' this method depends only on ILmcEmAndamentoDAL's _consultar. The factory call sits
        ' outside the Try. An exception raised while creating the DAL therefore leaves before any
        ' connection is opened, and the Finally block is not reached.
        Dim oDAL As ILmcEmAndamentoDAL = FabricaDeDados.FabricarLmcEmAndamentoDAL()

        ' Starts as Nothing so the Finally block can tell whether _consultar ever returned a
        ' reader. If the permission check throws, or _consultar fails, drDados stays Nothing and
        ' the Close call is skipped instead of failing on a null reference.
        Dim drDados As Common.DbDataReader = Nothing

        ' Holds the LmcEmAndamentoBO objects built from the reader rows, one per row. It is
        ' created before the Try, so the Return at the end gives the caller a non-null list even
        ' when the loop body never runs.
        Dim ListaKardexBO As New List(Of LmcEmAndamentoBO)

        ' Everything that touches the shared BDados connection runs inside this Try. That way the
        ' Finally block closes the connection on every path out of the block: normal completion,
        ' the permission exception, or any failure while reading or converting column values.
        Try
            ' The connection is opened before the permission check, because _acessoPermitido is
            ' called after this point and may depend on it. Every later call here also uses
            ' BDados, including _consultar and each LmcEmAndamentoBO constructor. If access is
            ' denied, the exception still reaches the Finally block, which closes the connection
            ' again.
            BDados.AbrirConexao()

            '-- Valida acesso
            If Not _acessoPermitido("Consultar") Then
                ' Denial is reported by throwing, not by returning an empty list, so a caller
                ' cannot mistake "not allowed" for "no matching records". The
                ' ErroGenericoException passes through the Catch below, which rethrows it
                ' unchanged, and reaches the caller after the connection has been closed.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            '-- Busca objetos no banco
            drDados = oDAL._consultar(BDados, CdPessoaUsuaria, CdProduto, DtLmc)

            '-- Transfere dados para objetos de negócio
            While drDados.Read

                ' Each row gets a fresh business object built with the same BDados instance this
                ' method opened. So every object in the returned list shares this connection
                ' holder, and that connection is closed in the Finally block before the list is
                ' returned.
                Dim Objeto As New LmcEmAndamentoBO(BDados)

                ' Every column below follows the same rule. The reader's value is read by column
                ' name, checked against DBNull.Value, and assigned if present; otherwise the
                ' property gets a fixed default for its kind. Reading by name means a column
                ' missing from the result set raises an exception on that line rather than being
                ' skipped, and the order of the blocks does not affect the result.
                With Objeto

                    ' Integer-like code columns fall back to 0 when NULL. Example: a row with
                    ' Cd_Kardex = 57 sets CdKardex to 57, and a NULL Cd_Kardex sets it to 0. So
                    ' after loading, a stored zero cannot be told apart from a missing value. The
                    ' reader returns an Object, which is converted to the property's type on
                    ' assignment; a value that cannot convert throws and leaves through the Catch.
                    If drDados("Cd_Kardex") IsNot DBNull.Value Then
                        .CdKardex = drDados("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If

                    If drDados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drDados("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drDados("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = drDados("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If drDados("Cd_SisTubulacao") IsNot DBNull.Value Then
                        .CdSisTubulacao = drDados("Cd_SisTubulacao")
                    Else
                        .CdSisTubulacao = 0
                    End If

                    ' Text columns fall back to String.Empty instead of Nothing. Code that reads
                    ' DsJustificativa or the other Ds_ properties can then call string members on
                    ' them without a null check, but it cannot distinguish a NULL column from an
                    ' empty one.
                    If drDados("Ds_Justificativa") IsNot DBNull.Value Then
                        .DsJustificativa = drDados("Ds_Justificativa")
                    Else
                        .DsJustificativa = String.Empty
                    End If

                    ' The column is read under the exact name Ds_JustifivativaQueJaExistia, and
                    ' the property keeps the same spelling. Renaming either side alone would break
                    ' the lookup or the assignment, so both must change together with the query in
                    ' _consultar.
                    If drDados("Ds_JustifivativaQueJaExistia") IsNot DBNull.Value Then
                        .DsJustifivativaQueJaExistia = drDados("Ds_JustifivativaQueJaExistia")
                    Else
                        .DsJustifivativaQueJaExistia = String.Empty
                    End If

                    ' The five Ds_Observacao columns, numbered 1 through 5, are loaded one by one,
                    ' each with its own DBNull test. A NULL in one of them sets only that property
                    ' to String.Empty and leaves the others with their database values.
                    If drDados("Ds_Observacao1") IsNot DBNull.Value Then
                        .DsObservacao1 = drDados("Ds_Observacao1")
                    Else
                        .DsObservacao1 = String.Empty
                    End If

                    If drDados("Ds_Observacao2") IsNot DBNull.Value Then
                        .DsObservacao2 = drDados("Ds_Observacao2")
                    Else
                        .DsObservacao2 = String.Empty
                    End If

                    If drDados("Ds_Observacao3") IsNot DBNull.Value Then
                        .DsObservacao3 = drDados("Ds_Observacao3")
                    Else
                        .DsObservacao3 = String.Empty
                    End If

                    If drDados("Ds_Observacao4") IsNot DBNull.Value Then
                        .DsObservacao4 = drDados("Ds_Observacao4")
                    Else
                        .DsObservacao4 = String.Empty
                    End If

                    If drDados("Ds_Observacao5") IsNot DBNull.Value Then
                        .DsObservacao5 = drDados("Ds_Observacao5")
                    Else
                        .DsObservacao5 = String.Empty
                    End If

                    ' Ds_Precos and Ds_Tanques are copied as plain strings with the same
                    ' empty-string fallback. Any structure inside those texts is not parsed here,
                    ' so consumers receive whatever the query returns.
                    If drDados("Ds_Precos") IsNot DBNull.Value Then
                        .DsPrecos = drDados("Ds_Precos")
                    Else
                        .DsPrecos = String.Empty
                    End If

                    If drDados("Ds_Tanques") IsNot DBNull.Value Then
                        .DsTanques = drDados("Ds_Tanques")
                    Else
                        .DsTanques = String.Empty
                    End If

                    ' Date columns fall back to Nothing. If DtLmc and the DtNF properties are of
                    ' type Date, Nothing there is #1/1/0001#, the same value used as the default
                    ' of this method's DtLmc parameter. A NULL date then reads back as the minimum
                    ' date rather than as an absent value.
                    If drDados("Dt_Lmc") IsNot DBNull.Value Then
                        .DtLmc = drDados("Dt_Lmc")
                    Else
                        .DtLmc = Nothing
                    End If

                    ' Dt_NF1 through Dt_NF6 are handled independently. For example, if Dt_NF1 is
                    ' filled and Dt_NF3 is NULL, DtNF1 gets its date while DtNF3 gets Nothing.
                    ' Nothing here requires the numbered dates to be filled in order.
                    If drDados("Dt_NF1") IsNot DBNull.Value Then
                        .DtNF1 = drDados("Dt_NF1")
                    Else
                        .DtNF1 = Nothing
                    End If

                    If drDados("Dt_NF2") IsNot DBNull.Value Then
                        .DtNF2 = drDados("Dt_NF2")
                    Else
                        .DtNF2 = Nothing
                    End If

                    If drDados("Dt_NF3") IsNot DBNull.Value Then
                        .DtNF3 = drDados("Dt_NF3")
                    Else
                        .DtNF3 = Nothing
                    End If

                    If drDados("Dt_NF4") IsNot DBNull.Value Then
                        .DtNF4 = drDados("Dt_NF4")
                    Else
                        .DtNF4 = Nothing
                    End If

                    If drDados("Dt_NF5") IsNot DBNull.Value Then
                        .DtNF5 = drDados("Dt_NF5")
                    Else
                        .DtNF5 = Nothing
                    End If

                    If drDados("Dt_NF6") IsNot DBNull.Value Then
                        .DtNF6 = drDados("Dt_NF6")
                    Else
                        .DtNF6 = Nothing
                    End If

                    ' Flag columns fall back to False, so a NULL flag is treated exactly like a
                    ' stored False once loaded. The value read is converted to the Boolean
                    ' property on assignment; a non-convertible value throws and ends the load
                    ' through the Catch.
                    If drDados("Ic_AjustarDiferencaLMC") IsNot DBNull.Value Then
                        .IcAjustarDiferencaLMC = drDados("Ic_AjustarDiferencaLMC")
                    Else
                        .IcAjustarDiferencaLMC = False
                    End If

                    If drDados("Ic_DiferencaMenorQuePermitido") IsNot DBNull.Value Then
                        .IcDiferencaMenorQuePermitido = drDados("Ic_DiferencaMenorQuePermitido")
                    Else
                        .IcDiferencaMenorQuePermitido = False
                    End If

                    If drDados("Ic_IgnorarEstoqueAcimaCapacidadeTanque") IsNot DBNull.Value Then
                        .IcIgnorarEstoqueAcimaCapacidadeTanque = drDados("Ic_IgnorarEstoqueAcimaCapacidadeTanque")
                    Else
                        .IcIgnorarEstoqueAcimaCapacidadeTanque = False
                    End If

                    ' IcNaoConcluir follows the same False-on-NULL rule as the other flags. Any
                    ' logic elsewhere that reads this flag will see False for rows where the
                    ' column was never set.
                    If drDados("Ic_NaoConcluir") IsNot DBNull.Value Then
                        .IcNaoConcluir = drDados("Ic_NaoConcluir")
                    Else
                        .IcNaoConcluir = False
                    End If

                    If drDados("Ic_PerguntarDiferencaAcimaPermitido") IsNot DBNull.Value Then
                        .IcPerguntarDiferencaAcimaPermitido = drDados("Ic_PerguntarDiferencaAcimaPermitido")
                    Else
                        .IcPerguntarDiferencaAcimaPermitido = False
                    End If

                    ' IcSincronizado is loaded with the same False fallback. A row whose column is
                    ' NULL is therefore reported as not synchronized.
                    If drDados("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drDados("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    ' The six Nm_EstAbeTanq columns, numbered 1 through 6, are text and default to
                    ' String.Empty. They are read separately from the numeric Qt_EstAbeTanq
                    ' columns further down, so a name can be empty while its matching quantity is
                    ' non-zero, or the other way round.
                    If drDados("Nm_EstAbeTanq1") IsNot DBNull.Value Then
                        .NmEstAbeTanq1 = drDados("Nm_EstAbeTanq1")
                    Else
                        .NmEstAbeTanq1 = String.Empty
                    End If

                    If drDados("Nm_EstAbeTanq2") IsNot DBNull.Value Then
                        .NmEstAbeTanq2 = drDados("Nm_EstAbeTanq2")
                    Else
                        .NmEstAbeTanq2 = String.Empty
                    End If

                    If drDados("Nm_EstAbeTanq3") IsNot DBNull.Value Then
                        .NmEstAbeTanq3 = drDados("Nm_EstAbeTanq3")
                    Else
                        .NmEstAbeTanq3 = String.Empty
                    End If

                    If drDados("Nm_EstAbeTanq4") IsNot DBNull.Value Then
                        .NmEstAbeTanq4 = drDados("Nm_EstAbeTanq4")
                    Else
                        .NmEstAbeTanq4 = String.Empty
                    End If

                    If drDados("Nm_EstAbeTanq5") IsNot DBNull.Value Then
                        .NmEstAbeTanq5 = drDados("Nm_EstAbeTanq5")
                    Else
                        .NmEstAbeTanq5 = String.Empty
                    End If

                    If drDados("Nm_EstAbeTanq6") IsNot DBNull.Value Then
                        .NmEstAbeTanq6 = drDados("Nm_EstAbeTanq6")
                    Else
                        .NmEstAbeTanq6 = String.Empty
                    End If

                    ' The six Nm_EstFecTanq columns, numbered 1 through 6, follow the same pattern
                    ' as the Nm_EstAbeTanq group above: String.Empty when NULL, with no link
                    ' checked between a name and its quantity.
                    If drDados("Nm_EstFecTanq1") IsNot DBNull.Value Then
                        .NmEstFecTanq1 = drDados("Nm_EstFecTanq1")
                    Else
                        .NmEstFecTanq1 = String.Empty
                    End If

                    If drDados("Nm_EstFecTanq2") IsNot DBNull.Value Then
                        .NmEstFecTanq2 = drDados("Nm_EstFecTanq2")
                    Else
                        .NmEstFecTanq2 = String.Empty
                    End If

                    If drDados("Nm_EstFecTanq3") IsNot DBNull.Value Then
                        .NmEstFecTanq3 = drDados("Nm_EstFecTanq3")
                    Else
                        .NmEstFecTanq3 = String.Empty
                    End If

                    If drDados("Nm_EstFecTanq4") IsNot DBNull.Value Then
                        .NmEstFecTanq4 = drDados("Nm_EstFecTanq4")
                    Else
                        .NmEstFecTanq4 = String.Empty
                    End If

                    If drDados("Nm_EstFecTanq5") IsNot DBNull.Value Then
                        .NmEstFecTanq5 = drDados("Nm_EstFecTanq5")
                    Else
                        .NmEstFecTanq5 = String.Empty
                    End If

                    If drDados("Nm_EstFecTanq6") IsNot DBNull.Value Then
                        .NmEstFecTanq6 = drDados("Nm_EstFecTanq6")
                    Else
                        .NmEstFecTanq6 = String.Empty
                    End If

                    ' NmProduto is text loaded from the query. It falls back to String.Empty, so a
                    ' product whose name is NULL still yields a usable, non-null string.
                    If drDados("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = drDados("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    ' No_Atualizacao defaults to 0 when NULL, like most numeric columns in this
                    ' method.
                    If drDados("No_Atualizacao") IsNot DBNull.Value Then
                        .NoAtualizacao = drDados("No_Atualizacao")
                    Else
                        .NoAtualizacao = 0
                    End If

                    ' Unlike the other numeric columns, a NULL No_BDFezAtualizacao becomes -1, not
                    ' 0. A stored 0 is therefore kept distinct from a missing value. Example: NULL
                    ' gives NoBDFezAtualizacao = -1, while a stored 0 gives 0. Code that tests
                    ' this property must treat -1 as "no value in the row".
                    If drDados("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = drDados("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If

                    ' The twenty No_Bico columns, numbered 1 through 20, are read in text order
                    ' (1, 10 to 19, 2, 20, 3 to 9) rather than numeric order. Each lookup is by
                    ' name, so this order changes nothing. When adding a column, place it anywhere
                    ' in the sequence as long as the name and property match.
                    If drDados("No_Bico1") IsNot DBNull.Value Then
                        .NoBico1 = drDados("No_Bico1")
                    Else
                        .NoBico1 = 0
                    End If

                    If drDados("No_Bico10") IsNot DBNull.Value Then
                        .NoBico10 = drDados("No_Bico10")
                    Else
                        .NoBico10 = 0
                    End If

                    If drDados("No_Bico11") IsNot DBNull.Value Then
                        .NoBico11 = drDados("No_Bico11")
                    Else
                        .NoBico11 = 0
                    End If

                    If drDados("No_Bico12") IsNot DBNull.Value Then
                        .NoBico12 = drDados("No_Bico12")
                    Else
                        .NoBico12 = 0
                    End If

                    If drDados("No_Bico13") IsNot DBNull.Value Then
                        .NoBico13 = drDados("No_Bico13")
                    Else
                        .NoBico13 = 0
                    End If

                    If drDados("No_Bico14") IsNot DBNull.Value Then
                        .NoBico14 = drDados("No_Bico14")
                    Else
                        .NoBico14 = 0
                    End If

                    If drDados("No_Bico15") IsNot DBNull.Value Then
                        .NoBico15 = drDados("No_Bico15")
                    Else
                        .NoBico15 = 0
                    End If

                    If drDados("No_Bico16") IsNot DBNull.Value Then
                        .NoBico16 = drDados("No_Bico16")
                    Else
                        .NoBico16 = 0
                    End If

                    If drDados("No_Bico17") IsNot DBNull.Value Then
                        .NoBico17 = drDados("No_Bico17")
                    Else
                        .NoBico17 = 0
                    End If

                    If drDados("No_Bico18") IsNot DBNull.Value Then
                        .NoBico18 = drDados("No_Bico18")
                    Else
                        .NoBico18 = 0
                    End If

                    If drDados("No_Bico19") IsNot DBNull.Value Then
                        .NoBico19 = drDados("No_Bico19")
                    Else
                        .NoBico19 = 0
                    End If

                    If drDados("No_Bico2") IsNot DBNull.Value Then
                        .NoBico2 = drDados("No_Bico2")
                    Else
                        .NoBico2 = 0
                    End If

                    If drDados("No_Bico20") IsNot DBNull.Value Then
                        .NoBico20 = drDados("No_Bico20")
                    Else
                        .NoBico20 = 0
                    End If

                    If drDados("No_Bico3") IsNot DBNull.Value Then
                        .NoBico3 = drDados("No_Bico3")
                    Else
                        .NoBico3 = 0
                    End If

                    If drDados("No_Bico4") IsNot DBNull.Value Then
                        .NoBico4 = drDados("No_Bico4")
                    Else
                        .NoBico4 = 0
                    End If

                    If drDados("No_Bico5") IsNot DBNull.Value Then
                        .NoBico5 = drDados("No_Bico5")
                    Else
                        .NoBico5 = 0
                    End If

                    If drDados("No_Bico6") IsNot DBNull.Value Then
                        .NoBico6 = drDados("No_Bico6")
                    Else
                        .NoBico6 = 0
                    End If

                    If drDados("No_Bico7") IsNot DBNull.Value Then
                        .NoBico7 = drDados("No_Bico7")
                    Else
                        .NoBico7 = 0
                    End If

                    If drDados("No_Bico8") IsNot DBNull.Value Then
                        .NoBico8 = drDados("No_Bico8")
                    Else
                        .NoBico8 = 0
                    End If

                    If drDados("No_Bico9") IsNot DBNull.Value Then
                        .NoBico9 = drDados("No_Bico9")
                    Else
                        .NoBico9 = 0
                    End If

                    ' The twenty No_EncAbe columns, numbered 1 through 20, are numeric and default
                    ' to 0 when NULL. Like the bico group, they are listed in text order, which
                    ' has no effect because each value is fetched by column name.
                    If drDados("No_EncAbe1") IsNot DBNull.Value Then
                        .NoEncAbe1 = drDados("No_EncAbe1")
                    Else
                        .NoEncAbe1 = 0
                    End If

                    If drDados("No_EncAbe10") IsNot DBNull.Value Then
                        .NoEncAbe10 = drDados("No_EncAbe10")
                    Else
                        .NoEncAbe10 = 0
                    End If

                    If drDados("No_EncAbe11") IsNot DBNull.Value Then
                        .NoEncAbe11 = drDados("No_EncAbe11")
                    Else
                        .NoEncAbe11 = 0
                    End If

                    If drDados("No_EncAbe12") IsNot DBNull.Value Then
                        .NoEncAbe12 = drDados("No_EncAbe12")
                    Else
                        .NoEncAbe12 = 0
                    End If

                    If drDados("No_EncAbe13") IsNot DBNull.Value Then
                        .NoEncAbe13 = drDados("No_EncAbe13")
                    Else
                        .NoEncAbe13 = 0
                    End If

                    If drDados("No_EncAbe14") IsNot DBNull.Value Then
                        .NoEncAbe14 = drDados("No_EncAbe14")
                    Else
                        .NoEncAbe14 = 0
                    End If

                    If drDados("No_EncAbe15") IsNot DBNull.Value Then
                        .NoEncAbe15 = drDados("No_EncAbe15")
                    Else
                        .NoEncAbe15 = 0
                    End If

                    If drDados("No_EncAbe16") IsNot DBNull.Value Then
                        .NoEncAbe16 = drDados("No_EncAbe16")
                    Else
                        .NoEncAbe16 = 0
                    End If

                    If drDados("No_EncAbe17") IsNot DBNull.Value Then
                        .NoEncAbe17 = drDados("No_EncAbe17")
                    Else
                        .NoEncAbe17 = 0
                    End If

                    If drDados("No_EncAbe18") IsNot DBNull.Value Then
                        .NoEncAbe18 = drDados("No_EncAbe18")
                    Else
                        .NoEncAbe18 = 0
                    End If

                    If drDados("No_EncAbe19") IsNot DBNull.Value Then
                        .NoEncAbe19 = drDados("No_EncAbe19")
                    Else
                        .NoEncAbe19 = 0
                    End If

                    If drDados("No_EncAbe2") IsNot DBNull.Value Then
                        .NoEncAbe2 = drDados("No_EncAbe2")
                    Else
                        .NoEncAbe2 = 0
                    End If

                    If drDados("No_EncAbe20") IsNot DBNull.Value Then
                        .NoEncAbe20 = drDados("No_EncAbe20")
                    Else
                        .NoEncAbe20 = 0
                    End If

                    If drDados("No_EncAbe3") IsNot DBNull.Value Then
                        .NoEncAbe3 = drDados("No_EncAbe3")
                    Else
                        .NoEncAbe3 = 0
                    End If

                    If drDados("No_EncAbe4") IsNot DBNull.Value Then
                        .NoEncAbe4 = drDados("No_EncAbe4")
                    Else
                        .NoEncAbe4 = 0
                    End If

                    If drDados("No_EncAbe5") IsNot DBNull.Value Then
                        .NoEncAbe5 = drDados("No_EncAbe5")
                    Else
                        .NoEncAbe5 = 0
                    End If

                    If drDados("No_EncAbe6") IsNot DBNull.Value Then
                        .NoEncAbe6 = drDados("No_EncAbe6")
                    Else
                        .NoEncAbe6 = 0
                    End If

                    If drDados("No_EncAbe7") IsNot DBNull.Value Then
                        .NoEncAbe7 = drDados("No_EncAbe7")
                    Else
                        .NoEncAbe7 = 0
                    End If

                    If drDados("No_EncAbe8") IsNot DBNull.Value Then
                        .NoEncAbe8 = drDados("No_EncAbe8")
                    Else
                        .NoEncAbe8 = 0
                    End If

                    If drDados("No_EncAbe9") IsNot DBNull.Value Then
                        .NoEncAbe9 = drDados("No_EncAbe9")
                    Else
                        .NoEncAbe9 = 0
                    End If

                    ' The twenty No_EncFec columns, numbered 1 through 20, mirror the No_EncAbe
                    ' group. Each is numeric, defaults to 0 when NULL, and is loaded independently
                    ' of its No_EncAbe counterpart.
                    If drDados("No_EncFec1") IsNot DBNull.Value Then
                        .NoEncFec1 = drDados("No_EncFec1")
                    Else
                        .NoEncFec1 = 0
                    End If

                    If drDados("No_EncFec10") IsNot DBNull.Value Then
                        .NoEncFec10 = drDados("No_EncFec10")
                    Else
                        .NoEncFec10 = 0
                    End If

                    If drDados("No_EncFec11") IsNot DBNull.Value Then
                        .NoEncFec11 = drDados("No_EncFec11")
                    Else
                        .NoEncFec11 = 0
                    End If

                    If drDados("No_EncFec12") IsNot DBNull.Value Then
                        .NoEncFec12 = drDados("No_EncFec12")
                    Else
                        .NoEncFec12 = 0
                    End If

                    If drDados("No_EncFec13") IsNot DBNull.Value Then
                        .NoEncFec13 = drDados("No_EncFec13")
                    Else
                        .NoEncFec13 = 0
                    End If

                    If drDados("No_EncFec14") IsNot DBNull.Value Then
                        .NoEncFec14 = drDados("No_EncFec14")
                    Else
                        .NoEncFec14 = 0
                    End If

                    If drDados("No_EncFec15") IsNot DBNull.Value Then
                        .NoEncFec15 = drDados("No_EncFec15")
                    Else
                        .NoEncFec15 = 0
                    End If

                    If drDados("No_EncFec16") IsNot DBNull.Value Then
                        .NoEncFec16 = drDados("No_EncFec16")
                    Else
                        .NoEncFec16 = 0
                    End If

                    If drDados("No_EncFec17") IsNot DBNull.Value Then
                        .NoEncFec17 = drDados("No_EncFec17")
                    Else
                        .NoEncFec17 = 0
                    End If

                    If drDados("No_EncFec18") IsNot DBNull.Value Then
                        .NoEncFec18 = drDados("No_EncFec18")
                    Else
                        .NoEncFec18 = 0
                    End If

                    If drDados("No_EncFec19") IsNot DBNull.Value Then
                        .NoEncFec19 = drDados("No_EncFec19")
                    Else
                        .NoEncFec19 = 0
                    End If

                    If drDados("No_EncFec2") IsNot DBNull.Value Then
                        .NoEncFec2 = drDados("No_EncFec2")
                    Else
                        .NoEncFec2 = 0
                    End If

                    If drDados("No_EncFec20") IsNot DBNull.Value Then
                        .NoEncFec20 = drDados("No_EncFec20")
                    Else
                        .NoEncFec20 = 0
                    End If

                    If drDados("No_EncFec3") IsNot DBNull.Value Then
                        .NoEncFec3 = drDados("No_EncFec3")
                    Else
                        .NoEncFec3 = 0
                    End If

                    If drDados("No_EncFec4") IsNot DBNull.Value Then
                        .NoEncFec4 = drDados("No_EncFec4")
                    Else
                        .NoEncFec4 = 0
                    End If

                    If drDados("No_EncFec5") IsNot DBNull.Value Then
                        .NoEncFec5 = drDados("No_EncFec5")
                    Else
                        .NoEncFec5 = 0
                    End If

                    If drDados("No_EncFec6") IsNot DBNull.Value Then
                        .NoEncFec6 = drDados("No_EncFec6")
                    Else
                        .NoEncFec6 = 0
                    End If

                    If drDados("No_EncFec7") IsNot DBNull.Value Then
                        .NoEncFec7 = drDados("No_EncFec7")
                    Else
                        .NoEncFec7 = 0
                    End If

                    If drDados("No_EncFec8") IsNot DBNull.Value Then
                        .NoEncFec8 = drDados("No_EncFec8")
                    Else
                        .NoEncFec8 = 0
                    End If

                    If drDados("No_EncFec9") IsNot DBNull.Value Then
                        .NoEncFec9 = drDados("No_EncFec9")
                    Else
                        .NoEncFec9 = 0
                    End If

                    ' The six No_NF columns, numbered 1 through 6, are numeric with a 0 fallback,
                    ' while the matching Dt_NF columns fall back to Nothing. A row can therefore
                    ' load with a number of 0 and a real date, or a real number with no date. No
                    ' consistency between the two is enforced here.
                    If drDados("No_NF1") IsNot DBNull.Value Then
                        .NoNF1 = drDados("No_NF1")
                    Else
                        .NoNF1 = 0
                    End If

                    If drDados("No_NF2") IsNot DBNull.Value Then
                        .NoNF2 = drDados("No_NF2")
                    Else
                        .NoNF2 = 0
                    End If

                    If drDados("No_NF3") IsNot DBNull.Value Then
                        .NoNF3 = drDados("No_NF3")
                    Else
                        .NoNF3 = 0
                    End If

                    If drDados("No_NF4") IsNot DBNull.Value Then
                        .NoNF4 = drDados("No_NF4")
                    Else
                        .NoNF4 = 0
                    End If

                    If drDados("No_NF5") IsNot DBNull.Value Then
                        .NoNF5 = drDados("No_NF5")
                    Else
                        .NoNF5 = 0
                    End If

                    If drDados("No_NF6") IsNot DBNull.Value Then
                        .NoNF6 = drDados("No_NF6")
                    Else
                        .NoNF6 = 0
                    End If

                    ' NoPagina defaults to 0 when NULL, so a row with no page value reads as page
                    ' 0.
                    If drDados("No_Pagina") IsNot DBNull.Value Then
                        .NoPagina = drDados("No_Pagina")
                    Else
                        .NoPagina = 0
                    End If

                    ' The six No_TanqDes columns, numbered 1 through 6, are numeric and default to
                    ' 0. The No_Tanque columns that follow use a different rule.
                    If drDados("No_TanqDes1") IsNot DBNull.Value Then
                        .NoTanqDes1 = drDados("No_TanqDes1")
                    Else
                        .NoTanqDes1 = 0
                    End If

                    If drDados("No_TanqDes2") IsNot DBNull.Value Then
                        .NoTanqDes2 = drDados("No_TanqDes2")
                    Else
                        .NoTanqDes2 = 0
                    End If

                    If drDados("No_TanqDes3") IsNot DBNull.Value Then
                        .NoTanqDes3 = drDados("No_TanqDes3")
                    Else
                        .NoTanqDes3 = 0
                    End If

                    If drDados("No_TanqDes4") IsNot DBNull.Value Then
                        .NoTanqDes4 = drDados("No_TanqDes4")
                    Else
                        .NoTanqDes4 = 0
                    End If

                    If drDados("No_TanqDes5") IsNot DBNull.Value Then
                        .NoTanqDes5 = drDados("No_TanqDes5")
                    Else
                        .NoTanqDes5 = 0
                    End If

                    If drDados("No_TanqDes6") IsNot DBNull.Value Then
                        .NoTanqDes6 = drDados("No_TanqDes6")
                    Else
                        .NoTanqDes6 = 0
                    End If

                    ' Although they share the No_ prefix with the numeric columns, the twenty
                    ' No_Tanque columns, numbered 1 through 20, are loaded with a String.Empty
                    ' fallback. This implies NoTanque1 through NoTanque20 hold text. Changing
                    ' these defaults to 0 would assign an integer where a string fallback is used.
                    If drDados("No_Tanque1") IsNot DBNull.Value Then
                        .NoTanque1 = drDados("No_Tanque1")
                    Else
                        .NoTanque1 = String.Empty
                    End If

                    If drDados("No_Tanque10") IsNot DBNull.Value Then
                        .NoTanque10 = drDados("No_Tanque10")
                    Else
                        .NoTanque10 = String.Empty
                    End If

                    If drDados("No_Tanque11") IsNot DBNull.Value Then
                        .NoTanque11 = drDados("No_Tanque11")
                    Else
                        .NoTanque11 = String.Empty
                    End If

                    If drDados("No_Tanque12") IsNot DBNull.Value Then
                        .NoTanque12 = drDados("No_Tanque12")
                    Else
                        .NoTanque12 = String.Empty
                    End If

                    If drDados("No_Tanque13") IsNot DBNull.Value Then
                        .NoTanque13 = drDados("No_Tanque13")
                    Else
                        .NoTanque13 = String.Empty
                    End If

                    If drDados("No_Tanque14") IsNot DBNull.Value Then
                        .NoTanque14 = drDados("No_Tanque14")
                    Else
                        .NoTanque14 = String.Empty
                    End If

                    If drDados("No_Tanque15") IsNot DBNull.Value Then
                        .NoTanque15 = drDados("No_Tanque15")
                    Else
                        .NoTanque15 = String.Empty
                    End If

                    If drDados("No_Tanque16") IsNot DBNull.Value Then
                        .NoTanque16 = drDados("No_Tanque16")
                    Else
                        .NoTanque16 = String.Empty
                    End If

                    If drDados("No_Tanque17") IsNot DBNull.Value Then
                        .NoTanque17 = drDados("No_Tanque17")
                    Else
                        .NoTanque17 = String.Empty
                    End If

                    If drDados("No_Tanque18") IsNot DBNull.Value Then
                        .NoTanque18 = drDados("No_Tanque18")
                    Else
                        .NoTanque18 = String.Empty
                    End If

                    If drDados("No_Tanque19") IsNot DBNull.Value Then
                        .NoTanque19 = drDados("No_Tanque19")
                    Else
                        .NoTanque19 = String.Empty
                    End If

                    If drDados("No_Tanque2") IsNot DBNull.Value Then
                        .NoTanque2 = drDados("No_Tanque2")
                    Else
                        .NoTanque2 = String.Empty
                    End If

                    If drDados("No_Tanque20") IsNot DBNull.Value Then
                        .NoTanque20 = drDados("No_Tanque20")
                    Else
                        .NoTanque20 = String.Empty
                    End If

                    If drDados("No_Tanque3") IsNot DBNull.Value Then
                        .NoTanque3 = drDados("No_Tanque3")
                    Else
                        .NoTanque3 = String.Empty
                    End If

                    If drDados("No_Tanque4") IsNot DBNull.Value Then
                        .NoTanque4 = drDados("No_Tanque4")
                    Else
                        .NoTanque4 = String.Empty
                    End If

                    If drDados("No_Tanque5") IsNot DBNull.Value Then
                        .NoTanque5 = drDados("No_Tanque5")
                    Else
                        .NoTanque5 = String.Empty
                    End If

                    If drDados("No_Tanque6") IsNot DBNull.Value Then
                        .NoTanque6 = drDados("No_Tanque6")
                    Else
                        .NoTanque6 = String.Empty
                    End If

                    If drDados("No_Tanque7") IsNot DBNull.Value Then
                        .NoTanque7 = drDados("No_Tanque7")
                    Else
                        .NoTanque7 = String.Empty
                    End If

                    If drDados("No_Tanque8") IsNot DBNull.Value Then
                        .NoTanque8 = drDados("No_Tanque8")
                    Else
                        .NoTanque8 = String.Empty
                    End If

                    If drDados("No_Tanque9") IsNot DBNull.Value Then
                        .NoTanque9 = drDados("No_Tanque9")
                    Else
                        .NoTanque9 = String.Empty
                    End If

                    ' The twenty Qt_Afericoes columns, numbered 1 through 20, default to 0 when
                    ' NULL. A missing quantity is therefore indistinguishable from a zero
                    ' quantity, so sums built over these properties elsewhere count NULLs as zero.
                    If drDados("Qt_Afericoes1") IsNot DBNull.Value Then
                        .QtAfericoes1 = drDados("Qt_Afericoes1")
                    Else
                        .QtAfericoes1 = 0
                    End If

                    If drDados("Qt_Afericoes10") IsNot DBNull.Value Then
                        .QtAfericoes10 = drDados("Qt_Afericoes10")
                    Else
                        .QtAfericoes10 = 0
                    End If

                    If drDados("Qt_Afericoes11") IsNot DBNull.Value Then
                        .QtAfericoes11 = drDados("Qt_Afericoes11")
                    Else
                        .QtAfericoes11 = 0
                    End If

                    If drDados("Qt_Afericoes12") IsNot DBNull.Value Then
                        .QtAfericoes12 = drDados("Qt_Afericoes12")
                    Else
                        .QtAfericoes12 = 0
                    End If

                    If drDados("Qt_Afericoes13") IsNot DBNull.Value Then
                        .QtAfericoes13 = drDados("Qt_Afericoes13")
                    Else
                        .QtAfericoes13 = 0
                    End If

                    If drDados("Qt_Afericoes14") IsNot DBNull.Value Then
                        .QtAfericoes14 = drDados("Qt_Afericoes14")
                    Else
                        .QtAfericoes14 = 0
                    End If

                    If drDados("Qt_Afericoes15") IsNot DBNull.Value Then
                        .QtAfericoes15 = drDados("Qt_Afericoes15")
                    Else
                        .QtAfericoes15 = 0
                    End If

                    If drDados("Qt_Afericoes16") IsNot DBNull.Value Then
                        .QtAfericoes16 = drDados("Qt_Afericoes16")
                    Else
                        .QtAfericoes16 = 0
                    End If

                    If drDados("Qt_Afericoes17") IsNot DBNull.Value Then
                        .QtAfericoes17 = drDados("Qt_Afericoes17")
                    Else
                        .QtAfericoes17 = 0
                    End If

                    If drDados("Qt_Afericoes18") IsNot DBNull.Value Then
                        .QtAfericoes18 = drDados("Qt_Afericoes18")
                    Else
                        .QtAfericoes18 = 0
                    End If

                    If drDados("Qt_Afericoes19") IsNot DBNull.Value Then
                        .QtAfericoes19 = drDados("Qt_Afericoes19")
                    Else
                        .QtAfericoes19 = 0
                    End If

                    If drDados("Qt_Afericoes2") IsNot DBNull.Value Then
                        .QtAfericoes2 = drDados("Qt_Afericoes2")
                    Else
                        .QtAfericoes2 = 0
                    End If

                    If drDados("Qt_Afericoes20") IsNot DBNull.Value Then
                        .QtAfericoes20 = drDados("Qt_Afericoes20")
                    Else
                        .QtAfericoes20 = 0
                    End If

                    If drDados("Qt_Afericoes3") IsNot DBNull.Value Then
                        .QtAfericoes3 = drDados("Qt_Afericoes3")
                    Else
                        .QtAfericoes3 = 0
                    End If

                    If drDados("Qt_Afericoes4") IsNot DBNull.Value Then
                        .QtAfericoes4 = drDados("Qt_Afericoes4")
                    Else
                        .QtAfericoes4 = 0
                    End If

                    If drDados("Qt_Afericoes5") IsNot DBNull.Value Then
                        .QtAfericoes5 = drDados("Qt_Afericoes5")
                    Else
                        .QtAfericoes5 = 0
                    End If

                    If drDados("Qt_Afericoes6") IsNot DBNull.Value Then
                        .QtAfericoes6 = drDados("Qt_Afericoes6")
                    Else
                        .QtAfericoes6 = 0
                    End If

                    If drDados("Qt_Afericoes7") IsNot DBNull.Value Then
                        .QtAfericoes7 = drDados("Qt_Afericoes7")
                    Else
                        .QtAfericoes7 = 0
                    End If

                    If drDados("Qt_Afericoes8") IsNot DBNull.Value Then
                        .QtAfericoes8 = drDados("Qt_Afericoes8")
                    Else
                        .QtAfericoes8 = 0
                    End If

                    If drDados("Qt_Afericoes9") IsNot DBNull.Value Then
                        .QtAfericoes9 = drDados("Qt_Afericoes9")
                    Else
                        .QtAfericoes9 = 0
                    End If

                    ' The four difference quantities each load independently with a 0 fallback.
                    ' Their names are used exactly as the query returns them, including
                    ' Qt_DifrencaPermitida and the matching property QtDifrencaPermitida; both
                    ' sides must stay spelled alike.
                    If drDados("Qt_Diferenca") IsNot DBNull.Value Then
                        .QtDiferenca = drDados("Qt_Diferenca")
                    Else
                        .QtDiferenca = 0
                    End If

                    If drDados("Qt_DiferencaAConsiderar") IsNot DBNull.Value Then
                        .QtDiferencaAConsiderar = drDados("Qt_DiferencaAConsiderar")
                    Else
                        .QtDiferencaAConsiderar = 0
                    End If

                    If drDados("Qt_DiferencaConstatada") IsNot DBNull.Value Then
                        .QtDiferencaConstatada = drDados("Qt_DiferencaConstatada")
                    Else
                        .QtDiferencaConstatada = 0
                    End If

                    If drDados("Qt_DifrencaPermitida") IsNot DBNull.Value Then
                        .QtDifrencaPermitida = drDados("Qt_DifrencaPermitida")
                    Else
                        .QtDifrencaPermitida = 0
                    End If

                    ' The six Qt_EstAbeTanq columns, numbered 1 through 6, default to 0. Nothing
                    ' here checks them against QtTotEstAbertura below; the total is read from its
                    ' own column, not summed from these values.
                    If drDados("Qt_EstAbeTanq1") IsNot DBNull.Value Then
                        .QtEstAbeTanq1 = drDados("Qt_EstAbeTanq1")
                    Else
                        .QtEstAbeTanq1 = 0
                    End If

                    If drDados("Qt_EstAbeTanq2") IsNot DBNull.Value Then
                        .QtEstAbeTanq2 = drDados("Qt_EstAbeTanq2")
                    Else
                        .QtEstAbeTanq2 = 0
                    End If

                    If drDados("Qt_EstAbeTanq3") IsNot DBNull.Value Then
                        .QtEstAbeTanq3 = drDados("Qt_EstAbeTanq3")
                    Else
                        .QtEstAbeTanq3 = 0
                    End If

                    If drDados("Qt_EstAbeTanq4") IsNot DBNull.Value Then
                        .QtEstAbeTanq4 = drDados("Qt_EstAbeTanq4")
                    Else
                        .QtEstAbeTanq4 = 0
                    End If

                    If drDados("Qt_EstAbeTanq5") IsNot DBNull.Value Then
                        .QtEstAbeTanq5 = drDados("Qt_EstAbeTanq5")
                    Else
                        .QtEstAbeTanq5 = 0
                    End If

                    If drDados("Qt_EstAbeTanq6") IsNot DBNull.Value Then
                        .QtEstAbeTanq6 = drDados("Qt_EstAbeTanq6")
                    Else
                        .QtEstAbeTanq6 = 0
                    End If

                    ' The six Qt_EstFecTanq columns, numbered 1 through 6, default to 0 and, like
                    ' the Qt_EstAbeTanq group, are not reconciled with QtTotEstFechamento. Each
                    ' value comes straight from its column.
                    If drDados("Qt_EstFecTanq1") IsNot DBNull.Value Then
                        .QtEstFecTanq1 = drDados("Qt_EstFecTanq1")
                    Else
                        .QtEstFecTanq1 = 0
                    End If

                    If drDados("Qt_EstFecTanq2") IsNot DBNull.Value Then
                        .QtEstFecTanq2 = drDados("Qt_EstFecTanq2")
                    Else
                        .QtEstFecTanq2 = 0
                    End If

                    If drDados("Qt_EstFecTanq3") IsNot DBNull.Value Then
                        .QtEstFecTanq3 = drDados("Qt_EstFecTanq3")
                    Else
                        .QtEstFecTanq3 = 0
                    End If

                    If drDados("Qt_EstFecTanq4") IsNot DBNull.Value Then
                        .QtEstFecTanq4 = drDados("Qt_EstFecTanq4")
                    Else
                        .QtEstFecTanq4 = 0
                    End If

                    If drDados("Qt_EstFecTanq5") IsNot DBNull.Value Then
                        .QtEstFecTanq5 = drDados("Qt_EstFecTanq5")
                    Else
                        .QtEstFecTanq5 = 0
                    End If

                    If drDados("Qt_EstFecTanq6") IsNot DBNull.Value Then
                        .QtEstFecTanq6 = drDados("Qt_EstFecTanq6")
                    Else
                        .QtEstFecTanq6 = 0
                    End If

                    ' The stock quantities are each copied from their own column with a 0
                    ' fallback. None of them is computed from the others in this method, so any
                    ' relation between them is whatever the query returns.
                    If drDados("Qt_Estoque") IsNot DBNull.Value Then
                        .QtEstoque = drDados("Qt_Estoque")
                    Else
                        .QtEstoque = 0
                    End If

                    If drDados("Qt_EstoqueEscritural") IsNot DBNull.Value Then
                        .QtEstoqueEscritural = drDados("Qt_EstoqueEscritural")
                    Else
                        .QtEstoqueEscritural = 0
                    End If

                    If drDados("Qt_EstoqueFechamento") IsNot DBNull.Value Then
                        .QtEstoqueFechamento = drDados("Qt_EstoqueFechamento")
                    Else
                        .QtEstoqueFechamento = 0
                    End If

                    If drDados("Qt_EstoqueSisTubulacaoAntesAlteracao") IsNot DBNull.Value Then
                        .QtEstoqueSisTubulacaoAntesAlteracao = drDados("Qt_EstoqueSisTubulacaoAntesAlteracao")
                    Else
                        .QtEstoqueSisTubulacaoAntesAlteracao = 0
                    End If

                    If drDados("Qt_PerdasSobras") IsNot DBNull.Value Then
                        .QtPerdasSobras = drDados("Qt_PerdasSobras")
                    Else
                        .QtPerdasSobras = 0
                    End If

                    ' The totals QtTotEstAbertura, QtTotEstFechamento and QtTotVolumeRec are read
                    ' as stored values, not derived from the numbered columns. If a row has NULL
                    ' in a total but values in its parts, the total still loads as 0.
                    If drDados("Qt_TotEstAbertura") IsNot DBNull.Value Then
                        .QtTotEstAbertura = drDados("Qt_TotEstAbertura")
                    Else
                        .QtTotEstAbertura = 0
                    End If

                    If drDados("Qt_TotEstFechamento") IsNot DBNull.Value Then
                        .QtTotEstFechamento = drDados("Qt_TotEstFechamento")
                    Else
                        .QtTotEstFechamento = 0
                    End If

                    If drDados("Qt_TotVolumeRec") IsNot DBNull.Value Then
                        .QtTotVolumeRec = drDados("Qt_TotVolumeRec")
                    Else
                        .QtTotVolumeRec = 0
                    End If

                    ' The twenty Qt_Venda columns, numbered 1 through 20, default to 0 when NULL
                    ' and are listed in text order. As with the other numbered groups, the order
                    ' has no effect because each value is fetched by name.
                    If drDados("Qt_Venda1") IsNot DBNull.Value Then
                        .QtVenda1 = drDados("Qt_Venda1")
                    Else
                        .QtVenda1 = 0
                    End If

                    If drDados("Qt_Venda10") IsNot DBNull.Value Then
                        .QtVenda10 = drDados("Qt_Venda10")
                    Else
                        .QtVenda10 = 0
                    End If

                    If drDados("Qt_Venda11") IsNot DBNull.Value Then
                        .QtVenda11 = drDados("Qt_Venda11")
                    Else
                        .QtVenda11 = 0
                    End If

                    If drDados("Qt_Venda12") IsNot DBNull.Value Then
                        .QtVenda12 = drDados("Qt_Venda12")
                    Else
                        .QtVenda12 = 0
                    End If

                    If drDados("Qt_Venda13") IsNot DBNull.Value Then
                        .QtVenda13 = drDados("Qt_Venda13")
                    Else
                        .QtVenda13 = 0
                    End If

                    If drDados("Qt_Venda14") IsNot DBNull.Value Then
                        .QtVenda14 = drDados("Qt_Venda14")
                    Else
                        .QtVenda14 = 0
                    End If

                    If drDados("Qt_Venda15") IsNot DBNull.Value Then
                        .QtVenda15 = drDados("Qt_Venda15")
                    Else
                        .QtVenda15 = 0
                    End If

                    If drDados("Qt_Venda16") IsNot DBNull.Value Then
                        .QtVenda16 = drDados("Qt_Venda16")
                    Else
                        .QtVenda16 = 0
                    End If

                    If drDados("Qt_Venda17") IsNot DBNull.Value Then
                        .QtVenda17 = drDados("Qt_Venda17")
                    Else
                        .QtVenda17 = 0
                    End If

                    If drDados("Qt_Venda18") IsNot DBNull.Value Then
                        .QtVenda18 = drDados("Qt_Venda18")
                    Else
                        .QtVenda18 = 0
                    End If

                    If drDados("Qt_Venda19") IsNot DBNull.Value Then
                        .QtVenda19 = drDados("Qt_Venda19")
                    Else
                        .QtVenda19 = 0
                    End If

                    If drDados("Qt_Venda2") IsNot DBNull.Value Then
                        .QtVenda2 = drDados("Qt_Venda2")
                    Else
                        .QtVenda2 = 0
                    End If

                    If drDados("Qt_Venda20") IsNot DBNull.Value Then
                        .QtVenda20 = drDados("Qt_Venda20")
                    Else
                        .QtVenda20 = 0
                    End If

                    If drDados("Qt_Venda3") IsNot DBNull.Value Then
                        .QtVenda3 = drDados("Qt_Venda3")
                    Else
                        .QtVenda3 = 0
                    End If

                    If drDados("Qt_Venda4") IsNot DBNull.Value Then
                        .QtVenda4 = drDados("Qt_Venda4")
                    Else
                        .QtVenda4 = 0
                    End If

                    If drDados("Qt_Venda5") IsNot DBNull.Value Then
                        .QtVenda5 = drDados("Qt_Venda5")
                    Else
                        .QtVenda5 = 0
                    End If

                    If drDados("Qt_Venda6") IsNot DBNull.Value Then
                        .QtVenda6 = drDados("Qt_Venda6")
                    Else
                        .QtVenda6 = 0
                    End If

                    If drDados("Qt_Venda7") IsNot DBNull.Value Then
                        .QtVenda7 = drDados("Qt_Venda7")
                    Else
                        .QtVenda7 = 0
                    End If

                    If drDados("Qt_Venda8") IsNot DBNull.Value Then
                        .QtVenda8 = drDados("Qt_Venda8")
                    Else
                        .QtVenda8 = 0
                    End If

                    If drDados("Qt_Venda9") IsNot DBNull.Value Then
                        .QtVenda9 = drDados("Qt_Venda9")
                    Else
                        .QtVenda9 = 0
                    End If

                    ' QtVendaDia is read from its own column and is not the sum of QtVenda1
                    ' through QtVenda20 here. A NULL gives 0 even if the numbered quantities are
                    ' filled.
                    If drDados("Qt_VendaDia") IsNot DBNull.Value Then
                        .QtVendaDia = drDados("Qt_VendaDia")
                    Else
                        .QtVendaDia = 0
                    End If

                    ' QtVolumeDisp loads with a 0 fallback, taken directly from the query result
                    ' like the other quantities.
                    If drDados("Qt_VolumeDisp") IsNot DBNull.Value Then
                        .QtVolumeDisp = drDados("Qt_VolumeDisp")
                    Else
                        .QtVolumeDisp = 0
                    End If

                    ' The six Qt_VolumeRec columns, numbered 1 through 6, default to 0. They line
                    ' up in count with the six No_NF and Dt_NF columns, but each is loaded on its
                    ' own with no cross-check.
                    If drDados("Qt_VolumeRec1") IsNot DBNull.Value Then
                        .QtVolumeRec1 = drDados("Qt_VolumeRec1")
                    Else
                        .QtVolumeRec1 = 0
                    End If

                    If drDados("Qt_VolumeRec2") IsNot DBNull.Value Then
                        .QtVolumeRec2 = drDados("Qt_VolumeRec2")
                    Else
                        .QtVolumeRec2 = 0
                    End If

                    If drDados("Qt_VolumeRec3") IsNot DBNull.Value Then
                        .QtVolumeRec3 = drDados("Qt_VolumeRec3")
                    Else
                        .QtVolumeRec3 = 0
                    End If

                    If drDados("Qt_VolumeRec4") IsNot DBNull.Value Then
                        .QtVolumeRec4 = drDados("Qt_VolumeRec4")
                    Else
                        .QtVolumeRec4 = 0
                    End If

                    If drDados("Qt_VolumeRec5") IsNot DBNull.Value Then
                        .QtVolumeRec5 = drDados("Qt_VolumeRec5")
                    Else
                        .QtVolumeRec5 = 0
                    End If

                    If drDados("Qt_VolumeRec6") IsNot DBNull.Value Then
                        .QtVolumeRec6 = drDados("Qt_VolumeRec6")
                    Else
                        .QtVolumeRec6 = 0
                    End If

                    ' The two Vl_ amounts fall back to 0 when NULL. They are converted to the
                    ' property type on assignment, so a stored value the property cannot hold
                    ' throws and aborts the whole load.
                    If drDados("Vl_VendasAcuMes") IsNot DBNull.Value Then
                        .VlVendasAcuMes = drDados("Vl_VendasAcuMes")
                    Else
                        .VlVendasAcuMes = 0
                    End If

                    If drDados("Vl_VendasDia") IsNot DBNull.Value Then
                        .VlVendasDia = drDados("Vl_VendasDia")
                    Else
                        .VlVendasDia = 0
                    End If

                    ' No_CheckSum is copied as stored, with 0 when NULL. It is not recomputed or
                    ' verified against the other loaded fields in this method.
                    If drDados("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drDados("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' The object is added only after all its columns have been assigned. If any
                ' conversion above throws, the partly filled object is never added, and the
                ' exception leaves the method without returning the list.
                ListaKardexBO.Add(Objeto)

            End While
        Catch ex As Exception
            '-- Repassa o erro para a camada superior
            Throw ex

        Finally
            ' The connection is closed first and the reader afterwards. This runs after a normal
            ' finish as well as after any exception, including the permission failure. BDados is
            ' the same instance every built object was constructed with.
            BDados.FecharConexao()

            ' The null test covers the paths where _consultar was never reached or did not return.
            ' The reader is closed here regardless of whether all its rows were read.
            If drDados IsNot Nothing Then
                drDados.Close()
            End If
        End Try

        ' Reached only when no exception escaped. The returned list holds one object per row read,
        ' possibly none, and each object carries only the values and defaults assigned above.
        Return ListaKardexBO
    End Function

End Class
