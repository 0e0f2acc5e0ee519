' Builds the SQL text for the EstoqueLMC table; callers run it through SqlClient commands after
' adding the named parameters, and no method here opens a connection. The select builders share
' one pattern: any key argument left at its default (0, or DateTime.MinValue for the date) is
' dropped from the WHERE clause, so filters combine freely. Insert, update and delete address one
' row by the four key columns Cd_PessoaUsuaria, Cd_Produto, Dt_Lmc and No_Tanque. The PAF region
' keeps a per-row checksum column and a table row count in CheckSumTabela, and rebuilds one day's
' stock rows from the six tank slots of the Lmc table.
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' Holds no fields; each shared function builds a new string in its own StringBuilder, so calls
''' share nothing and can be made in any order.
''' </summary>
Friend Class EstoqueLMCDALSQL

#Region " SQL "
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _consultarSQL As New StringBuilder

        Return _consultarSQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdProduto As Int32 = Nothing, Optional ByVal DtLmc As DateTime = Nothing, Optional ByVal NoTanque As Byte = Nothing) As String
        Dim _consultarSQL As New StringBuilder

        _consultarSQL.AppendLine("SELECT ")
        _consultarSQL.AppendLine("       EstoqueLMC.Cd_PessoaUsuaria,")
        _consultarSQL.AppendLine("       EstoqueLMC.Cd_Produto,")
        _consultarSQL.AppendLine("       EstoqueLMC.Cd_SisTubulacao,")
        _consultarSQL.AppendLine("       EstoqueLMC.Ds_Tanque,")
        _consultarSQL.AppendLine("       EstoqueLMC.Dt_Lmc,")
        _consultarSQL.AppendLine("       EstoqueLMC.Ic_Sincronizado,")
        _consultarSQL.AppendLine("       EstoqueLMC.No_Tanque,")
        _consultarSQL.AppendLine("       EstoqueLMC.Qt_Estoque,")
        _consultarSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _consultarSQL.AppendLine("FROM   EstoqueLMC")

        ' Starts False, so the first filter that applies writes WHERE and each later one writes
        ' And; with no filters the query returns the whole table.
        Dim Filtrou As Boolean

        ' For an Int32, Nothing is 0, so a user code of 0 means no filter on this column.
        If CdPessoaUsuaria <> Nothing Then
            If Not Filtrou Then
                _consultarSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _consultarSQL.AppendLine("         And ")
            End If
            _consultarSQL.AppendLine("EstoqueLMC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> Nothing Then
            If Not Filtrou Then
                _consultarSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _consultarSQL.AppendLine("         And ")
            End If
            _consultarSQL.AppendLine("EstoqueLMC.Cd_Produto=@CdProduto")
        End If
        ' For a DateTime, Nothing is DateTime.MinValue, so only that value skips the date filter;
        ' any other value, time of day included, is matched exactly against Dt_Lmc.
        If DtLmc <> Nothing Then
            If Not Filtrou Then
                _consultarSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _consultarSQL.AppendLine("         And ")
            End If
            _consultarSQL.AppendLine("EstoqueLMC.Dt_Lmc=@DtLmc")
        End If
        ' For a Byte, Nothing is 0, so tank number 0 can never be filtered on; it always means no
        ' filter.
        If NoTanque <> Nothing Then
            If Not Filtrou Then
                _consultarSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _consultarSQL.AppendLine("         And ")
            End If
            _consultarSQL.AppendLine("EstoqueLMC.No_Tanque=@NoTanque")
        End If

        ' Example: CdProduto = 5 and NoTanque = 2 with the others at default gives "WHERE
        ' EstoqueLMC.Cd_Produto=@CdProduto And EstoqueLMC.No_Tanque=@NoTanque".
        Return _consultarSQL.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all four arguments must be passed. They
    ''' are ByRef, yet only read, so the caller's variables are left unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef DtLmc As DateTime, ByRef NoTanque As Byte) As String
        Dim _obterSQL As New StringBuilder

        _obterSQL.AppendLine("SELECT ")
        _obterSQL.AppendLine("       EstoqueLMC.Cd_PessoaUsuaria,")
        _obterSQL.AppendLine("       EstoqueLMC.Cd_Produto,")
        _obterSQL.AppendLine("       EstoqueLMC.Cd_SisTubulacao,")
        _obterSQL.AppendLine("       EstoqueLMC.Ds_Tanque,")
        _obterSQL.AppendLine("       EstoqueLMC.Dt_Lmc,")
        _obterSQL.AppendLine("       EstoqueLMC.Ic_Sincronizado,")
        _obterSQL.AppendLine("       EstoqueLMC.No_Tanque,")
        _obterSQL.AppendLine("       EstoqueLMC.Qt_Estoque,")
        _obterSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _obterSQL.AppendLine("FROM   EstoqueLMC")

        ' Same WHERE/And switch as in _consultarSQLSelect; a default argument still drops its
        ' filter here.
        Dim Filtrou As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not Filtrou Then
                _obterSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _obterSQL.AppendLine("         And ")
            End If
            _obterSQL.AppendLine("EstoqueLMC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> Nothing Then
            If Not Filtrou Then
                _obterSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _obterSQL.AppendLine("         And ")
            End If
            _obterSQL.AppendLine("EstoqueLMC.Cd_Produto=@CdProduto")
        End If
        If DtLmc <> Nothing Then
            If Not Filtrou Then
                _obterSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _obterSQL.AppendLine("         And ")
            End If
            _obterSQL.AppendLine("EstoqueLMC.Dt_Lmc=@DtLmc")
        End If
        If NoTanque <> Nothing Then
            If Not Filtrou Then
                _obterSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _obterSQL.AppendLine("         And ")
            End If
            _obterSQL.AppendLine("EstoqueLMC.No_Tanque=@NoTanque")
        End If

        Return _obterSQL.ToString
    End Function

    ''' <summary>
    ''' Same filtering as the other selects, but without the BINARY_CHECKSUM column, so the result
    ''' holds only table columns.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef DtLmc As DateTime, ByRef NoTanque As Byte) As String
        Dim _ExisteSQL As New StringBuilder

        _ExisteSQL.AppendLine("SELECT ")
        _ExisteSQL.AppendLine("       EstoqueLMC.Cd_PessoaUsuaria,")
        _ExisteSQL.AppendLine("       EstoqueLMC.Cd_Produto,")
        _ExisteSQL.AppendLine("       EstoqueLMC.Cd_SisTubulacao,")
        _ExisteSQL.AppendLine("       EstoqueLMC.Ds_Tanque,")
        _ExisteSQL.AppendLine("       EstoqueLMC.Dt_Lmc,")
        _ExisteSQL.AppendLine("       EstoqueLMC.Ic_Sincronizado,")
        _ExisteSQL.AppendLine("       EstoqueLMC.No_Tanque,")
        _ExisteSQL.AppendLine("       EstoqueLMC.Qt_Estoque")
        _ExisteSQL.AppendLine("FROM   EstoqueLMC")

        Dim Filtrou As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not Filtrou Then
                _ExisteSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _ExisteSQL.AppendLine("         And ")
            End If
            _ExisteSQL.AppendLine("EstoqueLMC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> Nothing Then
            If Not Filtrou Then
                _ExisteSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _ExisteSQL.AppendLine("         And ")
            End If
            _ExisteSQL.AppendLine("EstoqueLMC.Cd_Produto=@CdProduto")
        End If
        If DtLmc <> Nothing Then
            If Not Filtrou Then
                _ExisteSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _ExisteSQL.AppendLine("         And ")
            End If
            _ExisteSQL.AppendLine("EstoqueLMC.Dt_Lmc=@DtLmc")
        End If
        If NoTanque <> Nothing Then
            If Not Filtrou Then
                _ExisteSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _ExisteSQL.AppendLine("         And ")
            End If
            _ExisteSQL.AppendLine("EstoqueLMC.No_Tanque=@NoTanque")
        End If

        Return _ExisteSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the BINARY_CHECKSUM(*) of the matching rows, so a caller can compare it with
    ''' the No_CheckSum read earlier without fetching the whole row again.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef DtLmc As DateTime, ByRef NoTanque As Byte) As String
        Dim _obterSQL As New StringBuilder

        _obterSQL.AppendLine("SELECT ")
        _obterSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _obterSQL.AppendLine("FROM   EstoqueLMC")

        Dim Filtrou As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not Filtrou Then
                _obterSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _obterSQL.AppendLine("         And ")
            End If
            _obterSQL.AppendLine("EstoqueLMC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> Nothing Then
            If Not Filtrou Then
                _obterSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _obterSQL.AppendLine("         And ")
            End If
            _obterSQL.AppendLine("EstoqueLMC.Cd_Produto=@CdProduto")
        End If
        If DtLmc <> Nothing Then
            If Not Filtrou Then
                _obterSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _obterSQL.AppendLine("         And ")
            End If
            _obterSQL.AppendLine("EstoqueLMC.Dt_Lmc=@DtLmc")
        End If
        If NoTanque <> Nothing Then
            If Not Filtrou Then
                _obterSQL.AppendLine("WHERE    ")
                Filtrou = True
            Else
                _obterSQL.AppendLine("         And ")
            End If
            _obterSQL.AppendLine("EstoqueLMC.No_Tanque=@NoTanque")
        End If

        Return _obterSQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim _consultarSQL As New StringBuilder

        _consultarSQL.AppendLine("INSERT INTO EstoqueLMC")
        _consultarSQL.AppendLine("           (Cd_PessoaUsuaria")
        _consultarSQL.AppendLine("           ,Cd_Produto")
        _consultarSQL.AppendLine("           ,Cd_SisTubulacao")
        _consultarSQL.AppendLine("           ,Ds_Tanque")
        _consultarSQL.AppendLine("           ,Dt_Lmc")
        _consultarSQL.AppendLine("           ,Ic_Sincronizado")
        _consultarSQL.AppendLine("           ,No_Tanque")
        _consultarSQL.AppendLine("           ,Qt_Estoque)")
        _consultarSQL.AppendLine("VALUES")
        _consultarSQL.AppendLine("           (@Cd_PessoaUsuaria")
        _consultarSQL.AppendLine("           ,@Cd_Produto")
        _consultarSQL.AppendLine("           ,@Cd_SisTubulacao")
        _consultarSQL.AppendLine("           ,@Ds_Tanque")
        _consultarSQL.AppendLine("           ,@Dt_Lmc")
        _consultarSQL.AppendLine("           ,@Ic_Sincronizado")
        _consultarSQL.AppendLine("           ,@No_Tanque")
        _consultarSQL.AppendLine("           ,@Qt_Estoque)")

        Return _consultarSQL.ToString
    End Function

    ''' <summary>
    ''' Only the four non-key columns are set; the keys sit in the WHERE clause, so changing a key
    ''' takes a delete and an insert. If no row matches the keys, nothing is changed and no error is
    ''' raised.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _consultarSQL As New StringBuilder

        _consultarSQL.AppendLine("Update EstoqueLMC")
        _consultarSQL.AppendLine("SET    Cd_SisTubulacao = @Cd_SisTubulacao")
        _consultarSQL.AppendLine("      ,Ds_Tanque = @Ds_Tanque")
        _consultarSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _consultarSQL.AppendLine("      ,Qt_Estoque = @Qt_Estoque")
        _consultarSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _consultarSQL.AppendLine("       And Cd_Produto = @Cd_Produto")
        _consultarSQL.AppendLine("       And Dt_Lmc = @Dt_Lmc")
        _consultarSQL.AppendLine("       And No_Tanque = @No_Tanque")

        Return _consultarSQL.ToString
    End Function

    ''' <summary>
    ''' Removes at most the one row whose four keys all match; every key is required here, unlike
    ''' the optional filters of the selects.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _consultarSQL As New StringBuilder

        _consultarSQL.AppendLine("DELETE ")
        _consultarSQL.AppendLine("FROM   EstoqueLMC")
        _consultarSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _consultarSQL.AppendLine("       And Cd_Produto = @Cd_Produto")
        _consultarSQL.AppendLine("       And Dt_Lmc = @Dt_Lmc")
        _consultarSQL.AppendLine("       And No_Tanque = @No_Tanque")

        Return _consultarSQL.ToString
    End Function

#Region " PAF "

    ''' <summary>
    ''' Writes No_CheckSumPAF for the one row picked by the four key columns, with the same
    ''' underscore parameter names as the update and delete statements.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim _updateCheckSumSQL As New StringBuilder

        _updateCheckSumSQL.AppendLine("Update EstoqueLMC")
        _updateCheckSumSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('CHAVE_PAF_PLACEHOLDER'Cd_SisTubulacao")
        _updateCheckSumSQL.AppendLine("      ,Ds_Tanque")
        _updateCheckSumSQL.AppendLine("      ,Ic_Sincronizado")
        _updateCheckSumSQL.AppendLine("      ,Qt_Estoque")
        _updateCheckSumSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _updateCheckSumSQL.AppendLine("       And Cd_Produto = @Cd_Produto")
        _updateCheckSumSQL.AppendLine("       And Dt_Lmc = @Dt_Lmc")
        _updateCheckSumSQL.AppendLine("       And No_Tanque = @No_Tanque")

        Return _updateCheckSumSQL.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count of EstoqueLMC as the table checksum in the CheckSumTabela row
    ''' named 'EstoqueLMC'. It changes nothing if that row does not exist.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim _updateCheckSumSQL As New StringBuilder

        _updateCheckSumSQL.AppendLine("UPDATE CheckSumTabela")
        ' Only the number of rows is recorded, so an edit that leaves the count the same does not
        ' change this value.
        _updateCheckSumSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM EstoqueLMC)")
        _updateCheckSumSQL.AppendLine("WHERE  Nm_Tabela = 'EstoqueLMC'")

        Return _updateCheckSumSQL.ToString
    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored count. Example: 12 rows with 12 stored gives 0,
    ''' and one deletion with no later update gives -1. If CheckSumTabela has no 'EstoqueLMC' row,
    ''' the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim _validarCheckSumSQL As New StringBuilder

        _validarCheckSumSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _validarCheckSumSQL.AppendLine("                             FROM   CheckSumTabela")
        _validarCheckSumSQL.AppendLine("                            WHERE  Nm_Tabela = 'EstoqueLMC') As Qt_DiferencaCheckSum")
        _validarCheckSumSQL.AppendLine("FROM   EstoqueLMC")

        Return _validarCheckSumSQL.ToString
    End Function

    ''' <summary>
    ''' Reads No_ChecksumPAF for the row picked by the four key columns and sets it against a
    ''' checksum of the same non-key columns used by _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _validarCheckSumSQL As New StringBuilder

        _validarCheckSumSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('CHAVE_PAF_PLACEHOLDER'Cd_SisTubulacao")
        _validarCheckSumSQL.AppendLine("      ,Ds_Tanque")
        _validarCheckSumSQL.AppendLine("      ,Ic_Sincronizado")
        _validarCheckSumSQL.AppendLine("      ,Qt_Estoque")
        _validarCheckSumSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _validarCheckSumSQL.AppendLine("       And Cd_Produto = @Cd_Produto")
        _validarCheckSumSQL.AppendLine("       And Dt_Lmc = @Dt_Lmc")
        _validarCheckSumSQL.AppendLine("       And No_Tanque = @No_Tanque")

        Return _validarCheckSumSQL.ToString
    End Function

    Friend Shared Function _incluirEstoqueLmcSQL() As String
        Dim _sql As New StringBuilder

        ' Deleting the day's rows first lets the batch be run again for the same date without
        ' leaving duplicate stock rows.
        _sql.AppendLine("Delete")
        _sql.AppendLine("FROM   EstoqueLmc")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Convert(Date, ...) drops the time of day, so every row on that day matches. @DtLmc
        ' should carry no time part, because a date is raised to datetime at midnight when
        ' compared with a datetime.
        _sql.AppendLine("       And Convert(Date,Dt_Lmc) = @DtLmc")
        _sql.AppendLine("")
        _sql.AppendLine("INSERT INTO EstoqueLMC")
        ' Ic_Sincronizado is not listed, so new rows get the column default, or NULL if the table
        ' defines none.
        _sql.AppendLine("       (Cd_PessoaUsuaria,Dt_Lmc,Cd_Produto,No_Tanque,Cd_SisTubulacao,Ds_Tanque,Qt_Estoque)")
        _sql.AppendLine("SELECT Lmc.Cd_PessoaUsuaria,")
        _sql.AppendLine("       Lmc.Dt_Lmc,")
        _sql.AppendLine("       Lmc.Cd_Produto,")
        ' The tank number is the text before the first '-', or the whole name when there is none.
        ' Example: '03-GASOLINA' has CHARINDEX 3, so Substring(…, 1, 2) gives '03', which is then
        ' converted to the No_Tanque column type.
        _sql.AppendLine("       Case When CHARINDEX('-',Nm_EstAbeTanq1) = 0 Then Nm_EstAbeTanq1")
        _sql.AppendLine("            Else Substring(Nm_EstAbeTanq1, 1, CHARINDEX('-',Nm_EstAbeTanq1) -1)")
        _sql.AppendLine("       End As No_Tanque,")
        _sql.AppendLine("       NULL As Cd_SisTubulacao,")
        _sql.AppendLine("       Nm_EstAbeTanq1 As Ds_Tanque,")
        _sql.AppendLine("       Lmc.Qt_EstFecTanq1 As Qt_Estoque")
        _sql.AppendLine("FROM   Lmc")
        _sql.AppendLine("WHERE  Lmc.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And Convert(Date,Lmc.Dt_Lmc) = @DtLmc")
        ' Skips blank tank slots, so one Lmc row yields between zero and six stock rows.
        _sql.AppendLine("       And RTrim(Nm_EstAbeTanq1) <> ''")
        _sql.AppendLine("")
        ' UNION ALL keeps duplicates. Two slots with the same tank number on one Lmc row therefore
        ' insert two rows with the same four keys.
        _sql.AppendLine("UNION ALL")
        _sql.AppendLine("")
        _sql.AppendLine("SELECT Lmc.Cd_PessoaUsuaria,")
        _sql.AppendLine("       Lmc.Dt_Lmc,")
        _sql.AppendLine("       Lmc.Cd_Produto,")
        _sql.AppendLine("       Case When CHARINDEX('-',Nm_EstAbeTanq2) = 0 Then Nm_EstAbeTanq2")
        _sql.AppendLine("            Else Substring(Nm_EstAbeTanq2, 1, CHARINDEX('-',Nm_EstAbeTanq2) -1)")
        _sql.AppendLine("       End As No_Tanque,")
        _sql.AppendLine("       NULL As Cd_SisTubulacao,")
        _sql.AppendLine("       Nm_EstAbeTanq2 As Ds_Tanque,")
        _sql.AppendLine("       Lmc.Qt_EstFecTanq2 As Qt_Estoque")
        _sql.AppendLine("FROM   Lmc")
        _sql.AppendLine("WHERE  Lmc.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And Convert(Date,Lmc.Dt_Lmc) = @DtLmc")
        _sql.AppendLine("       And RTrim(Nm_EstAbeTanq2) <> ''")
        _sql.AppendLine("")
        _sql.AppendLine("UNION ALL")
        _sql.AppendLine("")
        _sql.AppendLine("SELECT Lmc.Cd_PessoaUsuaria,")
        _sql.AppendLine("       Lmc.Dt_Lmc,")
        _sql.AppendLine("       Lmc.Cd_Produto,")
        _sql.AppendLine("       Case When CHARINDEX('-',Nm_EstAbeTanq3) = 0 Then Nm_EstAbeTanq3")
        _sql.AppendLine("            Else Substring(Nm_EstAbeTanq3, 1, CHARINDEX('-',Nm_EstAbeTanq3) -1)")
        _sql.AppendLine("       End As No_Tanque,")
        _sql.AppendLine("       NULL As Cd_SisTubulacao,")
        _sql.AppendLine("       Nm_EstAbeTanq3 As Ds_Tanque,")
        _sql.AppendLine("       Lmc.Qt_EstFecTanq3 As Qt_Estoque")
        _sql.AppendLine("FROM   Lmc")
        _sql.AppendLine("WHERE  Lmc.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And Convert(Date,Lmc.Dt_Lmc) = @DtLmc")
        _sql.AppendLine("       And RTrim(Nm_EstAbeTanq3) <> ''")
        _sql.AppendLine("")
        _sql.AppendLine("UNION ALL")
        _sql.AppendLine("")
        _sql.AppendLine("SELECT Lmc.Cd_PessoaUsuaria,")
        _sql.AppendLine("       Lmc.Dt_Lmc,")
        _sql.AppendLine("       Lmc.Cd_Produto,")
        _sql.AppendLine("       Case When CHARINDEX('-',Nm_EstAbeTanq4) = 0 Then Nm_EstAbeTanq4")
        _sql.AppendLine("            Else Substring(Nm_EstAbeTanq4, 1, CHARINDEX('-',Nm_EstAbeTanq4) -1)")
        _sql.AppendLine("       End As No_Tanque,")
        _sql.AppendLine("       NULL As Cd_SisTubulacao,")
        _sql.AppendLine("       Nm_EstAbeTanq4 As Ds_Tanque,")
        _sql.AppendLine("       Lmc.Qt_EstFecTanq4 As Qt_Estoque")
        _sql.AppendLine("FROM   Lmc")
        _sql.AppendLine("WHERE  Lmc.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And Convert(Date,Lmc.Dt_Lmc) = @DtLmc")
        _sql.AppendLine("       And RTrim(Nm_EstAbeTanq4) <> ''")
        _sql.AppendLine("")
        _sql.AppendLine("UNION ALL")
        _sql.AppendLine("")
        _sql.AppendLine("SELECT Lmc.Cd_PessoaUsuaria,")
        _sql.AppendLine("       Lmc.Dt_Lmc,")
        _sql.AppendLine("       Lmc.Cd_Produto,")
        _sql.AppendLine("       Case When CHARINDEX('-',Nm_EstAbeTanq5) = 0 Then Nm_EstAbeTanq5")
        _sql.AppendLine("            Else Substring(Nm_EstAbeTanq5, 1, CHARINDEX('-',Nm_EstAbeTanq5) -1)")
        _sql.AppendLine("       End As No_Tanque,")
        _sql.AppendLine("       NULL As Cd_SisTubulacao,")
        _sql.AppendLine("       Nm_EstAbeTanq5 As Ds_Tanque,")
        _sql.AppendLine("       Lmc.Qt_EstFecTanq5 As Qt_Estoque")
        _sql.AppendLine("FROM   Lmc")
        _sql.AppendLine("WHERE  Lmc.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And Convert(Date,Lmc.Dt_Lmc) = @DtLmc")
        _sql.AppendLine("       And RTrim(Nm_EstAbeTanq5) <> ''")
        _sql.AppendLine("")
        _sql.AppendLine("UNION ALL")
        _sql.AppendLine("")
        _sql.AppendLine("SELECT Lmc.Cd_PessoaUsuaria,")
        _sql.AppendLine("       Lmc.Dt_Lmc,")
        _sql.AppendLine("       Lmc.Cd_Produto,")
        _sql.AppendLine("       Case When CHARINDEX('-',Nm_EstAbeTanq6) = 0 Then Nm_EstAbeTanq6")
        _sql.AppendLine("            Else Substring(Nm_EstAbeTanq6, 1, CHARINDEX('-',Nm_EstAbeTanq6) -1)")
        _sql.AppendLine("       End As No_Tanque,")
        _sql.AppendLine("       NULL As Cd_SisTubulacao,")
        _sql.AppendLine("       Nm_EstAbeTanq6 As Ds_Tanque,")
        _sql.AppendLine("       Lmc.Qt_EstFecTanq6 As Qt_Estoque")
        _sql.AppendLine("FROM   Lmc")
        _sql.AppendLine("WHERE  Lmc.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And Convert(Date,Lmc.Dt_Lmc) = @DtLmc")
        _sql.AppendLine("       And RTrim(Nm_EstAbeTanq6) <> ''")
        _sql.AppendLine("")
        ' Fills Cd_SisTubulacao from the active tank with the same user, tank number and product.
        ' The value is NULL when no tank matches, and the statement fails if more than one
        ' matches.
        _sql.AppendLine("UPDATE EstoqueLMC")
        _sql.AppendLine("SET    Cd_SisTubulacao = (SELECT Cd_SisTubulacao")
        _sql.AppendLine("                          FROM   Tanque")
        _sql.AppendLine("                          WHERE  Tanque.Cd_PessoaUsuaria = EstoqueLmc.Cd_PessoaUsuaria")
        _sql.AppendLine("                                 And Tanque.No_Tanque    = EstoqueLmc.No_Tanque")
        _sql.AppendLine("                                 And Tanque.Cd_Produto   = EstoqueLmc.Cd_Produto)")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And Convert(Date,Dt_Lmc) = @DtLmc")
        _sql.AppendLine("")
        ' Must run after the Tanque update, because it touches only rows still NULL and fills them
        ' from the most recently deactivated tank (ORDER BY Dt_Desativacao Desc, TOP 1).
        _sql.AppendLine("UPDATE EstoqueLMC")
        _sql.AppendLine("SET    Cd_SisTubulacao = (SELECT   TOP 1")
        _sql.AppendLine("                                   TanqueDesativado.Cd_SisTubulacao")
        _sql.AppendLine("                          FROM     TanqueDesativado")
        _sql.AppendLine("                          WHERE    TanqueDesativado.Cd_PessoaUsuaria = EstoqueLmc.Cd_PessoaUsuaria")
        _sql.AppendLine("                                   And TanqueDesativado.Cd_Produto   = EstoqueLMC.Cd_Produto")
        _sql.AppendLine("                                   And TanqueDesativado.No_Tanque    = EstoqueLmc.No_Tanque")
        _sql.AppendLine("                          ORDER BY TanqueDesativado.Dt_Desativacao Desc)")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And Convert(Date,Dt_Lmc) = @DtLmc")
        _sql.AppendLine("       And Cd_SisTubulacao Is Null")
        _sql.AppendLine("")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Removes the user's stock rows for the given day and every later day (&gt;=). The time of day
    ''' is ignored in the same way as in _incluirEstoqueLmcSQL.
    ''' </summary>
    Friend Shared Function _excluirEstoqueLmcSQL() As String
        Dim _sql As New StringBuilder

        _sql.AppendLine("Delete")
        _sql.AppendLine("FROM   EstoqueLmc")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And Convert(Date,Dt_Lmc) >= @DtLmc")
        _sql.AppendLine("")

        Return _sql.ToString
    End Function

#End Region

#End Region

End Class
