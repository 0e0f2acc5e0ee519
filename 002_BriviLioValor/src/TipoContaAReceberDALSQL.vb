' Builds the SQL text for reading and writing the TipoContaAReceber table and returns it as a
' string. Nothing here opens a connection or binds parameters; the caller runs the text and
' supplies every @ parameter it names. The read statements share one column list. The full read
' and _obterNoCheckSumSQLSelect share the same LEFT JOIN with GrupoContaAReceber, so the
' No_CheckSum loaded with a row can be matched against a fresh one. Insert, update and delete work
' on one row keyed by @Cd_TipoContaAReceber. The PAF methods store and recheck a per-row value in
' No_CheckSumPAF and a row count in CheckSumTabela.
Imports System.Text

''' <summary>
''' Holds no fields, and every member is Shared. Each call creates its own StringBuilder, so calls
''' never share or append to text from an earlier call.
''' </summary>
Friend Class TipoContaAReceberDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim oStringBuilder As New StringBuilder()
        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' The code is a Byte, so valid filter values are 1 to 255. The default of 0 equals
    ''' Nothing, which drops the WHERE and lists every receivable type.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoContaAReceber As Byte = 0) As String

        Dim oStringBuilder As New StringBuilder()
        ' _del is False on entry, so the single filter is always written after WHERE. The And
        ' branch is only for filters added after this one.
        Dim _del As Boolean
        oStringBuilder.AppendLine("SELECT ")
        oStringBuilder.AppendLine("       TipoContaAReceber.Cd_TipoContaAReceber,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Cd_GrupoContaAReceber,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Bloquear,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Cobrar,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigAgencia,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigBanco,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigCmc7,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigConta,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigNumero,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Negativar,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Reapresentar,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Ic_GeraDebitoContaBanco,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Ic_Sincronizado,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_ContaReceber,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_Descricao,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_Mensagem,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_MotivoReapresentar,")
        oStringBuilder.AppendLine("       GrupoContaAReceber.Nm_GrupoContaAReceber,")
        ' With the LEFT JOIN, BINARY_CHECKSUM(*) also covers the comparable columns of
        ' GrupoContaAReceber. Changing the group row, or the type's group, changes this value
        ' even when no column of TipoContaAReceber changed. A type without a group still gets
        ' a checksum, with NULL for the group columns.
        oStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oStringBuilder.AppendLine("FROM   TipoContaAReceber")
        ' LEFT JOIN keeps receivable types whose Cd_GrupoContaAReceber has no matching group.
        ' For those rows Nm_GrupoContaAReceber comes back NULL instead of the row being
        ' dropped.
        oStringBuilder.AppendLine("       LEFT JOIN GrupoContaAReceber On GrupoContaAReceber.Cd_GrupoContaAReceber = TipoContaAReceber.Cd_GrupoContaAReceber")

        If CdTipoContaAReceber <> Nothing Then
            If Not _del Then
                ' AppendLine ends every fragment with a line break, which keeps WHERE and the
                ' condition on the next line apart as separate tokens. With code 5 the text ends
                ' in "WHERE" and then
                ' "TipoContaAReceber.Cd_TipoContaAReceber=@CdTipoContaAReceber". With code 0 no
                ' placeholder appears, so the caller should not expect to bind one.
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            ' The read statements bind @CdTipoContaAReceber, while insert, update and delete
            ' use @Cd_TipoContaAReceber. The caller must use the spelling of the statement it
            ' runs.
            oStringBuilder.AppendLine("TipoContaAReceber.Cd_TipoContaAReceber=@CdTipoContaAReceber")
        End If

        ' The returned text ends with a line break, because the last call was AppendLine.
        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Same text as _consultarSQLSelect for one code. The ByRef code is only read, and 0 still
    ''' returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoContaAReceber As Byte) As String

        Dim oStringBuilder As New StringBuilder()
        Dim _del As Boolean
        ' Repeats the column list of _consultarSQLSelect item for item. A column added to one list
        ' should be added to the other, so both reads return rows of the same shape.
        oStringBuilder.AppendLine("SELECT ")
        oStringBuilder.AppendLine("       TipoContaAReceber.Cd_TipoContaAReceber,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Cd_GrupoContaAReceber,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Bloquear,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Cobrar,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigAgencia,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigBanco,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigCmc7,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigConta,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigNumero,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Negativar,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Reapresentar,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Ic_GeraDebitoContaBanco,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Ic_Sincronizado,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_ContaReceber,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_Descricao,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_Mensagem,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_MotivoReapresentar,")
        oStringBuilder.AppendLine("       GrupoContaAReceber.Nm_GrupoContaAReceber,")
        ' BINARY_CHECKSUM(*) takes its columns from the FROM clause, not from this SELECT list.
        ' Adding a column to the list leaves the value unchanged, but adding or removing a join
        ' changes it.
        oStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oStringBuilder.AppendLine("FROM   TipoContaAReceber")
        oStringBuilder.AppendLine("       LEFT JOIN GrupoContaAReceber On GrupoContaAReceber.Cd_GrupoContaAReceber = TipoContaAReceber.Cd_GrupoContaAReceber")

        ' A nonzero code yields at most the rows whose key equals it. A code with no row returns
        ' an empty result rather than an error.
        If CdTipoContaAReceber <> Nothing Then
            If Not _del Then
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            oStringBuilder.AppendLine("TipoContaAReceber.Cd_TipoContaAReceber=@CdTipoContaAReceber")
        End If

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Existence check without the join and without No_CheckSum. A type is found even if its
    ''' group is missing. A code of 0 drops the filter, so any non-empty table counts as a
    ''' match.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoContaAReceber As Byte) As String

        Dim oStringBuilder As New StringBuilder()
        Dim _del As Boolean
        oStringBuilder.AppendLine("SELECT ")
        oStringBuilder.AppendLine("       TipoContaAReceber.Cd_TipoContaAReceber,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Cd_GrupoContaAReceber,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Bloquear,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Cobrar,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigAgencia,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigBanco,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigCmc7,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigConta,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_DigNumero,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Negativar,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Fl_Reapresentar,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Ic_GeraDebitoContaBanco,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Ic_Sincronizado,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_ContaReceber,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_Descricao,")
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_Mensagem,")
        ' The last column has no trailing comma because FROM follows directly. Unlike the two
        ' reads above, no group name or checksum comes after it.
        oStringBuilder.AppendLine("       TipoContaAReceber.Nm_MotivoReapresentar")
        oStringBuilder.AppendLine("FROM   TipoContaAReceber")

        ' With code 5 and no such type, the query returns no rows, which is the "does not exist"
        ' answer. The group table is never consulted.
        If CdTipoContaAReceber <> Nothing Then
            If Not _del Then
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            oStringBuilder.AppendLine("TipoContaAReceber.Cd_TipoContaAReceber=@CdTipoContaAReceber")
        End If

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Keeps the LEFT JOIN of _obterSQLSelect, so this checksum spans the same tables and
    ''' columns as the loaded No_CheckSum. Removing the join from only one of the two makes the
    ''' values differ for an unchanged row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoContaAReceber As Byte) As String

        Dim oStringBuilder As New StringBuilder()
        Dim _del As Boolean
        oStringBuilder.AppendLine("SELECT ")
        ' One value comes back per matching row. With code 0 the filter is dropped, so the result
        ' holds one checksum for each type, not a single total.
        oStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oStringBuilder.AppendLine("FROM   TipoContaAReceber")
        oStringBuilder.AppendLine("       LEFT JOIN GrupoContaAReceber On GrupoContaAReceber.Cd_GrupoContaAReceber = TipoContaAReceber.Cd_GrupoContaAReceber")

        If CdTipoContaAReceber <> Nothing Then
            If Not _del Then
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            oStringBuilder.AppendLine("TipoContaAReceber.Cd_TipoContaAReceber=@CdTipoContaAReceber")
        End If

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' The caller supplies the key. Each of the 17 columns pairs with the parameter at the same
    ''' position in VALUES, so a column added to one list must go at the same position in the
    ''' other.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        ' New StringBuilder without parentheses calls the same parameterless constructor as the
        ' other methods.
        Dim oStringBuilder As New StringBuilder

        oStringBuilder.AppendLine("INSERT INTO TipoContaAReceber")
        oStringBuilder.AppendLine("           (Cd_TipoContaAReceber")
        oStringBuilder.AppendLine("           ,Cd_GrupoContaAReceber")
        oStringBuilder.AppendLine("           ,Fl_Bloquear")
        oStringBuilder.AppendLine("           ,Fl_Cobrar")
        oStringBuilder.AppendLine("           ,Fl_DigAgencia")
        oStringBuilder.AppendLine("           ,Fl_DigBanco")
        oStringBuilder.AppendLine("           ,Fl_DigCmc7")
        oStringBuilder.AppendLine("           ,Fl_DigConta")
        oStringBuilder.AppendLine("           ,Fl_DigNumero")
        oStringBuilder.AppendLine("           ,Fl_Negativar")
        oStringBuilder.AppendLine("           ,Fl_Reapresentar")
        oStringBuilder.AppendLine("           ,Ic_GeraDebitoContaBanco")
        oStringBuilder.AppendLine("           ,Ic_Sincronizado")
        oStringBuilder.AppendLine("           ,Nm_ContaReceber")
        oStringBuilder.AppendLine("           ,Nm_Descricao")
        oStringBuilder.AppendLine("           ,Nm_Mensagem")
        oStringBuilder.AppendLine("           ,Nm_MotivoReapresentar)")
        oStringBuilder.AppendLine("VALUES")
        ' Each parameter name is its column name with @ in front, so every one of the 17 must be
        ' bound, including the key.
        oStringBuilder.AppendLine("           (@Cd_TipoContaAReceber")
        oStringBuilder.AppendLine("           ,@Cd_GrupoContaAReceber")
        oStringBuilder.AppendLine("           ,@Fl_Bloquear")
        oStringBuilder.AppendLine("           ,@Fl_Cobrar")
        oStringBuilder.AppendLine("           ,@Fl_DigAgencia")
        oStringBuilder.AppendLine("           ,@Fl_DigBanco")
        oStringBuilder.AppendLine("           ,@Fl_DigCmc7")
        oStringBuilder.AppendLine("           ,@Fl_DigConta")
        oStringBuilder.AppendLine("           ,@Fl_DigNumero")
        oStringBuilder.AppendLine("           ,@Fl_Negativar")
        oStringBuilder.AppendLine("           ,@Fl_Reapresentar")
        oStringBuilder.AppendLine("           ,@Ic_GeraDebitoContaBanco")
        oStringBuilder.AppendLine("           ,@Ic_Sincronizado")
        oStringBuilder.AppendLine("           ,@Nm_ContaReceber")
        oStringBuilder.AppendLine("           ,@Nm_Descricao")
        oStringBuilder.AppendLine("           ,@Nm_Mensagem")
        oStringBuilder.AppendLine("           ,@Nm_MotivoReapresentar)")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Every column except the key is rewritten, so the caller must bind all 16 SET parameters,
    ''' not only the changed ones. A code that matches no row updates zero rows without an
    ''' error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim oStringBuilder As New StringBuilder()

        ' The key appears only in WHERE, so an update can never change a type's code. Moving a
        ' type to a new code takes a delete followed by an insert.
        oStringBuilder.AppendLine("Update TipoContaAReceber")
        oStringBuilder.AppendLine("SET    Cd_GrupoContaAReceber = @Cd_GrupoContaAReceber")
        oStringBuilder.AppendLine("      ,Fl_Bloquear = @Fl_Bloquear")
        oStringBuilder.AppendLine("      ,Fl_Cobrar = @Fl_Cobrar")
        oStringBuilder.AppendLine("      ,Fl_DigAgencia = @Fl_DigAgencia")
        oStringBuilder.AppendLine("      ,Fl_DigBanco = @Fl_DigBanco")
        oStringBuilder.AppendLine("      ,Fl_DigCmc7 = @Fl_DigCmc7")
        oStringBuilder.AppendLine("      ,Fl_DigConta = @Fl_DigConta")
        oStringBuilder.AppendLine("      ,Fl_DigNumero = @Fl_DigNumero")
        oStringBuilder.AppendLine("      ,Fl_Negativar = @Fl_Negativar")
        oStringBuilder.AppendLine("      ,Fl_Reapresentar = @Fl_Reapresentar")
        oStringBuilder.AppendLine("      ,Ic_GeraDebitoContaBanco = @Ic_GeraDebitoContaBanco")
        oStringBuilder.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        oStringBuilder.AppendLine("      ,Nm_ContaReceber = @Nm_ContaReceber")
        oStringBuilder.AppendLine("      ,Nm_Descricao = @Nm_Descricao")
        oStringBuilder.AppendLine("      ,Nm_Mensagem = @Nm_Mensagem")
        oStringBuilder.AppendLine("      ,Nm_MotivoReapresentar = @Nm_MotivoReapresentar")
        ' With the key column unique, at most one row changes. The group code in SET is written as
        ' given, so the row's BINARY_CHECKSUM over the join will differ afterward if the group
        ' changes.
        oStringBuilder.AppendLine("WHERE  Cd_TipoContaAReceber = @Cd_TipoContaAReceber")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' A code with no matching row deletes nothing and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim oStringBuilder As New StringBuilder()

        ' Removes only the TipoContaAReceber row. The GrupoContaAReceber row it points to stays in
        ' place.
        oStringBuilder.AppendLine("DELETE ")
        oStringBuilder.AppendLine("FROM   TipoContaAReceber")
        oStringBuilder.AppendLine("WHERE  Cd_TipoContaAReceber = @Cd_TipoContaAReceber")

        Return oStringBuilder.ToString()
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("Update TipoContaAReceber")
        oStringBuilder.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_GrupoContaAReceber")
        oStringBuilder.AppendLine("      ,Fl_Bloquear")
        oStringBuilder.AppendLine("      ,Fl_Cobrar")
        oStringBuilder.AppendLine("      ,Fl_DigAgencia")
        oStringBuilder.AppendLine("      ,Fl_DigBanco")
        oStringBuilder.AppendLine("      ,Fl_DigCmc7")
        oStringBuilder.AppendLine("      ,Fl_DigConta")
        oStringBuilder.AppendLine("      ,Fl_DigNumero")
        oStringBuilder.AppendLine("      ,Fl_Negativar")
        oStringBuilder.AppendLine("      ,Fl_Reapresentar")
        oStringBuilder.AppendLine("      ,Ic_GeraDebitoContaBanco")
        oStringBuilder.AppendLine("      ,Ic_Sincronizado")
        oStringBuilder.AppendLine("      ,Nm_ContaReceber")
        oStringBuilder.AppendLine("      ,Nm_Descricao")
        oStringBuilder.AppendLine("      ,Nm_Mensagem")
        oStringBuilder.AppendLine("      ,Nm_MotivoReapresentar")
        oStringBuilder.AppendLine("WHERE  Cd_TipoContaAReceber = @Cd_TipoContaAReceber")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Records the current row count of TipoContaAReceber in the CheckSumTabela row named
    ''' 'TipoContaAReceber'. Only the count is kept, so editing a field of an existing type leaves
    ''' this value unchanged. If that named row does not exist, the statement updates nothing and
    ''' raises no error.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("UPDATE CheckSumTabela")
        ' Example: a table with 12 types stores 12. The statement must run again after each insert
        ' or delete for the validation below to come back 0.
        oStringBuilder.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoContaAReceber)")
        oStringBuilder.AppendLine("WHERE  Nm_Tabela = 'TipoContaAReceber'")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored one as Qt_DiferencaCheckSum. For example, with
    ''' 12 stored: 12 rows give 0, one unrecorded insert gives 1, and two unrecorded deletes give
    ''' -2.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        ' If CheckSumTabela has no row for 'TipoContaAReceber', the subquery is NULL and so is the
        ' difference, not 0. If the name appears in more than one row, the subquery returns
        ' several values and SQL Server raises an error.
        oStringBuilder.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        oStringBuilder.AppendLine("                             FROM   CheckSumTabela")
        oStringBuilder.AppendLine("                            WHERE  Nm_Tabela = 'TipoContaAReceber') As Qt_DiferencaCheckSum")
        oStringBuilder.AppendLine("FROM   TipoContaAReceber")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Subtracts a freshly computed value from the stored No_ChecksumPAF for one row. The result is
    ''' 0 when the listed columns have not changed since the last per-row update, and nonzero
    ''' otherwise, apart from checksum collisions. A code with no row returns no result row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        ' The column list and its order repeat the per-row update exactly. The two values are only
        ' compared by subtraction, so any column added there must be added here in the same
        ' position.
        oStringBuilder.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_GrupoContaAReceber")
        oStringBuilder.AppendLine("      ,Fl_Bloquear")
        oStringBuilder.AppendLine("      ,Fl_Cobrar")
        oStringBuilder.AppendLine("      ,Fl_DigAgencia")
        oStringBuilder.AppendLine("      ,Fl_DigBanco")
        oStringBuilder.AppendLine("      ,Fl_DigCmc7")
        oStringBuilder.AppendLine("      ,Fl_DigConta")
        oStringBuilder.AppendLine("      ,Fl_DigNumero")
        oStringBuilder.AppendLine("      ,Fl_Negativar")
        oStringBuilder.AppendLine("      ,Fl_Reapresentar")
        oStringBuilder.AppendLine("      ,Ic_GeraDebitoContaBanco")
        oStringBuilder.AppendLine("      ,Ic_Sincronizado")
        oStringBuilder.AppendLine("      ,Nm_ContaReceber")
        oStringBuilder.AppendLine("      ,Nm_Descricao")
        oStringBuilder.AppendLine("      ,Nm_Mensagem")
        oStringBuilder.AppendLine("      ,Nm_MotivoReapresentar")
        oStringBuilder.AppendLine("WHERE  Cd_TipoContaAReceber = @Cd_TipoContaAReceber")

        Return oStringBuilder.ToString()
    End Function
End Class
