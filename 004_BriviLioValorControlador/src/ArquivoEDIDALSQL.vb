' Builds SQL Server statement text for the EDI card-file tables and returns it as strings; nothing
' here opens a connection or runs a command. Each shared function fills a StringBuilder line by
' line and uses named @ parameters, which must be bound on the command that runs the text. Several
' builders change their WHERE or SET clause depending on which optional arguments differ from
' their defaults. Summary, receipt and adjustment reads come in two forms, one over the
' ArquivoEDI/ResumoDeVendaEDI tables and one over the arquivo_ee/resumo_ee tables, and both return
' the same column names. The delete batches clear child rows before parent rows.
Imports System.Text

''' <summary>
''' Has only Friend Shared functions and no fields, so no state is kept between calls and every call
''' builds its text from a new StringBuilder.
''' </summary>
Friend Class ArquivoEDIDALSQL

#Region "FUNCOES PRIVADAS"
    ''' <summary>
    ''' Returns a query for the next file id: the largest IdArquivoEDI plus one. Max gives NULL on
    ''' an empty table and IsNull turns that into 0, so the first file gets 1. If the highest stored
    ''' id is 41, the result is 42. The query only reads, so the value is not kept anywhere until an
    ''' insert writes a row with it.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("Select IsNull(Max(IdArquivoEDI),0) + 1 ")
        sql.AppendLine("From   ArquivoEDI")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Builds a filtered read of ArquivoEDI. An argument left at its default adds no condition:
    ''' Nothing for the date, 0 for the numbers, and a blank or spaces-only name. Because of this, a
    ''' column can never be filtered on the value 0. Conditions are written in the fixed order of
    ''' the If blocks below. Each one compares a column with an @ parameter of the same name, so the
    ''' parameters bound must cover the conditions actually written.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal DtEmissao As Date = Nothing,
                                               Optional ByVal IdAdministradoraCartao As Integer = 0,
                                               Optional ByVal IdArquivoEDI As Integer = 0,
                                               Optional ByVal NmEmpresa As String = "",
                                               Optional ByVal NoEstabelecimento As Integer = 0,
                                               Optional ByVal NoSequenciaArquivo As Integer = 0,
                                               Optional ByVal NoTipoArquivoEDI As Integer = 0,
                                               Optional ByVal NoTipoMovimento As Integer = 0) As String

        Dim sql As StringBuilder = New StringBuilder

        ' The same twenty columns appear in _obterSQLSelect and, without the checksum, in
        ' _existeSQLSelect. Adding or removing a column here leaves those lists different unless
        ' they are changed as well.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ArquivoEDI.DsCodigoEstabelecimento,")
        sql.AppendLine("       ArquivoEDI.DsUsoAdministradoraCartao,")
        sql.AppendLine("       ArquivoEDI.DtEmissao,")
        sql.AppendLine("       ArquivoEDI.IdAdministradoraCartao,")
        sql.AppendLine("       ArquivoEDI.IdArquivoEDI,")
        sql.AppendLine("       ArquivoEDI.NmEmpresa,")
        sql.AppendLine("       ArquivoEDI.NoEstabelecimento,")
        sql.AppendLine("       ArquivoEDI.NoSequenciaArquivo,")
        sql.AppendLine("       ArquivoEDI.NoTipoArquivoEDI,")
        sql.AppendLine("       ArquivoEDI.NoTipoMovimento,")
        sql.AppendLine("       ArquivoEDI.QtComprovanteVendaAcatado,")
        sql.AppendLine("       ArquivoEDI.QtComprovanteVendaRejeitado,")
        sql.AppendLine("       ArquivoEDI.QtRegistros,")
        sql.AppendLine("       ArquivoEDI.VlTotalBruto,")
        sql.AppendLine("       ArquivoEDI.VlTotalDesconto,")
        sql.AppendLine("       ArquivoEDI.VlTotalGorjeta,")
        sql.AppendLine("       ArquivoEDI.VlTotalLiquido,")
        sql.AppendLine("       ArquivoEDI.VlTotalParceladoSemJuros,")
        sql.AppendLine("       ArquivoEDI.VlTotalRejeitado,")
        sql.AppendLine("       ArquivoEDI.VlTotalRotativo,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row, including any column not
        ' listed above, and is returned as No_CheckSum. Comparing it with a later read shows
        ' whether the stored values changed, although different contents can produce the same
        ' checksum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' With (NoLock) reads without taking shared locks, so rows that another transaction is
        ' still writing can be seen before they are committed.
        sql.AppendLine("FROM   ArquivoEDI With (NoLock)")

        ' Assigning Nothing to a Boolean gives False, so the flag starts as "no WHERE written
        ' yet". Each block writes WHERE for the first condition added and And before every later
        ' one. With only IdAdministradoraCartao = 3 and NoEstabelecimento = 10, the text ends with
        ' WHERE, the administrator condition, And, and then the establishment condition.
        Dim bWhere As Boolean = Nothing
        ' For a Date, Nothing is the type's default value, midnight of 1 January of year 1, so
        ' that exact date means "no filter". The test against the column is plain equality, so the
        ' bound value must match the stored DtEmissao including its time part.
        If DtEmissao <> Nothing Then
            If Not bWhere Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ArquivoEDI.DtEmissao=@DtEmissao")
        End If

        ' A value of 0 writes no condition; any other value, including a negative one, is filtered
        ' on.
        If IdAdministradoraCartao <> 0 Then
            If Not bWhere Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ArquivoEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If

        If IdArquivoEDI <> 0 Then
            If Not bWhere Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ArquivoEDI.IdArquivoEDI=@IdArquivoEDI")
        End If

        ' Trim is called on NmEmpresa, so the argument must not be Nothing. A value made only of
        ' spaces adds no condition.
        If NmEmpresa.Trim <> "" Then
            If Not bWhere Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The column is upper-cased before Like, and @NmEmpresa is used as the pattern exactly
            ' as bound. Any % wildcards, and the upper-casing of the search text, therefore come
            ' from the value the caller binds.
            sql.AppendLine("Upper(ArquivoEDI.NmEmpresa) Like @NmEmpresa")
        End If

        If NoEstabelecimento <> 0 Then
            If Not bWhere Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ArquivoEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        If NoSequenciaArquivo <> 0 Then
            If Not bWhere Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ArquivoEDI.NoSequenciaArquivo=@NoSequenciaArquivo")
        End If

        If NoTipoArquivoEDI <> 0 Then
            If Not bWhere Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ArquivoEDI.NoTipoArquivoEDI=@NoTipoArquivoEDI")
        End If

        ' Every block writes its And before its own condition, never after it, so the text never
        ' ends with a dangling And. When no argument is given, no WHERE is written at all and
        ' every row is read.
        If NoTipoMovimento <> 0 Then
            If Not bWhere Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ArquivoEDI.NoTipoMovimento=@NoTipoMovimento")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Same column list and checksum as the filtered read, but with no WHERE clause. As returned it
    ''' reads every ArquivoEDI row. The text ends with a line break, so a condition appended after
    ''' it starts on a new line.
    ''' </summary>
    Friend Shared Function _obterSQLSelect() As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ArquivoEDI.DsCodigoEstabelecimento,")
        sql.AppendLine("       ArquivoEDI.DsUsoAdministradoraCartao,")
        sql.AppendLine("       ArquivoEDI.DtEmissao,")
        sql.AppendLine("       ArquivoEDI.IdAdministradoraCartao,")
        sql.AppendLine("       ArquivoEDI.IdArquivoEDI,")
        sql.AppendLine("       ArquivoEDI.NmEmpresa,")
        sql.AppendLine("       ArquivoEDI.NoEstabelecimento,")
        sql.AppendLine("       ArquivoEDI.NoSequenciaArquivo,")
        sql.AppendLine("       ArquivoEDI.NoTipoArquivoEDI,")
        sql.AppendLine("       ArquivoEDI.NoTipoMovimento,")
        sql.AppendLine("       ArquivoEDI.QtComprovanteVendaAcatado,")
        sql.AppendLine("       ArquivoEDI.QtComprovanteVendaRejeitado,")
        sql.AppendLine("       ArquivoEDI.QtRegistros,")
        sql.AppendLine("       ArquivoEDI.VlTotalBruto,")
        sql.AppendLine("       ArquivoEDI.VlTotalDesconto,")
        sql.AppendLine("       ArquivoEDI.VlTotalGorjeta,")
        sql.AppendLine("       ArquivoEDI.VlTotalLiquido,")
        sql.AppendLine("       ArquivoEDI.VlTotalParceladoSemJuros,")
        sql.AppendLine("       ArquivoEDI.VlTotalRejeitado,")
        sql.AppendLine("       ArquivoEDI.VlTotalRotativo,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ArquivoEDI With (NoLock)")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Reads the same columns as the other ArquivoEDI selects except No_CheckSum, under a NoLock
    ''' hint. It has no WHERE clause of its own, so the rows returned are decided entirely by any
    ''' condition added after the FROM line.
    ''' </summary>
    Friend Shared Function _existeSQLSelect() As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ArquivoEDI.DsCodigoEstabelecimento,")
        sql.AppendLine("       ArquivoEDI.DsUsoAdministradoraCartao,")
        sql.AppendLine("       ArquivoEDI.DtEmissao,")
        sql.AppendLine("       ArquivoEDI.IdAdministradoraCartao,")
        sql.AppendLine("       ArquivoEDI.IdArquivoEDI,")
        sql.AppendLine("       ArquivoEDI.NmEmpresa,")
        sql.AppendLine("       ArquivoEDI.NoEstabelecimento,")
        sql.AppendLine("       ArquivoEDI.NoSequenciaArquivo,")
        sql.AppendLine("       ArquivoEDI.NoTipoArquivoEDI,")
        sql.AppendLine("       ArquivoEDI.NoTipoMovimento,")
        sql.AppendLine("       ArquivoEDI.QtComprovanteVendaAcatado,")
        sql.AppendLine("       ArquivoEDI.QtComprovanteVendaRejeitado,")
        sql.AppendLine("       ArquivoEDI.QtRegistros,")
        sql.AppendLine("       ArquivoEDI.VlTotalBruto,")
        sql.AppendLine("       ArquivoEDI.VlTotalDesconto,")
        sql.AppendLine("       ArquivoEDI.VlTotalGorjeta,")
        sql.AppendLine("       ArquivoEDI.VlTotalLiquido,")
        sql.AppendLine("       ArquivoEDI.VlTotalParceladoSemJuros,")
        sql.AppendLine("       ArquivoEDI.VlTotalRejeitado,")
        sql.AppendLine("       ArquivoEDI.VlTotalRotativo")
        sql.AppendLine("FROM   ArquivoEDI  With (NoLock)")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) as No_CheckSum. With no WHERE clause it yields one checksum
    ''' for each ArquivoEDI row, in no defined order, unless a condition follows the returned text.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect() As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ArquivoEDI With (NoLock)")

        Return sql.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("INSERT INTO ArquivoEDI")
        sql.AppendLine("           (DsCodigoEstabelecimento")
        sql.AppendLine("           ,DsUsoAdministradoraCartao")
        sql.AppendLine("           ,DtEmissao")
        sql.AppendLine("           ,IdAdministradoraCartao")
        sql.AppendLine("           ,IdArquivoEDI")
        sql.AppendLine("           ,NmEmpresa")
        sql.AppendLine("           ,NoEstabelecimento")
        sql.AppendLine("           ,NoSequenciaArquivo")
        sql.AppendLine("           ,NoTipoArquivoEDI")
        sql.AppendLine("           ,NoTipoMovimento")
        sql.AppendLine("           ,QtComprovanteVendaAcatado")
        sql.AppendLine("           ,QtComprovanteVendaRejeitado")
        sql.AppendLine("           ,QtRegistros")
        sql.AppendLine("           ,VlTotalBruto")
        sql.AppendLine("           ,VlTotalDesconto")
        sql.AppendLine("           ,VlTotalGorjeta")
        sql.AppendLine("           ,VlTotalLiquido")
        sql.AppendLine("           ,VlTotalParceladoSemJuros")
        sql.AppendLine("           ,VlTotalRejeitado")
        sql.AppendLine("           ,VlTotalRotativo)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@DsCodigoEstabelecimento")
        sql.AppendLine("           ,@DsUsoAdministradoraCartao")
        sql.AppendLine("           ,@DtEmissao")
        sql.AppendLine("           ,@IdAdministradoraCartao")
        sql.AppendLine("           ,@IdArquivoEDI")
        sql.AppendLine("           ,@NmEmpresa")
        sql.AppendLine("           ,@NoEstabelecimento")
        sql.AppendLine("           ,@NoSequenciaArquivo")
        sql.AppendLine("           ,@NoTipoArquivoEDI")
        sql.AppendLine("           ,@NoTipoMovimento")
        sql.AppendLine("           ,@QtComprovanteVendaAcatado")
        sql.AppendLine("           ,@QtComprovanteVendaRejeitado")
        sql.AppendLine("           ,@QtRegistros")
        sql.AppendLine("           ,@VlTotalBruto")
        sql.AppendLine("           ,@VlTotalDesconto")
        sql.AppendLine("           ,@VlTotalGorjeta")
        sql.AppendLine("           ,@VlTotalLiquido")
        sql.AppendLine("           ,@VlTotalParceladoSemJuros")
        sql.AppendLine("           ,@VlTotalRejeitado")
        sql.AppendLine("           ,@VlTotalRotativo)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Sets all twenty listed columns, including the key IdArquivoEDI, from parameters with the
    ''' same names. The text stops after the SET list with no WHERE clause, so the rows it changes
    ''' are decided only by any condition appended after it; with none, it changes every row.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("Update ArquivoEDI")
        sql.AppendLine("SET    DsCodigoEstabelecimento = @DsCodigoEstabelecimento")
        sql.AppendLine("      ,DsUsoAdministradoraCartao = @DsUsoAdministradoraCartao")
        sql.AppendLine("      ,DtEmissao = @DtEmissao")
        sql.AppendLine("      ,IdAdministradoraCartao = @IdAdministradoraCartao")
        sql.AppendLine("      ,IdArquivoEDI = @IdArquivoEDI")
        sql.AppendLine("      ,NmEmpresa = @NmEmpresa")
        sql.AppendLine("      ,NoEstabelecimento = @NoEstabelecimento")
        sql.AppendLine("      ,NoSequenciaArquivo = @NoSequenciaArquivo")
        sql.AppendLine("      ,NoTipoArquivoEDI = @NoTipoArquivoEDI")
        sql.AppendLine("      ,NoTipoMovimento = @NoTipoMovimento")
        sql.AppendLine("      ,QtComprovanteVendaAcatado = @QtComprovanteVendaAcatado")
        sql.AppendLine("      ,QtComprovanteVendaRejeitado = @QtComprovanteVendaRejeitado")
        sql.AppendLine("      ,QtRegistros = @QtRegistros")
        sql.AppendLine("      ,VlTotalBruto = @VlTotalBruto")
        sql.AppendLine("      ,VlTotalDesconto = @VlTotalDesconto")
        sql.AppendLine("      ,VlTotalGorjeta = @VlTotalGorjeta")
        sql.AppendLine("      ,VlTotalLiquido = @VlTotalLiquido")
        sql.AppendLine("      ,VlTotalParceladoSemJuros = @VlTotalParceladoSemJuros")
        sql.AppendLine("      ,VlTotalRejeitado = @VlTotalRejeitado")
        sql.AppendLine("      ,VlTotalRotativo = @VlTotalRotativo")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' A DELETE on ArquivoEDI with no condition of its own. The rows removed depend entirely on any
    ''' WHERE text that follows, and rows in the summary, receipt and adjustment tables are not
    ''' touched. Those are removed only by the five-statement delete below.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ArquivoEDI")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Removes one file with its details, going from instalments through receipts, adjustments and
    ''' summaries to the header, so each row is deleted before the row it belongs to. The five statements form
    ''' one batch that opens no transaction. If one of them fails, the earlier deletes stay unless
    ''' the caller has a transaction open.
    ''' </summary>
    Friend Shared Function _excluirRegistrosEDISQL(ByVal IdAdministradoraCartao As Integer,
                                                    ByVal IdArquivoEDI As Integer,
                                                    ByVal NoEstabelecimento As Integer) As String

        Dim sql As StringBuilder = New StringBuilder

        ' All five deletes repeat the same three conditions with @ parameter names equal to the
        ' method's argument names. The command that runs this text must therefore have
        ' @IdAdministradoraCartao, @NoEstabelecimento and @IdArquivoEDI bound.
        sql.AppendLine("Delete From ParcelaComprovanteDeVendaEDI")
        sql.AppendLine("Where ParcelaComprovanteDeVendaEDI.IdAdministradoraCartao = @IdAdministradoraCartao")
        sql.AppendLine("And  ParcelaComprovanteDeVendaEDI.NoEstabelecimento = @NoEstabelecimento")
        sql.AppendLine("And ParcelaComprovanteDeVendaEDI.IdArquivoEDI = @IdArquivoEDI")
        ' AppendLine with an empty string only adds a blank line. SQL Server separates the
        ' statements by their DELETE keywords, not by these blank lines.
        sql.AppendLine("")
        sql.AppendLine("Delete From ComprovanteDeVendaEDI")
        sql.AppendLine("Where ComprovanteDeVendaEDI.IdAdministradoraCartao = @IdAdministradoraCartao")
        sql.AppendLine("And ComprovanteDeVendaEDI.NoEstabelecimento = @NoEstabelecimento")
        sql.AppendLine("And ComprovanteDeVendaEDI.IdArquivoEDI = @IdArquivoEDI")
        sql.AppendLine("")
        sql.AppendLine("Delete From AjusteEDI")
        sql.AppendLine("Where AjusteEDI.IdAdministradoraCartao = @IdAdministradoraCartao")
        sql.AppendLine("And AjusteEDI.NoEstabelecimento = @NoEstabelecimento")
        sql.AppendLine("And AjusteEDI.IdArquivoEDI = @IdArquivoEDI")
        sql.AppendLine("")
        sql.AppendLine("Delete From ResumoDeVendaEDI")
        sql.AppendLine("Where ResumoDeVendaEDI.IdAdministradoraCartao = @IdAdministradoraCartao")
        sql.AppendLine("And  ResumoDeVendaEDI.NoEstabelecimento = @NoEstabelecimento")
        sql.AppendLine("And ResumoDeVendaEDI.IdArquivoEDI = @IdArquivoEDI")
        sql.AppendLine("")
        sql.AppendLine("Delete From ArquivoEDI")
        sql.AppendLine("Where ArquivoEDI.IdAdministradoraCartao = @IdAdministradoraCartao")
        sql.AppendLine("And  ArquivoEDI.NoEstabelecimento = @NoEstabelecimento")
        sql.AppendLine("And ArquivoEDI.IdArquivoEDI = @IdArquivoEDI")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Builds an UPDATE of one file row whose SET list holds only the optional arguments that
    ''' differ from their defaults. An empty name, 0 for the numbers and Nothing for
    ''' HrFinalImportacao all mean "leave the column as it is". As a result, this method can never
    ''' set one of these columns to 0 or to an empty name. Passing HrFinalImportacao also recomputes
    ''' the file totals from its summaries and appends a second statement.
    ''' </summary>
    Friend Shared Function __atualizarArquivoEDISQL(ByVal IdAdministradoraCartao As Integer,
                                                    ByVal NoEstabelecimento As Integer,
                                                    ByVal IdArquivoEDI As Integer,
                                                    Optional ByVal NmEmpresa As String = "",
                                                    Optional ByVal NoTipoMovimento As Integer = 0,
                                                    Optional ByVal QtRegistros As Decimal = 0,
                                                    Optional ByVal VlTotalRotativo As Decimal = 0,
                                                    Optional ByVal VlTotalParceladoSemJuros As Decimal = 0,
                                                    Optional ByVal HrFinalImportacao As DateTime = Nothing) As String

        Dim sql As StringBuilder = New StringBuilder

        ' Tracks whether a SET item has been written. The first item is written without a leading
        ' comma and every later item with one. NmEmpresa is tested first, so whenever it is given
        ' it is the first item.
        Dim bPrimeiroCampoAtualizado As Boolean = False
        sql.AppendLine("UpDate ArquivoEDI")
        sql.AppendLine("Set    ")

        If NmEmpresa <> String.Empty Then
            If Not bPrimeiroCampoAtualizado Then
                sql.AppendLine("       NmEmpresa =@NmEmpresa")
                bPrimeiroCampoAtualizado = True
            Else
                sql.AppendLine("       NmEmpresa =@NmEmpresa")
            End If

        End If

        ' Example: with NmEmpresa empty, NoTipoMovimento = 2 and QtRegistros = 150, the list reads
        ' "NoTipoMovimento =@NoTipoMovimento" followed by ",QtRegistros =@QtRegistros".
        If NoTipoMovimento <> 0 Then
            If Not bPrimeiroCampoAtualizado Then
                sql.AppendLine("       NoTipoMovimento =@NoTipoMovimento")
                bPrimeiroCampoAtualizado = True
            Else
                sql.AppendLine("       ,NoTipoMovimento =@NoTipoMovimento")
            End If

        End If

        If QtRegistros <> 0 Then
            If Not bPrimeiroCampoAtualizado Then
                sql.AppendLine("       QtRegistros =@QtRegistros")
                bPrimeiroCampoAtualizado = True
            Else
                sql.AppendLine("       ,QtRegistros =@QtRegistros")
            End If

        End If

        ' VlTotalRotativo and VlTotalParceladoSemJuros are written only when they are non-zero. A
        ' file whose real total is 0 keeps whatever value the row already holds.
        If VlTotalRotativo <> 0 Then
            If Not bPrimeiroCampoAtualizado Then
                sql.AppendLine("       VlTotalRotativo =@VlTotalRotativo")
                bPrimeiroCampoAtualizado = True
            Else
                sql.AppendLine("       ,VlTotalRotativo =@VlTotalRotativo")
            End If

        End If

        If VlTotalParceladoSemJuros <> 0 Then
            If Not bPrimeiroCampoAtualizado Then
                sql.AppendLine("       VlTotalParceladoSemJuros =@VlTotalParceladoSemJuros")
                bPrimeiroCampoAtualizado = True
            Else
                sql.AppendLine("       ,VlTotalParceladoSemJuros =@VlTotalParceladoSemJuros")
            End If

        End If

        ' Nothing for a DateTime is its default value, so only a real timestamp takes this branch.
        ' The six totals below always start with a comma, which fits the SET list because
        ' HrFinalImportacao has just been written as an item.
        If HrFinalImportacao <> Nothing Then
            If Not bPrimeiroCampoAtualizado Then
                sql.AppendLine("       HrFinalImportacao =@HrFinalImportacao")
                bPrimeiroCampoAtualizado = True
            Else
                sql.AppendLine("       ,HrFinalImportacao =@HrFinalImportacao")
            End If

            ' Each total is a correlated sum over the ResumoDeVendaEDI rows with this file,
            ' administrator and establishment, so @NoEstabelecimento must be bound whenever this
            ' branch runs. IsNull makes a total 0 when the file has no summaries. With two
            ' summaries whose vlbruto values are 100.00 and 250.50, VlTotalBruto becomes 350.50.
            sql.AppendLine("       ,VlTotalBruto = (select isnull(sum(vlbruto),0) from ResumoDeVendaEDI Where  IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")
            sql.AppendLine("       ,VlTotalRejeitado = (select isnull(sum(vlRejeitado),0) from ResumoDeVendaEDI Where  IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")
            sql.AppendLine("       ,VlTotalDesconto = (select isnull(sum(vlDesconto),0) from ResumoDeVendaEDI Where  IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")
            sql.AppendLine("       ,VlTotalLiquido = (select isnull(sum(vlLiquido),0) from ResumoDeVendaEDI Where  IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")
            ' QtComprovanteVendaAcatado takes its value from the summaries'
            ' QtComprovanteVendaAceito column, because the two tables use different names for the
            ' accepted count.
            sql.AppendLine("       ,QtComprovanteVendaAcatado = (select isnull(sum(QtComprovanteVendaAceito),0) from ResumoDeVendaEDI where IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")
            sql.AppendLine("       ,QtComprovanteVendaRejeitado = (select isnull(sum(QtComprovanteVendaRejeitado),0) from ResumoDeVendaEDI where IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")

        End If

        ' The update's own WHERE clause filters only on administrator and file id;
        ' NoEstabelecimento is not one of its conditions. @NoEstabelecimento appears only inside
        ' the total subqueries.
        sql.AppendLine("Where  IdAdministradoraCartao =@IdAdministradoraCartao")
        sql.AppendLine("       And IdArquivoEDI =@IdArquivoEDI")
        sql.AppendLine("       And IdAdministradoraCartao =@IdAdministradoraCartao")
        ' Writes an empty line after the WHERE clause, so the optional second statement starts on
        ' its own line.
        sql.AppendLine(vbCrLf)
        ' This second statement is written only when HrFinalImportacao is given and is limited
        ' to the file being updated. It deletes this administrator's ArquivoEDI row for the file
        ' when it has no ResumoDeVendaEDI row with the same file id, administrator and
        ' establishment. It runs after the update in the same batch.
        If HrFinalImportacao <> Nothing Then
            sql.AppendLine(" delete arquivoedi ")
            sql.AppendLine(" from arquivoedi ")
            ' Each ArquivoEDI row that matches the file id and administrator is tested against its
            ' own NoEstabelecimento. When several establishments share that pair, only the rows
            ' without summaries are removed.
            sql.AppendLine(" where  not exists (select 1 ")
            sql.AppendLine("					from ResumoDeVendaEDI  ")
            sql.AppendLine("					where arquivoedi.IdArquivoEDI = ResumoDeVendaEDI.IdArquivoEDI ")
            sql.AppendLine("							and arquivoedi.IdAdministradoraCartao = ResumoDeVendaEDI.IdAdministradoraCartao ")
            sql.AppendLine("							and arquivoedi.NoEstabelecimento = ResumoDeVendaEDI.NoEstabelecimento)  ")
            sql.AppendLine("        and arquivoedi.IdArquivoEDI = @IdArquivoEDI ")
            sql.AppendLine("        and arquivoedi.IdAdministradoraCartao = @IdAdministradoraCartao ")
        End If

        Return sql.ToString()

    End Function

    Friend Shared Function _obterResumoEletronicoCartaoEDISQLSelect(ByVal CdCgcCpf As String,
                                                                    ByVal IdResumoEletronicoCartaoEDI As Integer,
                                                                    Optional ByVal IcConsultaRegistroEspecifico As Boolean = False) As String

        Dim sql As StringBuilder = New StringBuilder

        ' The columns use underscore aliases such as Id_ResumoEletronicoCartaoEDI. The arquivo_ee
        ' version returns the same aliases in the same order, so one reader can handle either
        ' result.
        sql.AppendLine("SELECT")
        sql.AppendLine("         ResumoDeVendaEDI.IdResumoDeVenda As Id_ResumoEletronicoCartaoEDI,")
        sql.AppendLine("         ResumoDeVendaEDI.IdAdministradoraCartao As Cd_AdministradoraCartaoEDI,")
        sql.AppendLine("         ArquivoEDI.NoSequenciaArquivo As No_SequenciaArquivo,")
        sql.AppendLine("         AdministradoraCartaoEDI.NmAdministradoraCartao As Nm_AdministradoraCartao,")
        sql.AppendLine("         BandeiraEDI.NmBandeira As Nm_Bandeira,")
        sql.AppendLine("         ResumoDeVendaEDI.NoTipoResumoVenda As No_TipoResumoVenda,")
        ' The CASE turns the numeric summary type into a label, from 1 (VENDA) to 6 (PREVISAO PARA
        ' AJUSTE). Any other value, including NULL, becomes OUTROS. For example, 3 gives
        ' RECEBIMENTO ANTECIPADO and 9 gives OUTROS.
        sql.AppendLine("         Case NoTipoResumoVenda")
        sql.AppendLine("        	  When 1 Then 'VENDA'")
        sql.AppendLine("              When 2 Then 'RECEBIMENTO NORMAL'")
        sql.AppendLine("        	  When 3 Then 'RECEBIMENTO ANTECIPADO'")
        sql.AppendLine("        	  WHEN 4 Then 'SALDO EM ABERTO'")
        sql.AppendLine("        	  WHEN 5 Then 'AJUSTE'")
        sql.AppendLine("        	  WHEN 6 Then 'PREVISAO PARA AJUSTE'")
        sql.AppendLine("        	  Else 'OUTROS'")
        sql.AppendLine("          End As Ds_TipoResumoVenda,")
        sql.AppendLine("          ResumoDeVendaEDI.NoEstabelecimento As No_Estabelecimento,")
        sql.AppendLine("          ResumoDeVendaEDI.IdArquivoEDI As Id_ArquivoEDI,")
        sql.AppendLine("          ResumoDeVendaEDI.NoResumoDeVenda As No_ResumoDeVenda,")
        sql.AppendLine("          ResumoDeVendaEDI.NoBanco As No_Banco,")
        sql.AppendLine("          ResumoDeVendaEDI.NoAgencia As No_Agencia,")
        sql.AppendLine("          ResumoDeVendaEDI.NoConta As No_Conta,")
        sql.AppendLine("          ResumoDeVendaEDI.DtResumoVenda As Dt_ResumoVenda,")
        sql.AppendLine("          ResumoDeVendaEDI.QtComprovanteVendaAceito As Qt_ComprovanteVendaAceito,")
        sql.AppendLine("          ResumoDeVendaEDI.QtComprovanteVendaRejeitado As Qt_ComprovanteVendaRejeitado,")
        sql.AppendLine("          ResumoDeVendaEDI.VlBruto As Vl_Bruto,")
        sql.AppendLine("          ResumoDeVendaEDI.VlRejeitado As Vl_Rejeitado,")
        sql.AppendLine("          ResumoDeVendaEDI.VlDesconto As Vl_Desconto,")
        sql.AppendLine("          ResumoDeVendaEDI.VlLiquido As Vl_Liquido,")
        ' When DtCredito is NULL, the summary date is reported as the credit date. Dt_Credito is
        ' therefore NULL only when DtResumoVenda is NULL too.
        sql.AppendLine("          ISNULL(ResumoDeVendaEDI.DtCredito, ResumoDeVendaEDI.DtResumoVenda) As Dt_Credito,")
        sql.AppendLine("          ResumoDeVendaEDI.DtCapturaTransacao As Dt_CapturaTransacao,")
        sql.AppendLine("          ArquivoEDI.DtEmissao As Dt_EmissaoArquivo,")
        sql.AppendLine("          ResumoDeVendaEDI.TxComissao As Tx_Comissao,")
        sql.AppendLine("          ResumoDeVendaEDI.VlTarifa As Vl_Tarifa,")
        sql.AppendLine("          ResumoDeVendaEDI.TxGarantia As Tx_Garantia,")
        sql.AppendLine("          BandeiraEDI.Idbandeira as Cd_BandeiraCartaoEDI,")
        sql.AppendLine("          ResumoDeVendaEDI.IcDuplicado as Ic_Duplicado")
        sql.AppendLine("FROM      ResumoDeVendaEDI")
        ' BandeiraEDI is a LEFT JOIN, so a summary with no matching flag row is still listed, with
        ' NULL Nm_Bandeira and Cd_BandeiraCartaoEDI. Every other join is INNER, so a summary
        ' missing its file, parameter, administrator or client row is left out.
        sql.AppendLine("          LEFT JOIN BandeiraEDI ON BandeiraEDI.IdBandeira = ResumoDeVendaEDI.IdBandeira")
        sql.AppendLine("          INNER JOIN ArquivoEDI ON ArquivoEDI.IdAdministradoraCartao = ResumoDeVendaEDI.IdAdministradoraCartao")
        sql.AppendLine("	                 And ArquivoEDI.NoEstabelecimento = ResumoDeVendaEDI.NoEstabelecimento")
        sql.AppendLine("		    	     And ArquivoEDI.IdArquivoEDI = ResumoDeVendaEDI.IdArquivoEDI")
        sql.AppendLine("          INNER JOIN ParametroEDI ON ParametroEDI.IdAdministradoraCartao = ArquivoEDI.IdAdministradoraCartao")
        sql.AppendLine("                     And ParametroEDI.NoEstabelecimento = ArquivoEDI.NoEstabelecimento")
        sql.AppendLine("          INNER JOIN AdministradoraCartaoEDI ON AdministradoraCartaoEDI.IdAdministradoraCartao = ParametroEDI.IdAdministradoraCartao")
        sql.AppendLine("          INNER JOIN Cliente ON Cliente.IdCliente  = ParametroEDI.IdCliente")
        ' The client filter is plain equality on @CdCgcCpf, so the document number must be bound
        ' in the same format as CdCnpjOucCpf stores it.
        sql.AppendLine("WHERE    Cliente.CdCnpjOucCpf =@CdCgcCpf ")

        If IcConsultaRegistroEspecifico Then
            sql.AppendLine("         And ResumoDeVendaEDI.IdResumoDeVenda =  @IdResumoEletronicoCartaoEDI")
        Else
            sql.AppendLine("         And ResumoDeVendaEDI.IdResumoDeVenda > @IdResumoEletronicoCartaoEDI")
        End If
        sql.AppendLine("ORDER BY ResumoDeVendaEDI.IdResumoDeVenda")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the same column names and order as the ResumoDeVendaEDI summary query, read from the
    ''' arquivo_ee/resumo_ee tables, with one row per parcela_resumo_ee instalment.
    ''' Id_ResumoEletronicoCartaoEDI here is id_parcela_resumo_ee, so both the single-id and the
    ''' later-id filters work on instalment ids. Gross, discount, net and credit date come from the
    ''' instalment; counts and the rejected value come from its summary.
    ''' </summary>
    Friend Shared Function _obterBDEe38ResumoEletronicoCartaoEDISQLSelect(ByVal CdCgcCpf As String,
                                                                    ByVal IdResumoEletronicoCartaoEDI As Integer,
                                                                    Optional ByVal IcConsultaRegistroEspecifico As Boolean = False) As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("Select parcela_resumo_ee.id_parcela_resumo_ee As Id_ResumoEletronicoCartaoEDI")
        sql.AppendLine("      ,arquivo_ee.id_adquirente As Cd_AdministradoraCartaoEDI")
        sql.AppendLine("	  ,arquivo_ee.no_sequencia_arquivo As No_SequenciaArquivo")
        sql.AppendLine("      ,adquirente.nm_adquirente As Nm_AdministradoraCartao")
        sql.AppendLine("      ,bandeira.nm_bandeira As Nm_Bandeira")
        sql.AppendLine("      ,resumo_ee.no_tipo_resumo_venda As No_TipoResumoVenda")
        sql.AppendLine("      ,Case resumo_ee.no_tipo_resumo_venda")
        sql.AppendLine("            When 1 Then 'VENDA'")
        sql.AppendLine("            When 2 Then 'RECEBIMENTO NORMAL'")
        sql.AppendLine("            When 3 Then 'RECEBIMENTO ANTECIPADO'")
        sql.AppendLine("            WHEN 4 Then 'SALDO EM ABERTO'")
        sql.AppendLine("            WHEN 5 Then 'AJUSTE'")
        sql.AppendLine("        	WHEN 6 Then 'PREVISAO PARA AJUSTE'")
        sql.AppendLine("            Else 'OUTROS'")
        sql.AppendLine("       End As Ds_TipoResumoVenda")
        sql.AppendLine("	  ,resumo_ee.no_codigo_estabelecimento As No_Estabelecimento")
        sql.AppendLine("      ,arquivo_ee.id_arquivo_ee As Id_ArquivoEDI")
        sql.AppendLine("      ,resumo_ee.no_resumo_venda As No_ResumoDeVenda")
        sql.AppendLine("      ,resumo_ee.no_banco As No_Banco")
        sql.AppendLine("      ,resumo_ee.no_agencia As No_Agencia")
        sql.AppendLine("      ,resumo_ee.no_conta As No_Conta")
        sql.AppendLine("      ,resumo_ee.dt_resumo_ee As Dt_ResumoVenda")
        ' ISNULL puts 0 in place of missing counts and amounts, so these columns are never NULL
        ' here. The ResumoDeVendaEDI version returns its stored values unchanged.
        sql.AppendLine("      ,ISNULL(resumo_ee.qt_comprovante_aceito,0) As Qt_ComprovanteVendaAceito")
        sql.AppendLine("      ,ISNULL(resumo_ee.qt_comprovante_rejeitado,0) As Qt_ComprovanteVendaRejeitado")
        sql.AppendLine("      ,ISNULL(parcela_resumo_ee.vl_parcela, 0) As Vl_Bruto")
        sql.AppendLine("      ,ISNULL(resumo_ee.vl_rejeitado, 0) As Vl_Rejeitado")
        sql.AppendLine("      ,ISNULL(parcela_resumo_ee.vl_desconto, 0) As Vl_Desconto")
        sql.AppendLine("      ,ISNULL(parcela_resumo_ee.vl_liquido, 0) As Vl_Liquido")
        sql.AppendLine("      ,ISNULL(parcela_resumo_ee.dt_credito_parcela, resumo_ee.dt_resumo_ee) As Dt_Credito")
        sql.AppendLine("      ,resumo_ee.dt_captura As Dt_CapturaTransacao")
        sql.AppendLine("      ,arquivo_ee.dt_emissao As Dt_EmissaoArquivo")
        sql.AppendLine("      ,ISNULL(resumo_ee.vl_taxa_servico, 0) As Tx_Comissao")
        ' vl_gorjeta is returned under the name Vl_Tarifa, and Tx_Garantia is the constant 0, so
        ' the set of aliases matches the other summary query.
        sql.AppendLine("      ,ISNULL(resumo_ee.vl_gorjeta, 0) As Vl_Tarifa")
        sql.AppendLine("      ,0 As Tx_Garantia")
        sql.AppendLine("      ,resumo_ee.id_bandeira As Cd_BandeiraCartaoEDI")
        sql.AppendLine("      ,resumo_ee.ic_duplicado As Ic_Duplicado")
        sql.AppendLine("From estabelecimento")
        sql.AppendLine("       INNER JOIN identificacao_estabelecimento ON identificacao_estabelecimento.id_estabelecimento = estabelecimento.id_estabelecimento")
        sql.AppendLine("       INNER JOIN adquirente ON adquirente.id_adquirente = identificacao_estabelecimento.id_adquirente")
        ' arquivo_ee is joined on the acquirer only. resumo_ee then links each file to the
        ' establishment through no_codigo_estabelecimento, so a file appears for a CNPJ only
        ' through summaries that carry one of that establishment's codes for that acquirer.
        sql.AppendLine("       INNER JOIN arquivo_ee ON arquivo_ee.id_adquirente = adquirente.id_adquirente")
        sql.AppendLine("       INNER JOIN resumo_ee ON resumo_ee.id_arquivo_ee = arquivo_ee.id_arquivo_ee")
        sql.AppendLine("                  And resumo_ee.no_codigo_estabelecimento = identificacao_estabelecimento.no_codigo_estabelecimento")
        ' The INNER JOIN drops summaries that have no instalment rows and repeats a summary's
        ' columns once per instalment. A summary paid in three instalments gives three rows with
        ' three different ids.
        sql.AppendLine("	   INNER JOIN parcela_resumo_ee ON parcela_resumo_ee.id_resumo_ee = resumo_ee.id_resumo_ee")
        sql.AppendLine("       LEFT JOIN  bandeira On bandeira.id_bandeira = resumo_ee.id_bandeira")
        sql.AppendLine("WHERE  estabelecimento.no_cnpj_estabelecimento = @CdCgcCpf")

        If IcConsultaRegistroEspecifico Then
            sql.AppendLine("       And parcela_resumo_ee.id_parcela_resumo_ee = @IdResumoEletronicoCartaoEDI")
        Else
            sql.AppendLine("       And parcela_resumo_ee.id_parcela_resumo_ee > @IdResumoEletronicoCartaoEDI")
        End If
        sql.AppendLine("ORDER BY parcela_resumo_ee.id_parcela_resumo_ee")

        Return sql.ToString

    End Function

    '''<summary>Obtém as informações para montar o resumo eletrônico.</summary>
    Friend Shared Function Desativado_obterBDEe38ResumoEletronicoCartaoEDISQLSelect(ByVal CdCgcCpf As String,
                                                                    ByVal IdResumoEletronicoCartaoEDI As Integer,
                                                                    Optional ByVal IcConsultaRegistroEspecifico As Boolean = False) As String

        ' Uses the same joins and columns as the instalment-based query above, but without
        ' parcela_resumo_ee. It returns one row per resumo_ee, filtered and ordered by
        ' id_resumo_ee, and takes gross, discount, net and credit date from the summary itself.
        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("Select resumo_ee.id_resumo_ee As Id_ResumoEletronicoCartaoEDI")
        sql.AppendLine("      ,arquivo_ee.id_adquirente As Cd_AdministradoraCartaoEDI")
        sql.AppendLine("	  ,arquivo_ee.no_sequencia_arquivo As No_SequenciaArquivo")
        sql.AppendLine("      ,adquirente.nm_adquirente As Nm_AdministradoraCartao")
        sql.AppendLine("      ,bandeira.nm_bandeira As Nm_Bandeira")
        sql.AppendLine("      ,resumo_ee.no_tipo_resumo_venda As No_TipoResumoVenda")
        sql.AppendLine("      ,Case resumo_ee.no_tipo_resumo_venda")
        sql.AppendLine("            When 1 Then 'VENDA'")
        sql.AppendLine("            When 2 Then 'RECEBIMENTO NORMAL'")
        sql.AppendLine("            When 3 Then 'RECEBIMENTO ANTECIPADO'")
        sql.AppendLine("            WHEN 4 Then 'SALDO EM ABERTO'")
        sql.AppendLine("            WHEN 5 Then 'AJUSTE'")
        sql.AppendLine("        	WHEN 6 Then 'PREVISAO PARA AJUSTE'")
        sql.AppendLine("            Else 'OUTROS'")
        sql.AppendLine("       End As Ds_TipoResumoVenda")
        sql.AppendLine("	  ,resumo_ee.no_codigo_estabelecimento As No_Estabelecimento")
        sql.AppendLine("      ,arquivo_ee.id_arquivo_ee As Id_ArquivoEDI")
        sql.AppendLine("      ,resumo_ee.no_resumo_venda As No_ResumoDeVenda")
        sql.AppendLine("      ,resumo_ee.no_banco As No_Banco")
        sql.AppendLine("      ,resumo_ee.no_agencia As No_Agencia")
        sql.AppendLine("      ,resumo_ee.no_conta As No_Conta")
        sql.AppendLine("      ,resumo_ee.dt_resumo_ee As Dt_ResumoVenda")
        sql.AppendLine("      ,ISNULL(resumo_ee.qt_comprovante_aceito,0) As Qt_ComprovanteVendaAceito")
        sql.AppendLine("      ,ISNULL(resumo_ee.qt_comprovante_rejeitado,0) As Qt_ComprovanteVendaRejeitado")
        sql.AppendLine("      ,ISNULL(resumo_ee.vl_bruto, 0) As Vl_Bruto")
        sql.AppendLine("      ,ISNULL(resumo_ee.vl_rejeitado, 0) As Vl_Rejeitado")
        sql.AppendLine("      ,ISNULL(resumo_ee.vl_desconto, 0) As Vl_Desconto")
        sql.AppendLine("      ,ISNULL(resumo_ee.vl_liquido, 0) As Vl_Liquido")
        sql.AppendLine("      ,ISNULL(resumo_ee.dt_credito, resumo_ee.dt_resumo_ee) As Dt_Credito")
        sql.AppendLine("      ,resumo_ee.dt_captura As Dt_CapturaTransacao")
        sql.AppendLine("      ,arquivo_ee.dt_emissao As Dt_EmissaoArquivo")
        sql.AppendLine("      ,ISNULL(resumo_ee.vl_taxa_servico, 0) As Tx_Comissao")
        sql.AppendLine("      ,ISNULL(resumo_ee.vl_gorjeta, 0) As Vl_Tarifa")
        sql.AppendLine("      ,0 As Tx_Garantia")
        sql.AppendLine("      ,resumo_ee.id_bandeira As Cd_BandeiraCartaoEDI")
        sql.AppendLine("      ,resumo_ee.ic_duplicado As Ic_Duplicado")
        sql.AppendLine("From estabelecimento")
        sql.AppendLine("       INNER JOIN identificacao_estabelecimento ON identificacao_estabelecimento.id_estabelecimento = estabelecimento.id_estabelecimento")
        sql.AppendLine("       INNER JOIN adquirente ON adquirente.id_adquirente = identificacao_estabelecimento.id_adquirente")
        sql.AppendLine("       INNER JOIN arquivo_ee ON arquivo_ee.id_adquirente = adquirente.id_adquirente")
        sql.AppendLine("       INNER JOIN resumo_ee ON resumo_ee.id_arquivo_ee = arquivo_ee.id_arquivo_ee")
        sql.AppendLine("                  And resumo_ee.no_codigo_estabelecimento = identificacao_estabelecimento.no_codigo_estabelecimento")
        sql.AppendLine("       LEFT JOIN bandeira On bandeira.id_bandeira = resumo_ee.id_bandeira")
        sql.AppendLine("WHERE  estabelecimento.no_cnpj_estabelecimento = @CdCgcCpf")

        If IcConsultaRegistroEspecifico Then
            sql.AppendLine("   And resumo_ee.id_resumo_ee =  @IdResumoEletronicoCartaoEDI")
        Else
            sql.AppendLine("   And resumo_ee.id_resumo_ee > @IdResumoEletronicoCartaoEDI")
        End If
        sql.AppendLine("ORDER BY resumo_ee.id_resumo_ee")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Lists the receipts of the client's summaries, one row per ComprovanteDeVendaEDI row, with
    ''' the summary id in the first column. The IcConsultaRegistroEspecifico switch chooses one
    ''' summary or all later ones, as in the summary query. The ORDER BY, however, sorts by
    ''' administrator name, flag, receipt text and summary type, not by summary id.
    ''' </summary>
    Friend Shared Function _obterExtratoEletronicoVendaCartaoEDISQLSelect(ByVal CdCgcCpf As String,
                                                                            ByVal IdResumoEletronicoCartaoEDI As Integer,
                                                                            Optional ByVal IcConsultaRegistroEspecifico As Boolean = False) As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("Select   ResumoDeVendaEDI.IdResumoDeVenda As Id_ResumoEletronicoCartaoEDI,")
        sql.AppendLine("         ComprovanteDeVendaEDI.IdComprovanteVenda As Id_LancamentoEDI,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DsTerminal As Ds_Terminal,")
        ' IsNull turns a missing capture type or rejection reason, coming from the LEFT JOINs
        ' below, into an empty string, so these two columns are never NULL.
        sql.AppendLine("         IsNull(TipoCapturaEDI.DsTipoCaptura,'') As Ds_TipoCaptura,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DsNumeroCartao As Ds_NumeroCartao,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DsComprovanteVenda As Ds_ComprovanteVenda,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DsAutorizacao As Ds_Autorizacao,")
        sql.AppendLine("         IsNull(MotivoRejeicaoEDI.DsMotivoRejeicao,'') As Ds_MotivoRejeicao,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DtComprovanteVenda As Dt_ComprovanteVenda,")
        sql.AppendLine("         ComprovanteDeVendaEDI.VlComprovanteVenda As Vl_ComprovanteVenda,")
        sql.AppendLine("         ComprovanteDeVendaEDI.VlDesconto As Vl_Desconto,")
        sql.AppendLine("         ComprovanteDeVendaEDI.VlComissao As Vl_Comissao,")
        sql.AppendLine("         ComprovanteDeVendaEDI.VlLiquido As Vl_Liquido,")
        sql.AppendLine("         ResumoDeVendaEDI.IcDuplicado as Ic_Duplicado")
        sql.AppendLine("FROM     AdministradoraCartaoEDI")
        sql.AppendLine("         INNER JOIN ParametroEDI ON ParametroEDI.IdAdministradoraCartao = AdministradoraCartaoEDI.IdAdministradoraCartao")
        sql.AppendLine("	     INNER JOIN ArquivoEDI ON ArquivoEDI.IdAdministradoraCartao = ParametroEDI.IdAdministradoraCartao")
        sql.AppendLine("	                And ArquivoEDI.NoEstabelecimento = ParametroEDI.NoEstabelecimento")
        sql.AppendLine("	     INNER JOIN Cliente ON Cliente.IdCliente = ParametroEDI.IdCliente")
        sql.AppendLine("	     INNER JOIN ResumoDeVendaEDI ON ResumoDeVendaEDI.IdAdministradoraCartao = ArquivoEDI.IdAdministradoraCartao")
        sql.AppendLine("	                And ResumoDeVendaEDI.NoEstabelecimento = ArquivoEDI.NoEstabelecimento")
        sql.AppendLine("		 		    And ResumoDeVendaEDI.IdArquivoEDI = ArquivoEDI.IdArquivoEDI")
        sql.AppendLine("		 LEFT JOIN  BandeiraEDI ON BandeiraEDI.IdBandeira = ResumoDeVendaEDI.IdBandeira")
        ' Receipts are linked to their summary by IdResumoDeVenda. The other three conditions in
        ' this ON clause compare ResumoDeVendaEDI with ArquivoEDI, which the earlier
        ' ResumoDeVendaEDI join already requires.
        sql.AppendLine("         INNER JOIN ComprovanteDeVendaEDI ON ComprovanteDeVendaEDI.IdResumoDeVenda = ResumoDeVendaEDI.IdResumoDeVenda")
        sql.AppendLine("		 		    And ResumoDeVendaEDI.IdAdministradoraCartao = ArquivoEDI.IdAdministradoraCartao")
        sql.AppendLine("	                And ResumoDeVendaEDI.NoEstabelecimento = ArquivoEDI.NoEstabelecimento")
        sql.AppendLine("		 		    And ResumoDeVendaEDI.IdArquivoEDI = ArquivoEDI.IdArquivoEDI")
        sql.AppendLine("         LEFT JOIN  MotivoRejeicaoEDI ON MotivoRejeicaoEDI.IdMotivoRejeicao = ComprovanteDeVendaEDI.IdMotivoRejeicao")
        sql.AppendLine("	     LEFT JOIN  TipoCapturaEDI ON TipoCapturaEDI.IdTipoCaptura =  ComprovanteDeVendaEDI.IdTipoCaptura")
        sql.AppendLine("	     LEFT JOIN  TipoResumoVendaEDI ON TipoResumoVendaEDI.IdAdministradoraCartao = ResumoDeVendaEDI.IdAdministradoraCartao")
        sql.AppendLine("	                And TipoResumoVendaEDI.DsTipoNaAdministradoraEDI = ResumoDeVendaEDI.DsTipoNaAdministradoraEDI")
        sql.AppendLine("WHERE    Cliente.CdCnpjOucCpf = @CdCgcCpf")

        If IcConsultaRegistroEspecifico Then
            sql.AppendLine("         And ResumoDeVendaEDI.IdResumoDeVenda =  @IdResumoEletronicoCartaoEDI")
        Else
            sql.AppendLine("         And ResumoDeVendaEDI.IdResumoDeVenda > @IdResumoEletronicoCartaoEDI")
        End If
        sql.AppendLine("ORDER BY AdministradoraCartaoEDI.NmAdministradoraCartao,")
        sql.AppendLine("         BandeiraEDI.NmBandeira,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DsComprovanteVenda,")
        sql.AppendLine("		 ResumoDeVendaEDI.NoTipoResumoVenda")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The receipt-level query for the arquivo_ee schema, with one row per receipt instalment. Each
    ''' receipt instalment is paired with the summary instalment of the same no_parcela, so
    ''' Id_ResumoEletronicoCartaoEDI is the summary instalment id. Rows are ordered by that id, then
    ''' by receipt date and receipt id.
    ''' </summary>
    Friend Shared Function _obterBDEe38ExtratoEletronicoVendaCartaoEDISQLSelect(ByVal CdCgcCpf As String,
                                                                                ByVal IdResumoEletronicoCartaoEDI As Integer,
                                                                                Optional ByVal IcConsultaRegistroEspecifico As Boolean = False) As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("SELECT  parcela_resumo_ee.id_parcela_resumo_ee As Id_ResumoEletronicoCartaoEDI")
        sql.AppendLine("       ,parcela_comprovante_ee.id_parcela_comprovante_ee As Id_LancamentoEDI")
        sql.AppendLine("       ,comprovante_ee.ds_terminal As Ds_Terminal")
        sql.AppendLine("       ,ISNULL(tipo_captura_ee.DsTipoCaptura,'') As Ds_TipoCaptura")
        sql.AppendLine("       ,comprovante_ee.ds_numero_cartao As Ds_NumeroCartao")
        sql.AppendLine("       ,comprovante_ee.ds_comprovante As Ds_ComprovanteVenda")
        sql.AppendLine("       ,comprovante_ee.ds_autorizacao As Ds_Autorizacao")
        sql.AppendLine("       ,ISNULL(motivo_rejeicao.ds_motivo_rejeicao,'') As Ds_MotivoRejeicao")
        sql.AppendLine("       ,comprovante_ee.dt_comprovante_ee As Dt_ComprovanteVenda")
        ' Vl_ComprovanteVenda is the instalment value, not the receipt total. Vl_Comissao is the
        ' receipt's commission and is repeated on each of its instalment rows.
        sql.AppendLine("       ,parcela_comprovante_ee.vl_parcela As Vl_ComprovanteVenda")
        sql.AppendLine("       ,ISNULL(parcela_comprovante_ee.vl_desconto, 0) As Vl_Desconto")
        sql.AppendLine("       ,ISNULL(comprovante_ee.vl_comissao, 0) As Vl_Comissao")
        sql.AppendLine("       ,ISNULL(parcela_comprovante_ee.vl_liquido, 0)  As Vl_Liquido")
        sql.AppendLine("       ,resumo_ee.ic_duplicado As Ic_Duplicado")
        sql.AppendLine("FROM    estabelecimento")
        sql.AppendLine("		INNER JOIN identificacao_estabelecimento ON identificacao_estabelecimento.id_estabelecimento = estabelecimento.id_estabelecimento")
        sql.AppendLine("	    INNER JOIN adquirente ON adquirente.id_adquirente = identificacao_estabelecimento.id_adquirente")
        sql.AppendLine("	    INNER JOIN arquivo_ee ON arquivo_ee.id_adquirente = adquirente.id_adquirente")
        sql.AppendLine("	    INNER JOIN resumo_ee ON resumo_ee.id_arquivo_ee = arquivo_ee.id_arquivo_ee")
        sql.AppendLine("                  And resumo_ee.no_codigo_estabelecimento = identificacao_estabelecimento.no_codigo_estabelecimento")
        sql.AppendLine("	    INNER Join parcela_resumo_ee ON parcela_resumo_ee.id_resumo_ee = resumo_ee.id_resumo_ee")
        ' Receipts are joined to the summary, and their instalments to the summary instalment by
        ' number. For summary instalment 2 with id 900, only receipt instalments numbered 2 are
        ' listed. A receipt with two instalments therefore gives no row under the summary's third
        ' instalment.
        sql.AppendLine("		INNER JOIN comprovante_ee ON comprovante_ee.id_resumo_ee = resumo_ee.id_resumo_ee")
        sql.AppendLine("        INNER Join parcela_comprovante_ee ON parcela_comprovante_ee.id_comprovante_ee = comprovante_ee.id_comprovante_ee")
        sql.AppendLine("                   And parcela_comprovante_ee.no_parcela = parcela_resumo_ee.no_parcela")
        sql.AppendLine("		LEFT JOIN tipo_captura_ee ON tipo_captura_ee.id_tipo_captura_ee = comprovante_ee.id_tipo_captura_ee")
        sql.AppendLine("		LEFT JOIN motivo_rejeicao ON motivo_rejeicao.id_motivo_rejeicao = comprovante_ee.id_motivo_rejeicao")
        sql.AppendLine("WHERE   estabelecimento.no_cnpj_estabelecimento = @CdCgcCpf")

        If IcConsultaRegistroEspecifico Then
            sql.AppendLine("         And parcela_resumo_ee.id_parcela_resumo_ee = @IdResumoEletronicoCartaoEDI")
        Else
            sql.AppendLine("         And parcela_resumo_ee.id_parcela_resumo_ee > @IdResumoEletronicoCartaoEDI")
        End If
        sql.AppendLine("ORDER BY parcela_resumo_ee.id_parcela_resumo_ee,")
        sql.AppendLine("         comprovante_ee.dt_comprovante_ee,")
        sql.AppendLine("         comprovante_ee.id_comprovante_ee")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Lists the receipts of exactly one summary id and has no switch for later ids. It matches the
    ''' earlier receipt query except that most tables are read with NoLock and the receipt text is
    ''' returned as No_Transacao instead of Ds_ComprovanteVenda. A reader of this result must use
    ''' that name.
    ''' </summary>
    Friend Shared Function _obterExtratoEletronicoVendaCartaoEDIDepoisDaPesquisaSQLSelect(ByVal CdCgcCpf As String,
                                                                                          ByVal IdResumoEletronicoCartaoEDI As Integer) As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("SELECT   ResumoDeVendaEDI.IdResumoDeVenda As Id_ResumoEletronicoCartaoEDI,")
        sql.AppendLine("         ComprovanteDeVendaEDI.IdComprovanteVenda As Id_LancamentoEDI,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DsTerminal As Ds_Terminal,")
        sql.AppendLine("         IsNull(TipoCapturaEDI.DsTipoCaptura,'') As Ds_TipoCaptura,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DsNumeroCartao As Ds_NumeroCartao,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DsComprovanteVenda As No_Transacao,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DsAutorizacao As Ds_Autorizacao,")
        sql.AppendLine("         IsNull(MotivoRejeicaoEDI.DsMotivoRejeicao,'') As Ds_MotivoRejeicao,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DtComprovanteVenda As Dt_ComprovanteVenda,")
        sql.AppendLine("         ComprovanteDeVendaEDI.VlComprovanteVenda As Vl_ComprovanteVenda,")
        sql.AppendLine("         ComprovanteDeVendaEDI.VlDesconto As Vl_Desconto,")
        sql.AppendLine("         ComprovanteDeVendaEDI.VlComissao As Vl_Comissao,")
        sql.AppendLine("         ComprovanteDeVendaEDI.VlLiquido As Vl_Liquido,")
        sql.AppendLine("         ResumoDeVendaEDI.IcDuplicado as Ic_Duplicado")
        sql.AppendLine("FROM     AdministradoraCartaoEDI With (NoLock)")
        sql.AppendLine("         INNER JOIN ParametroEDI With (NoLock) ON ParametroEDI.IdAdministradoraCartao = AdministradoraCartaoEDI.IdAdministradoraCartao")
        sql.AppendLine("	     INNER JOIN ArquivoEDI With (NoLock) ON ArquivoEDI.IdAdministradoraCartao = ParametroEDI.IdAdministradoraCartao")
        sql.AppendLine("	                And ArquivoEDI.NoEstabelecimento = ParametroEDI.NoEstabelecimento")
        sql.AppendLine("	     INNER JOIN Cliente With (NoLock) ON Cliente.IdCliente = ParametroEDI.IdCliente")
        sql.AppendLine("	     INNER JOIN ResumoDeVendaEDI ON ResumoDeVendaEDI.IdAdministradoraCartao = ArquivoEDI.IdAdministradoraCartao")
        sql.AppendLine("	                And ResumoDeVendaEDI.NoEstabelecimento = ArquivoEDI.NoEstabelecimento")
        sql.AppendLine("		 		    And ResumoDeVendaEDI.IdArquivoEDI = ArquivoEDI.IdArquivoEDI")
        sql.AppendLine("		 LEFT JOIN  BandeiraEDI With (NoLock) ON BandeiraEDI.IdBandeira = ResumoDeVendaEDI.IdBandeira")
        sql.AppendLine("         INNER JOIN ComprovanteDeVendaEDI With (NoLock) ON ComprovanteDeVendaEDI.IdResumoDeVenda = ResumoDeVendaEDI.IdResumoDeVenda")
        sql.AppendLine("		 		    And ResumoDeVendaEDI.IdAdministradoraCartao = ArquivoEDI.IdAdministradoraCartao")
        sql.AppendLine("	                And ResumoDeVendaEDI.NoEstabelecimento = ArquivoEDI.NoEstabelecimento")
        sql.AppendLine("		 		    And ResumoDeVendaEDI.IdArquivoEDI = ArquivoEDI.IdArquivoEDI")
        sql.AppendLine("         LEFT JOIN  MotivoRejeicaoEDI With (NoLock) ON MotivoRejeicaoEDI.IdMotivoRejeicao = ComprovanteDeVendaEDI.IdMotivoRejeicao")
        sql.AppendLine("	     LEFT JOIN  TipoCapturaEDI With (NoLock) ON TipoCapturaEDI.IdTipoCaptura =  ComprovanteDeVendaEDI.IdTipoCaptura")
        sql.AppendLine("	     LEFT JOIN  TipoResumoVendaEDI With (NoLock) ON TipoResumoVendaEDI.IdAdministradoraCartao = ResumoDeVendaEDI.IdAdministradoraCartao")
        sql.AppendLine("	                And TipoResumoVendaEDI.DsTipoNaAdministradoraEDI = ResumoDeVendaEDI.DsTipoNaAdministradoraEDI")
        sql.AppendLine("WHERE    Cliente.CdCnpjOucCpf = @CdCgcCpf")
        sql.AppendLine("         And ResumoDeVendaEDI.IdResumoDeVenda =  @IdResumoEletronicoCartaoEDI")
        sql.AppendLine("ORDER BY AdministradoraCartaoEDI.NmAdministradoraCartao,")
        sql.AppendLine("         BandeiraEDI.NmBandeira,")
        sql.AppendLine("         ComprovanteDeVendaEDI.DsComprovanteVenda,")
        sql.AppendLine("		 ResumoDeVendaEDI.NoTipoResumoVenda")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Lists the receipt instalments of one summary instalment from the arquivo_ee schema and
    ''' returns No_Transacao, like the other single-id version. It joins resumo_ee to the
    ''' establishment only through no_codigo_estabelecimento, without arquivo_ee or adquirente. The
    ''' CNPJ and the instalment id alone decide the rows.
    ''' </summary>
    Friend Shared Function _obterBDEe38ExtratoEletronicoVendaCartaoEDIDepoisDaPesquisaSQLSelect(ByVal CdCgcCpf As String,
                                                                                                ByVal IdResumoEletronicoCartaoEDI As Integer) As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("SELECT   parcela_resumo_ee.id_parcela_resumo_ee As Id_ResumoEletronicoCartaoEDI")
        sql.AppendLine("        ,parcela_comprovante_ee.id_parcela_comprovante_ee As Id_LancamentoEDI")
        sql.AppendLine("        ,comprovante_ee.ds_terminal As Ds_Terminal")
        sql.AppendLine("        ,ISNULL(tipo_captura_ee.DsTipoCaptura,'') As Ds_TipoCaptura")
        sql.AppendLine("        ,comprovante_ee.ds_numero_cartao As Ds_NumeroCartao")
        sql.AppendLine("        ,comprovante_ee.ds_comprovante As No_Transacao")
        sql.AppendLine("        ,comprovante_ee.ds_autorizacao As Ds_Autorizacao")
        sql.AppendLine("        ,ISNULL(motivo_rejeicao.ds_motivo_rejeicao,'') As Ds_MotivoRejeicao")
        sql.AppendLine("        ,comprovante_ee.dt_comprovante_ee As Dt_ComprovanteVenda")
        sql.AppendLine("        ,parcela_comprovante_ee.vl_parcela As Vl_ComprovanteVenda")
        sql.AppendLine("        ,ISNULL(parcela_comprovante_ee.vl_desconto, 0) As Vl_Desconto")
        sql.AppendLine("        ,ISNULL(comprovante_ee.vl_comissao, 0) As Vl_Comissao")
        sql.AppendLine("        ,ISNULL(parcela_comprovante_ee.vl_liquido, 0)  As Vl_Liquido")
        sql.AppendLine("        ,resumo_ee.ic_duplicado As Ic_Duplicado")
        sql.AppendLine("FROM     estabelecimento")
        sql.AppendLine("         INNER JOIN identificacao_estabelecimento ON identificacao_estabelecimento.id_estabelecimento = estabelecimento .id_estabelecimento")
        sql.AppendLine("         INNER JOIN resumo_ee ON resumo_ee.no_codigo_estabelecimento = identificacao_estabelecimento.no_codigo_estabelecimento")
        sql.AppendLine("	     INNER Join parcela_resumo_ee ON parcela_resumo_ee.id_resumo_ee = resumo_ee.id_resumo_ee")
        sql.AppendLine("         INNER JOIN comprovante_ee ON comprovante_ee.id_resumo_ee = resumo_ee.id_resumo_ee")
        sql.AppendLine("        INNER Join parcela_comprovante_ee ON parcela_comprovante_ee.id_comprovante_ee = comprovante_ee.id_comprovante_ee")
        sql.AppendLine("                   And parcela_comprovante_ee.no_parcela = parcela_resumo_ee.no_parcela")
        sql.AppendLine("		 LEFT JOIN tipo_captura_ee ON tipo_captura_ee.id_tipo_captura_ee = comprovante_ee.id_tipo_captura_ee")
        sql.AppendLine("		 LEFT JOIN motivo_rejeicao ON motivo_rejeicao.id_motivo_rejeicao = comprovante_ee.id_motivo_rejeicao")
        sql.AppendLine("WHERE    estabelecimento.no_cnpj_estabelecimento = @CdCgcCpf")
        sql.AppendLine("         And parcela_resumo_ee.id_parcela_resumo_ee = @IdResumoEletronicoCartaoEDI")
        sql.AppendLine("ORDER BY parcela_resumo_ee.id_parcela_resumo_ee,")
        sql.AppendLine("         comprovante_ee.dt_comprovante_ee,")
        sql.AppendLine("         comprovante_ee.id_comprovante_ee")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Reads the adjustments of one summary, chosen by administrator, establishment, file and
    ''' summary id, all bound as @ parameters. The INNER JOIN to TipoAjusteEDI matches on both
    ''' administrator and type id, so an adjustment whose type has no row for that administrator is
    ''' not returned.
    ''' </summary>
    Friend Shared Function _obterAjusteEDISQLSelect(ByVal IdAdministradoraCartao As Integer,
                                                    ByVal NoEstabelecimento As Integer,
                                                    ByVal IdArquivoEDI As Integer,
                                                    ByVal IdResumoDeVenda As Integer) As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("Select  AjusteEDI.IdAdministradoraCartao")
        sql.AppendLine("       ,AjusteEDI.NoEstabelecimento")
        sql.AppendLine("       ,AjusteEDI.IdArquivoEDI")
        sql.AppendLine("       ,AjusteEDI.IdResumoDeVenda")
        sql.AppendLine("       ,AjusteEDI.IdTipoAjusteEDI")
        sql.AppendLine("       ,AjusteEDI.IdAjusteEDI")
        sql.AppendLine("       ,AjusteEDI.DsNumeroDocumento")
        sql.AppendLine("       ,AjusteEDI.VlAjusteEDI")
        sql.AppendLine("       ,AjusteEDI.NoTipoAjusteEDI")
        sql.AppendLine("       ,AjusteEDI.DtSolicitacaoCancelamento")
        sql.AppendLine("       ,AjusteEDI.DsNumeroCartao")
        sql.AppendLine("       ,AjusteEDI.NoResumoDeVendaOriginal")
        sql.AppendLine("       ,AjusteEDI.DsComprovanteVendaOriginal")
        sql.AppendLine("       ,AjusteEDI.DtTransacaoOriginal")
        sql.AppendLine("       ,AjusteEDI.DsTerminal")
        sql.AppendLine("       ,AjusteEDI.DtPagamentoOriginal")
        sql.AppendLine("       ,TipoAjusteEDI.DsTipoAjusteEDI")
        sql.AppendLine("FROM    AjusteEDI")
        sql.AppendLine("        INNER JOIN TipoAjusteEDI On TipoAjusteEDI.IdAdministradoraCartao = AjusteEDI.IdAdministradoraCartao")
        sql.AppendLine("                   And TipoAjusteEDI.IdTipoAjusteEDI = AjusteEDI.IdTipoAjusteEDI")
        sql.AppendLine("Where   AjusteEDI.IdAdministradoraCartao =@IdAdministradoraCartao")
        sql.AppendLine("        And AjusteEDI.NoEstabelecimento =@NoEstabelecimento")
        sql.AppendLine("        And AjusteEDI.IdArquivoEDI =@IdArquivoEDI")
        sql.AppendLine("        And AjusteEDI.IdResumoDeVenda =@IdResumoDeVenda")

        Return sql.ToString

    End Function

    Friend Shared Function _obterBDEe38AjusteEDISQLSelect(ByVal IdAdministradoraCartao As Integer,
                                                          ByVal NoEstabelecimento As Integer,
                                                          ByVal IdArquivoEDI As Integer,
                                                          ByVal IdResumoDeVenda As Integer) As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("Select arquivo_ee.id_adquirente As IdAdministradoraCartao")
        sql.AppendLine("      ,resumo_ee.no_codigo_estabelecimento As NoEstabelecimento")
        sql.AppendLine("      ,arquivo_ee.id_arquivo_ee As IdArquivoEDI")
        sql.AppendLine("      ,parcela_resumo_ee.id_parcela_resumo_ee As IdResumoDeVenda")
        sql.AppendLine("      ,ajuste_ee.id_tipo_ajuste_ee As IdTipoAjusteEDI")
        sql.AppendLine("      ,ajuste_ee.id_ajuste_ee As IdAjusteEDI")
        sql.AppendLine("      ,ajuste_ee.ds_numero_documento As DsNumeroDocumento")
        sql.AppendLine("      ,ajuste_ee.vl_ajuste_ee As VlAjusteEDI")
        sql.AppendLine("      ,ajuste_ee.no_tipo_ajuste_ee As NoTipoAjusteEDI")
        sql.AppendLine("      ,ajuste_ee.dt_solicitacao_cancelamento As DtSolicitacaoCancelamento")
        sql.AppendLine("      ,ajuste_ee.ds_numero_cartao As DsNumeroCartao")
        sql.AppendLine("      ,ajuste_ee.no_resumo_ee_original As NoResumoDeVendaOriginal")
        sql.AppendLine("      ,ajuste_ee.ds_comprovante_ee_original As DsComprovanteVendaOriginal")
        sql.AppendLine("      ,ajuste_ee.dt_transacao_original As DtTransacaoOriginal")
        sql.AppendLine("      ,ajuste_ee.ds_terminal As DsTerminal")
        sql.AppendLine("      ,ajuste_ee.dt_pagamento_original As DtPagamentoOriginal")
        sql.AppendLine("      ,tipo_ajuste_ee.ds_tipo_ajuste_ee As DsTipoAjusteEDI")
        sql.AppendLine("From  arquivo_ee")
        sql.AppendLine("      INNER JOIN adquirente ON adquirente.id_adquirente = arquivo_ee.id_adquirente")
        sql.AppendLine("      INNER JOIN resumo_ee ON resumo_ee.id_arquivo_ee = arquivo_ee.id_arquivo_ee")
        sql.AppendLine("	  INNER Join parcela_resumo_ee ON parcela_resumo_ee.id_resumo_ee = resumo_ee.id_resumo_ee")
        ' ajuste_ee is joined to resumo_ee, not to the instalment. The instalment filter only
        ' decides which summary's adjustments are read and supplies the IdResumoDeVenda value
        ' shown, so every adjustment of that summary is returned.
        sql.AppendLine("      INNER JOIN ajuste_ee ON ajuste_ee.id_resumo_ee = resumo_ee.id_resumo_ee")
        sql.AppendLine("      LEFT JOIN tipo_ajuste_ee ON tipo_ajuste_ee.id_tipo_ajuste_ee = ajuste_ee.id_tipo_ajuste_ee")
        sql.AppendLine("Where arquivo_ee.id_arquivo_ee = @IdArquivoEDI")
        sql.AppendLine("      And arquivo_ee.id_adquirente = @IdAdministradoraCartao")
        sql.AppendLine("      And resumo_ee.no_codigo_estabelecimento = @NoEstabelecimento")
        sql.AppendLine("	  And parcela_resumo_ee.id_parcela_resumo_ee = @IdResumoDeVenda")

        Return sql.ToString

    End Function

    Friend Shared Function _obterSQLSelectValidacoesCriticas() As String

        Dim sql As StringBuilder = New StringBuilder

        ' IdCritica is an identity column, so each merged row gets its own number. Because of
        ' that, rows returned by the final SELECT DISTINCT * always differ at least by IdCritica,
        ' and repeated pairs are removed earlier, by the UNION.
        sql.AppendLine("declare @ListaCriticas table (IdCritica int identity, dsCritica varchar(200), nmCliente varchar(50)) ")
        ' The joins to AdministradoraCartaoEDI, ParametroEDI and Cliente add the administrator and
        ' client names that every check reports. A summary with no ParametroEDI row for its
        ' administrator and establishment is not gathered.
        sql.AppendLine("select  a.*, dtemissao, adm.NmAdministradoraCartao, B.NmArquivo, cli.NmCliente ")
        sql.AppendLine("into #tbm_resumo ")
        sql.AppendLine("from resumodevendaedi a with(nolock) ")
        sql.AppendLine("     inner join ArquivoEDI b with(nolock) on a.idarquivoedi = b.idarquivoedi ")
        sql.AppendLine("                                          And b.idarquivoedi = @idarquivoedi ")
        sql.AppendLine("     inner join AdministradoraCartaoEDI adm With(nolock) On adm.IdAdministradoraCartao = a.IdAdministradoraCartao ")
        sql.AppendLine("     inner join ParametroEDI par With(nolock) On par.IdAdministradoraCartao = adm.IdAdministradoraCartao           ")
        sql.AppendLine("                                              And par.NoEstabelecimento = b.NoEstabelecimento ")
        sql.AppendLine("     inner join Cliente cli With(nolock) On cli.IdCliente = par.IdCliente ")
        ' Only types 1, 2 and 3 with at least one accepted or rejected receipt are gathered. A
        ' summary whose two counts are both 0 is never reported by any check, even if it has no
        ' receipts.
        sql.AppendLine("     where a.NoTipoResumoVenda In (1,2,3) ")
        sql.AppendLine("           And (a.QtComprovanteVendaAceito + a.QtComprovanteVendaRejeitado) > 0 ")
        sql.AppendLine(vbCrLf)
        ' First check: type 1 or 2 summaries for which the LEFT JOIN finds no
        ' ComprovanteDeVendaEDI row. Each such summary gives one row.
        sql.AppendLine("Select 'RESUMOS DO TIPO VENDA ,RECEBIMENTO E ANTECIPACAO SEM COMPROVANTE' as DsCritica, NmAdministradoraCartao, NmArquivo, a.NoResumoDeVenda, NmCliente  ")
        sql.AppendLine("into #tbl_critica_1 ")
        sql.AppendLine("from #tbm_resumo a ")
        sql.AppendLine("     left join ComprovanteDeVendaEDI b with(nolock) on a.IdResumoDeVenda = b.IdResumoDeVenda ")
        sql.AppendLine("where b.IdComprovanteVenda is null ")
        sql.AppendLine("      AND A.NoTipoResumoVenda IN (1,2) ")
        sql.AppendLine("order by a.dtemissao desc ")
        sql.AppendLine(vbCrLf)
        sql.AppendLine("select 'VALORES DIFERENTES ENTRE RESUMO (TIPO VENDA E RECEBIMENTO) E COMPROVANTE' as DsCritica ")
        sql.AppendLine("       ,NmAdministradoraCartao ")
        sql.AppendLine("       ,NmArquivo ")
        sql.AppendLine("       ,NmCliente ")
        sql.AppendLine("       ,dtemissao ")
        sql.AppendLine("       ,a.NoResumoDeVenda ")
        sql.AppendLine("       ,A.IdResumoDeVenda ")
        sql.AppendLine("       ,A.VlLiquido  ")
        sql.AppendLine("       ,SUM(B.VlLiquido) AS VlLiquidoComprovanteVenda ")
        sql.AppendLine("       ,A.IdAdministradoraCartao ")
        sql.AppendLine("       ,A.VlBruto ")
        sql.AppendLine("       ,A.VlDesconto		 ")
        sql.AppendLine("       ,SUM(B.VlComprovanteVenda) AS VlComprovanteVenda ")
        sql.AppendLine("       ,SUM(B.VlDesconto) AS VlDescontoComprovanteVenda ")
        sql.AppendLine("into #tbl_critica_4 ")
        sql.AppendLine("from #tbm_resumo a ")
        ' The INNER JOIN means summaries with no receipts never reach this check; only the first
        ' check reports them.
        sql.AppendLine("     INNER join ComprovanteDeVendaEDI b with(nolock) on a.IdResumoDeVenda = b.IdResumoDeVenda ")
        sql.AppendLine("WHERE A.NoTipoResumoVenda IN (1,2) ")
        sql.AppendLine("GROUP BY NmAdministradoraCartao, NmArquivo, NmCliente, dtemissao, a.NoResumoDeVenda, A.IdResumoDeVenda, A.VlLiquido ,A.IdAdministradoraCartao,A.VlBruto	,A.VlDesconto ")
        ' Flags a net gap of more than 5 either way between the summary's VlLiquido and the sum of
        ' its receipts. A summary of 1000.00 with receipts summing 1006.00 is flagged. Sums of
        ' 1004.99 or 995.00 are not flagged, because both bounds are strict.
        sql.AppendLine("HAVING ((SUM(B.VLLIQUIDO) - A.VlLiquido < -5) or (SUM(B.VLLIQUIDO) - A.VlLiquido > 5)) ")
        sql.AppendLine("order by dtemissao desc ")
        sql.AppendLine(vbCrLf)
        sql.AppendLine("select 'QTDE DIFERENTES ENTRE RESUMO (TIPO VENDA E RECEBIMENTO) E COMPROVANTE' as DsCritica ")
        sql.AppendLine("       ,NmAdministradoraCartao ")
        sql.AppendLine("       ,NmArquivo ")
        sql.AppendLine("       ,dtemissao ")
        sql.AppendLine("       ,NmCliente ")
        sql.AppendLine("       ,a.NoResumoDeVenda ")
        sql.AppendLine("       ,A.IdResumoDeVenda ")
        sql.AppendLine("       ,A.IdAdministradoraCartao ")
        sql.AppendLine("       ,(A.QtComprovanteVendaAceito + A.QtComprovanteVendaRejeitado) AS Qtde_comprovante_resumo ")
        sql.AppendLine("       ,a.VlBruto")
        sql.AppendLine("       ,COUNT(B.IdComprovanteVenda) AS Qtde_comprovante  	 ")
        sql.AppendLine("into #tbl_critica_5	 ")
        sql.AppendLine("from #tbm_resumo a ")
        sql.AppendLine("     INNER join ComprovanteDeVendaEDI b with(nolock) on a.IdResumoDeVenda = b.IdResumoDeVenda ")
        sql.AppendLine("WHERE A.NoTipoResumoVenda IN (1,2) ")
        sql.AppendLine("GROUP BY NmAdministradoraCartao,NmArquivo, dtemissao, NmCliente ,a.NoResumoDeVenda, A.IdResumoDeVenda, A.IdAdministradoraCartao, (A.QtComprovanteVendaAceito + A.QtComprovanteVendaRejeitado), a.VlBruto ")
        ' Third check: a row is flagged only when both the receipt count and the gross total
        ' differ. A summary stating 10 receipts and 500.00 gross, with 9 stored receipts summing
        ' 480.00, is flagged. With 9 receipts summing 500.00 it is not.
        sql.AppendLine("HAVING (COUNT(B.IdComprovanteVenda) <> (A.QtComprovanteVendaAceito + A.QtComprovanteVendaRejeitado) ")
        sql.AppendLine("       and sum(b.VlComprovanteVenda) <>  a.VlBruto ) ")
        sql.AppendLine("order by dtemissao desc ")
        sql.AppendLine(vbCrLf)
        ' UNION, unlike UNION ALL, drops repeated (dsCritica, NmCliente) pairs, so a client with
        ' many failing summaries under one check gives one row for that check. Only these two
        ' columns are kept; the summary numbers and values collected by the checks are not
        ' returned.
        sql.AppendLine("insert into @ListaCriticas ")
        sql.AppendLine("select dsCritica, NmCliente ")
        sql.AppendLine("from #tbl_critica_1 ")
        sql.AppendLine("union  ")
        sql.AppendLine("select dsCritica, NmCliente ")
        sql.AppendLine("from #tbl_critica_4 ")
        sql.AppendLine("union  ")
        sql.AppendLine("select dsCritica, NmCliente ")
        sql.AppendLine("from #tbl_critica_5 ")
        sql.AppendLine(vbCrLf)
        ' The # tables belong to the database session. If the batch stops before these drops, the
        ' tables stay until the session ends, and a later SELECT INTO with the same name on that
        ' session raises an error.
        sql.AppendLine("drop table #tbl_critica_1 ")
        sql.AppendLine("drop table #tbl_critica_4 ")
        sql.AppendLine("drop table #tbl_critica_5 ")
        sql.AppendLine(vbCrLf)
        sql.AppendLine("drop table #tbm_resumo ")
        sql.AppendLine(vbCrLf)
        sql.AppendLine("select distinct * from @ListaCriticas ")

        Return sql.ToString

    End Function

    Friend Shared Function _obterSQLInsertComprovantesGeradosDeVendas() As String

        Dim sql As StringBuilder = New StringBuilder

        ' The insert names its eighteen target columns in the same order as the SELECT list, where
        ' IdComprovanteVenda is filled with a computed value.
        sql.AppendLine("INSERT INTO ComprovanteDeVendaEDI(                                                                                                                               ")
        sql.AppendLine("       IdAdministradoraCartao,NoEstabelecimento,IdArquivoEDI,IdResumoDeVenda,IdComprovanteVenda, ")
        sql.AppendLine("	   DtComprovanteVenda,DsNumeroCartao,IdMotivoRejeicao,DsComprovanteVenda,DsAutorizacao,IdTipoCaptura, ")
        sql.AppendLine("	   VlComprovanteVenda,VlGorjeta,VlDesconto,VlLiquido,DsTerminal,VlComissao,IcGeradoDaVenda) ")
        ' The first four values come from the type 2 summary, so each copy belongs to that
        ' summary, not to the sale summary it is copied from.
        sql.AppendLine("SELECT ResumoRecebimento.IdAdministradoraCartao, ")
        sql.AppendLine("       ResumoRecebimento.NoEstabelecimento, ")
        sql.AppendLine("	   ResumoRecebimento.IdArquivoEDI, ")
        sql.AppendLine("	   ResumoRecebimento.IdResumoDeVenda, ")
        ' New ids continue from the highest IdComprovanteVenda. With a maximum of 7000 and three
        ' rows to insert, they get 7001, 7002 and 7003. ROW_NUMBER orders only by summary id, so
        ' copies within one summary are numbered in no fixed order.
        sql.AppendLine("	   (SELECT Max(IdComprovanteVenda) FROM ComprovanteDeVendaEDI) + ROW_NUMBER() OVER(ORDER BY ResumoRecebimento.IdResumoDeVenda ASC) As IdComprovanteVenda,   ")
        sql.AppendLine("	   ResumoRecebimento.DtResumoVenda As DtComprovanteVenda, ")
        sql.AppendLine("	   ComprovanteDeVendaEDI.DsNumeroCartao, ")
        sql.AppendLine("	   ComprovanteDeVendaEDI.IdMotivoRejeicao, ")
        sql.AppendLine("	   ComprovanteDeVendaEDI.DsComprovanteVenda, ")
        sql.AppendLine("	   ComprovanteDeVendaEDI.DsAutorizacao, ")
        sql.AppendLine("	   ComprovanteDeVendaEDI.IdTipoCaptura, ")
        sql.AppendLine("	   ComprovanteDeVendaEDI.VlComprovanteVenda, ")
        sql.AppendLine("	   ComprovanteDeVendaEDI.VlGorjeta, ")
        sql.AppendLine("	   ComprovanteDeVendaEDI.VlDesconto, ")
        sql.AppendLine("	   ComprovanteDeVendaEDI.VlLiquido, ")
        sql.AppendLine("	   ComprovanteDeVendaEDI.DsTerminal, ")
        sql.AppendLine("	   ComprovanteDeVendaEDI.VlComissao, ")
        sql.AppendLine("	   1 As IcGeradoDaVenda ")
        sql.AppendLine("FROM   ResumoDeVendaEDI As ResumoRecebimento ")
        ' Matching uses equality on every listed column, so a NULL in any of them, such as
        ' IdBandeira, prevents a match and that summary gets no copies. If several sale summaries
        ' match, the receipts of each are copied.
        sql.AppendLine("       INNER JOIN ResumoDeVendaEDI As ResumoDaVenda ON ResumoDaVenda.IdAdministradoraCartao = ResumoRecebimento.IdAdministradoraCartao ")
        sql.AppendLine("	              And ResumoDaVenda.NoEstabelecimento = ResumoRecebimento.NoEstabelecimento ")
        sql.AppendLine("				  And ResumoDaVenda.NoResumoDeVenda = ResumoRecebimento.NoResumoDeVenda ")
        sql.AppendLine("				  And ResumoDaVenda.NoBanco = ResumoRecebimento.NoBanco ")
        sql.AppendLine("				  And ResumoDaVenda.NoAgencia = ResumoRecebimento.NoAgencia ")
        sql.AppendLine("				  And ResumoDaVenda.NoConta = ResumoRecebimento.NoConta ")
        sql.AppendLine("				  And ResumoDaVenda.QtComprovanteVendaAceito = ResumoRecebimento.QtComprovanteVendaAceito ")
        sql.AppendLine("				  And ResumoDaVenda.QtComprovanteVendaRejeitado = ResumoRecebimento.QtComprovanteVendaRejeitado ")
        sql.AppendLine("				  And ResumoDaVenda.VlBruto = ResumoRecebimento.VlBruto ")
        sql.AppendLine("				  And ResumoDaVenda.VlLiquido = ResumoRecebimento.VlLiquido ")
        sql.AppendLine("				  And ResumoDaVenda.IdBandeira = ResumoRecebimento.IdBandeira ")
        sql.AppendLine("				  And ResumoDaVenda.NoParcela = ResumoRecebimento.NoParcela ")
        sql.AppendLine("				  And ResumoDaVenda.QtParcela = ResumoRecebimento.QtParcela ")
        sql.AppendLine("				  And ResumoDaVenda.NoTipoResumoVenda = 1 ")
        sql.AppendLine("	   INNER JOIN ComprovanteDeVendaEDI ON ComprovanteDeVendaEDI.IdAdministradoraCartao = ResumoDaVenda.IdAdministradoraCartao ")
        sql.AppendLine("	              And ComprovanteDeVendaEDI.NoEstabelecimento = ResumoDaVenda.NoEstabelecimento ")
        sql.AppendLine("				  And ComprovanteDeVendaEDI.IdArquivoEDI = ResumoDaVenda.IdArquivoEDI ")
        sql.AppendLine("				  And ComprovanteDeVendaEDI.IdResumoDeVenda = ResumoDaVenda.IdResumoDeVenda ")
        sql.AppendLine("WHERE  ResumoRecebimento.IdArquivoEDI = @IdArquivoEDI ")
        sql.AppendLine("       And ResumoRecebimento.NoTipoResumoVenda = 2 ")
        ' NOT EXISTS checks the receipt table as it was before this insert, using all four keys of
        ' the type 2 summary. A summary with even one stored receipt is skipped.
        sql.AppendLine("       And Not Exists(SELECT * ")
        sql.AppendLine("	                  FROM   ComprovanteDeVendaEDI  ")
        sql.AppendLine("		              WHERE  ComprovanteDeVendaEDI.IdAdministradoraCartao = ResumoRecebimento.IdAdministradoraCartao ")
        sql.AppendLine("		                     And ComprovanteDeVendaEDI.NoEstabelecimento = ResumoRecebimento.NoEstabelecimento ")
        sql.AppendLine("			                 And ComprovanteDeVendaEDI.IdArquivoEDI = ResumoRecebimento.IdArquivoEDI ")
        sql.AppendLine("			                 And ComprovanteDeVendaEDI.IdResumoDeVenda = ResumoRecebimento.IdResumoDeVenda) ")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Purges the arquivo_ee tables of files whose dt_emissao is more than 180 days before the
    ''' server's GETDATE(), using six DELETE statements. Each statement finds its rows by joining
    ''' back to arquivo_ee, so a child table must be cleared while the rows that link it to the file
    ''' still exist. After resumo_ee is emptied, receipts, adjustments and instalments under it
    ''' could no longer be reached by these joins.
    ''' </summary>
    Friend Shared Function _excluirRegistrosComMaisDe180DiasSQL() As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("DELETE parcela_comprovante_ee")
        sql.AppendLine("FROM   arquivo_ee")
        sql.AppendLine("       INNER JOIN resumo_ee ON resumo_ee.id_arquivo_ee = arquivo_ee.id_arquivo_ee")
        ' Receipts are reached through their summaries whether or not those have any
        ' parcela_resumo_ee row.
        sql.AppendLine("	   INNER JOIN comprovante_ee ON comprovante_ee.id_resumo_ee = resumo_ee.id_resumo_ee")
        sql.AppendLine("	   INNER JOIN parcela_comprovante_ee ON parcela_comprovante_ee.id_comprovante_ee = comprovante_ee.id_comprovante_ee")
        ' DATEADD keeps GETDATE's time of day, so the cutoff falls at the current hour, not at
        ' midnight. Run at 10:00, the batch removes a file emitted at 09:00 exactly 180 days
        ' earlier but keeps one emitted at 11:00 that day.
        sql.AppendLine("WHERE  arquivo_ee.dt_emissao < DATEADD(DAY,-180,GETDATE())")
        sql.AppendLine("DELETE comprovante_ee")
        sql.AppendLine("FROM   arquivo_ee")
        sql.AppendLine("       INNER JOIN resumo_ee ON resumo_ee.id_arquivo_ee = arquivo_ee.id_arquivo_ee")
        sql.AppendLine("	   INNER JOIN comprovante_ee ON comprovante_ee.id_resumo_ee = resumo_ee.id_resumo_ee")
        sql.AppendLine("WHERE  arquivo_ee.dt_emissao < DATEADD(DAY,-180,GETDATE())")
        sql.AppendLine("DELETE ajuste_ee")
        sql.AppendLine("FROM   arquivo_ee")
        sql.AppendLine("       INNER JOIN resumo_ee ON resumo_ee.id_arquivo_ee = arquivo_ee.id_arquivo_ee")
        sql.AppendLine("	   INNER JOIN ajuste_ee ON ajuste_ee.id_resumo_ee = resumo_ee.id_resumo_ee")
        sql.AppendLine("WHERE  arquivo_ee.dt_emissao < DATEADD(DAY,-180,GETDATE())")
        ' parcela_resumo_ee is deleted after the receipt and receipt-instalment deletes above.
        sql.AppendLine("DELETE parcela_resumo_ee")
        sql.AppendLine("FROM   arquivo_ee")
        sql.AppendLine("       INNER JOIN resumo_ee ON resumo_ee.id_arquivo_ee = arquivo_ee.id_arquivo_ee")
        sql.AppendLine("	   INNER JOIN parcela_resumo_ee ON parcela_resumo_ee.id_resumo_ee = resumo_ee.id_resumo_ee")
        sql.AppendLine("WHERE  arquivo_ee.dt_emissao < DATEADD(DAY,-180,GETDATE())")
        sql.AppendLine("DELETE resumo_ee")
        sql.AppendLine("FROM   arquivo_ee")
        sql.AppendLine("       INNER JOIN resumo_ee ON resumo_ee.id_arquivo_ee = arquivo_ee.id_arquivo_ee")
        sql.AppendLine("WHERE  arquivo_ee.dt_emissao < DATEADD(DAY,-180,GETDATE())")
        ' The file rows go last. No join is needed here, because the date is on arquivo_ee itself.
        sql.AppendLine("DELETE")
        sql.AppendLine("FROM arquivo_ee")
        sql.AppendLine("WHERE  arquivo_ee.dt_emissao < DATEADD(DAY,-180,GETDATE())")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Applies the same 180-day purge to the ArquivoEDI tables. Every level joins on administrator,
    ''' establishment and file id, and children are deleted before parents for the same reason as in
    ''' the arquivo_ee purge. The batch then removes LogErros rows older than 10 days by HrLogErro
    ''' and ExtratoTEF rows older than 180 days by DtTransacao; these two deletes do not depend on
    ''' the files.
    ''' </summary>
    Friend Shared Function _excluirRegistrosExtratosControladorSQL() As String

        Dim sql As StringBuilder = New StringBuilder

        ' Receipt instalments are matched on all five keys of their receipt. The full chain of
        ' file, summary and receipt must still exist when this runs, which is why it is the first
        ' statement.
        sql.AppendLine("DELETE   ParcelaComprovanteDeVendaEDI")
        sql.AppendLine("FROM     ArquivoEDI")
        sql.AppendLine("         INNER JOIN ResumoDeVendaEDI ON ResumoDeVendaEDI.IdAdministradoraCartao = ArquivoEDI.IdAdministradoraCartao")
        sql.AppendLine("		            And ResumoDeVendaEDI.NoEstabelecimento = ArquivoEDI.NoEstabelecimento")
        sql.AppendLine("		            And ResumoDeVendaEDI.IdArquivoEDI = ArquivoEDI.IdArquivoEDI")
        sql.AppendLine("		 INNER JOIN ComprovanteDeVendaEDI ON ComprovanteDeVendaEDI.IdAdministradoraCartao = ResumoDeVendaEDI.IdAdministradoraCartao")
        sql.AppendLine("		            And ComprovanteDeVendaEDI.NoEstabelecimento = ResumoDeVendaEDI.NoEstabelecimento")
        sql.AppendLine("					And ComprovanteDeVendaEDI.IdArquivoEDI = ResumoDeVendaEDI.IdArquivoEDI")
        sql.AppendLine("					And ComprovanteDeVendaEDI.IdResumoDeVenda = ResumoDeVendaEDI.IdResumoDeVenda")
        sql.AppendLine("		 INNER JOIN ParcelaComprovanteDeVendaEDI ON ParcelaComprovanteDeVendaEDI.IdAdministradoraCartao = ComprovanteDeVendaEDI.IdAdministradoraCartao")
        sql.AppendLine("		            And ParcelaComprovanteDeVendaEDI.NoEstabelecimento = ComprovanteDeVendaEDI.NoEstabelecimento")
        sql.AppendLine("					And ParcelaComprovanteDeVendaEDI.IdArquivoEDI = ComprovanteDeVendaEDI.IdArquivoEDI")
        sql.AppendLine("					And ParcelaComprovanteDeVendaEDI.IdResumoDeVenda = ComprovanteDeVendaEDI.IdResumoDeVenda")
        sql.AppendLine("					And ParcelaComprovanteDeVendaEDI.IdComprovanteVenda = ComprovanteDeVendaEDI.IdComprovanteVenda")
        sql.AppendLine("WHERE    ArquivoEDI.DtEmissao < Dateadd(day,-180,GetDate())")
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("DELETE   ComprovanteDeVendaEDI")
        sql.AppendLine("FROM     ArquivoEDI")
        sql.AppendLine("         INNER JOIN ResumoDeVendaEDI ON ResumoDeVendaEDI.IdAdministradoraCartao = ArquivoEDI.IdAdministradoraCartao")
        sql.AppendLine("		            And ResumoDeVendaEDI.NoEstabelecimento = ArquivoEDI.NoEstabelecimento")
        sql.AppendLine("		            And ResumoDeVendaEDI.IdArquivoEDI = ArquivoEDI.IdArquivoEDI")
        sql.AppendLine("		 INNER JOIN ComprovanteDeVendaEDI ON ComprovanteDeVendaEDI.IdAdministradoraCartao = ResumoDeVendaEDI.IdAdministradoraCartao")
        sql.AppendLine("		            And ComprovanteDeVendaEDI.NoEstabelecimento = ResumoDeVendaEDI.NoEstabelecimento")
        sql.AppendLine("					And ComprovanteDeVendaEDI.IdArquivoEDI = ResumoDeVendaEDI.IdArquivoEDI")
        sql.AppendLine("					And ComprovanteDeVendaEDI.IdResumoDeVenda = ResumoDeVendaEDI.IdResumoDeVenda")
        sql.AppendLine("WHERE    ArquivoEDI.DtEmissao < Dateadd(day,-180,GetDate())")
        sql.AppendLine("")
        sql.AppendLine("")
        ' Adjustments are matched to summaries on the four summary keys, so they are deleted while
        ' the ResumoDeVendaEDI rows are still present.
        sql.AppendLine("DELETE   AjusteEDI")
        sql.AppendLine("FROM     ArquivoEDI")
        sql.AppendLine("         INNER JOIN ResumoDeVendaEDI ON ResumoDeVendaEDI.IdAdministradoraCartao = ArquivoEDI.IdAdministradoraCartao")
        sql.AppendLine("		            And ResumoDeVendaEDI.NoEstabelecimento = ArquivoEDI.NoEstabelecimento")
        sql.AppendLine("		            And ResumoDeVendaEDI.IdArquivoEDI = ArquivoEDI.IdArquivoEDI")
        sql.AppendLine("		 INNER JOIN AjusteEDI ON AjusteEDI.IdAdministradoraCartao = ResumoDeVendaEDI.IdAdministradoraCartao")
        sql.AppendLine("		            And AjusteEDI.NoEstabelecimento = ResumoDeVendaEDI.NoEstabelecimento")
        sql.AppendLine("					And AjusteEDI.IdArquivoEDI = ResumoDeVendaEDI.IdArquivoEDI")
        sql.AppendLine("					And AjusteEDI.IdResumoDeVenda = ResumoDeVendaEDI.IdResumoDeVenda")
        sql.AppendLine("WHERE    ArquivoEDI.DtEmissao < Dateadd(day,-180,GetDate())")
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("DELETE   ResumoDeVendaEDI")
        sql.AppendLine("FROM     ArquivoEDI")
        sql.AppendLine("         INNER JOIN ResumoDeVendaEDI ON ResumoDeVendaEDI.IdAdministradoraCartao = ArquivoEDI.IdAdministradoraCartao")
        sql.AppendLine("		            And ResumoDeVendaEDI.NoEstabelecimento = ArquivoEDI.NoEstabelecimento")
        sql.AppendLine("		            And ResumoDeVendaEDI.IdArquivoEDI = ArquivoEDI.IdArquivoEDI")
        sql.AppendLine("WHERE    ArquivoEDI.DtEmissao < Dateadd(day,-180,GetDate())")
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("DELETE   ArquivoEDI")
        sql.AppendLine("FROM     ArquivoEDI")
        sql.AppendLine("WHERE    ArquivoEDI.DtEmissao < Dateadd(day,-180,GetDate())")
        sql.AppendLine("")
        sql.AppendLine("")
        ' LogErros uses a shorter window than the EDI tables, 10 days instead of 180, measured
        ' from the server clock like the other cutoffs.
        sql.AppendLine("DELETE LogErros")
        sql.AppendLine("FROM   LogErros")
        sql.AppendLine("WHERE  LogErros.HrLogErro < DateAdd(day,-10,GetDate())")
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("DELETE   ExtratoTEF")
        sql.AppendLine("FROM     ExtratoTEF")
        sql.AppendLine("WHERE    ExtratoTEF.DtTransacao < Dateadd(day,-180,GetDate())")
        sql.AppendLine("")

        Return sql.ToString

    End Function
#End Region

End Class
