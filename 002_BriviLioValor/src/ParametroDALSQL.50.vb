' Builds T-SQL script text for database upgrade steps and for login and user setup; nothing here
' opens a connection or runs a command, so callers execute the strings that are returned. Each
' method fills a StringBuilder line by line and returns its text, and the class keeps no shared
' state between calls. Two private helpers escape caller-supplied names: one as bracketed
' identifiers, one as text inside quoted literals. Methods are named by version and part, and some
' parts depend on others: each 1550 and 1551 "Parte1" adds columns that the matching "Parte2" then
' writes, and 1552 updates columns added in 1551.
Partial Friend Class ParametroDALSQL



    ''' <summary>
    ''' Wraps the name in square brackets and doubles every closing bracket, so the whole name stays
    ''' one delimited identifier; for example "Loja]1" becomes "[Loja]]1]".
    ''' </summary>
    Private Shared Function _identificadorSQL(ByVal Nome As String) As String
        Return "[" & Replace(Nome, "]", "]]") & "]"
    End Function
    ''' <summary>
    ''' Doubles each single quote but adds no enclosing quotes, so callers write the N'...'
    ''' delimiters around the result; for example "O'Neil" becomes "O''Neil".
    ''' </summary>
    Private Shared Function _literalSQL(ByVal Texto As String) As String
        Return Replace(Texto, "'", "''")
    End Function
    Friend Shared Function _verificarSeExsisteUsuarioSQL(ByVal NmBanco As String, ByVal NmDataBase As String) As String

        Dim _Ret As New System.Text.StringBuilder

        _Ret.Append("USE ").Append(_identificadorSQL(NmBanco))
        _Ret.AppendLine("")
        _Ret.AppendLine("SELECT COUNT(*) FROM SYS.SYSUSERS WHERE NAME = @NmUsuario")
        _Ret.AppendLine("")
        _Ret.Append("USE ").Append(_identificadorSQL(NmDataBase))
        _Ret.AppendLine("")

        Return _Ret.ToString
    End Function
    ''' <summary>
    ''' Returns a CREATE LOGIN statement followed by a sysadmin server-role grant, but only when
    ''' NomeLogin exactly equals one of the eight fixed names. The login name in the SQL comes from
    ''' the literal text, never from the argument. Any other value, including Nothing, matches no
    ''' branch.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte2SQL(ByVal NomeLogin As String) As String

        Dim mensagem As New System.Text.StringBuilder

        If NomeLogin = "sValorGerencial5" Then

            ' Every branch uses the same options: default database master, password expiration off
            ' and password policy on. Only the name and password differ between branches.
            mensagem.AppendLine("CREATE LOGIN sValorGerencial5 WITH PASSWORD=N'<SENHA_GERENCIAL5>', DEFAULT_DATABASE=[master], DEFAULT_LANGUAGE=[Português (Brasil)], CHECK_EXPIRATION=OFF, CHECK_POLICY=ON")
            mensagem.AppendLine("EXEC sys.sp_addsrvrolemember @loginame = N'sValorGerencial5', @rolename = N'sysadmin'")
        ElseIf NomeLogin = "sValorPDV5" Then
            mensagem.AppendLine("CREATE LOGIN sValorPDV5 WITH PASSWORD=N'<SENHA_PDV5>', DEFAULT_DATABASE=[master], DEFAULT_LANGUAGE=[Português (Brasil)], CHECK_EXPIRATION=OFF, CHECK_POLICY=ON")
            mensagem.AppendLine("EXEC sys.sp_addsrvrolemember @loginame = N'sValorPDV5', @rolename = N'sysadmin'")
        ElseIf NomeLogin = "sValorGAB5" Then
            mensagem.AppendLine("CREATE LOGIN sValorGAB5 WITH PASSWORD=N'<SENHA_GAB5>', DEFAULT_DATABASE=[master], DEFAULT_LANGUAGE=[Português (Brasil)], CHECK_EXPIRATION=OFF, CHECK_POLICY=ON")
            mensagem.AppendLine("EXEC sys.sp_addsrvrolemember @loginame = N'sValorGAB5', @rolename = N'sysadmin'")
        ElseIf NomeLogin = "sValorDispMovel" Then
            mensagem.AppendLine("CREATE LOGIN sValorDispMovel WITH PASSWORD=N'<SENHA_DISPMOVEL>', DEFAULT_DATABASE=[master], DEFAULT_LANGUAGE=[Português (Brasil)], CHECK_EXPIRATION=OFF, CHECK_POLICY=ON")
            mensagem.AppendLine("EXEC sys.sp_addsrvrolemember @loginame = N'sValorDispMovel', @rolename = N'sysadmin'")
        ElseIf NomeLogin = "sValorFidelidade" Then
            mensagem.AppendLine("CREATE LOGIN sValorFidelidade WITH PASSWORD=N'<SENHA_FIDELIDADE>', DEFAULT_DATABASE=[master], DEFAULT_LANGUAGE=[Português (Brasil)], CHECK_EXPIRATION=OFF, CHECK_POLICY=ON")
            mensagem.AppendLine("EXEC sys.sp_addsrvrolemember @loginame = N'sValorFidelidade', @rolename = N'sysadmin'")
        ElseIf NomeLogin = "sSatServico" Then
            mensagem.AppendLine("CREATE LOGIN sSatServico WITH PASSWORD=N'<SENHA_SATSERVICO>', DEFAULT_DATABASE=[master], DEFAULT_LANGUAGE=[Português (Brasil)], CHECK_EXPIRATION=OFF, CHECK_POLICY=ON")
            mensagem.AppendLine("EXEC sys.sp_addsrvrolemember @loginame = N'sSatServico', @rolename = N'sysadmin'")
        ElseIf NomeLogin = "sSatDispositivoMovel" Then
            mensagem.AppendLine("CREATE LOGIN sSatDispositivoMovel WITH PASSWORD=N'<SENHA_SATDISPOSITIVOMOVEL>', DEFAULT_DATABASE=[master], DEFAULT_LANGUAGE=[Português (Brasil)], CHECK_EXPIRATION=OFF, CHECK_POLICY=ON")
            mensagem.AppendLine("EXEC sys.sp_addsrvrolemember @loginame = N'sSatDispositivoMovel', @rolename = N'sysadmin'")
        ElseIf NomeLogin = "sValorPosSitef" Then
            mensagem.AppendLine("CREATE LOGIN sValorPosSitef WITH PASSWORD=N'<SENHA_POSSITEF>', DEFAULT_DATABASE=[master], DEFAULT_LANGUAGE=[Português (Brasil)], CHECK_EXPIRATION=OFF, CHECK_POLICY=ON")
            mensagem.AppendLine("EXEC sys.sp_addsrvrolemember @loginame = N'sValorPosSitef', @rolename = N'sysadmin'")
        End If
        ' The result is an empty string when no name matched, so callers can test for that before
        ' executing.
        Return mensagem.ToString
    End Function
    ''' <summary>
    ''' In NmBanco, creates a user mapped to the login of the same name, grants it seven fixed
    ''' database roles and then eight server roles, and finally returns to NmDataBase. The login
    ''' must already exist, and CREATE USER fails if the user is already present. The count from
    ''' _verificarSeExsisteUsuarioSQL shows whether the user is already there.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte4SQL(ByVal NmBanco As String, ByVal NmDataBase As String, ByVal NmUsurio As String) As String

        Dim mensagem As New System.Text.StringBuilder
        mensagem.Append("USE ").Append(_identificadorSQL(NmBanco))
        mensagem.AppendLine("")
        ' The user name and the login name are both bracket-quoted, because here they appear as
        ' identifiers.
        mensagem.Append("CREATE USER ").Append(_identificadorSQL(NmUsurio)).Append(" FOR LOGIN ").Append(_identificadorSQL(NmUsurio))
        mensagem.AppendLine("")
        mensagem.AppendLine("")
        ' Here the name sits inside N'...', so literal escaping applies instead of brackets; for
        ' example "a'b" yields N'a''b'.
        mensagem.Append("EXEC sp_addrolemember N'db_accessadmin', N'").Append(_literalSQL(NmUsurio)).Append("'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC sp_addrolemember N'db_backupoperator', N'").Append(_literalSQL(NmUsurio)).Append("'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC sp_addrolemember N'db_datareader', N'").Append(_literalSQL(NmUsurio)).Append("'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC sp_addrolemember N'db_datawriter', N'").Append(_literalSQL(NmUsurio)).Append("'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC sp_addrolemember N'db_ddladmin', N'").Append(_literalSQL(NmUsurio)).Append("'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC sp_addrolemember N'db_owner', N'").Append(_literalSQL(NmUsurio)).Append("'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC sp_addrolemember N'db_securityadmin', N'").Append(_literalSQL(NmUsurio)).Append("'")
        mensagem.AppendLine("")
        mensagem.AppendLine("")
        ' The master.. prefix resolves the server-role procedure in master, even though the
        ' current database is NmBanco.
        mensagem.Append("EXEC master..sp_addsrvrolemember @loginame = N'").Append(_literalSQL(NmUsurio)).Append("', @rolename = N'bulkadmin'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC master..sp_addsrvrolemember @loginame = N'").Append(_literalSQL(NmUsurio)).Append("', @rolename = N'dbcreator'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC master..sp_addsrvrolemember @loginame = N'").Append(_literalSQL(NmUsurio)).Append("', @rolename = N'diskadmin'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC master..sp_addsrvrolemember @loginame = N'").Append(_literalSQL(NmUsurio)).Append("', @rolename = N'processadmin'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC master..sp_addsrvrolemember @loginame = N'").Append(_literalSQL(NmUsurio)).Append("', @rolename = N'securityadmin'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC master..sp_addsrvrolemember @loginame = N'").Append(_literalSQL(NmUsurio)).Append("', @rolename = N'serveradmin'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC master..sp_addsrvrolemember @loginame = N'").Append(_literalSQL(NmUsurio)).Append("', @rolename = N'setupadmin'")
        mensagem.AppendLine("")
        mensagem.Append("EXEC master..sp_addsrvrolemember @loginame = N'").Append(_literalSQL(NmUsurio)).Append("', @rolename = N'sysadmin'")
        mensagem.AppendLine("")
        mensagem.AppendLine("")
        ' Restores the NmDataBase context, so statements the caller runs afterwards hit the
        ' expected database.
        mensagem.Append("USE ").Append(_identificadorSQL(NmDataBase))
        mensagem.AppendLine("")

        Return mensagem.ToString
    End Function
    ''' <summary>
    ''' Adds a nullable Cd_Destinatario column to NotaSaida and then foreign key R_1054 to
    ''' Pessoa.Cd_Pessoa. Each step is skipped when its column or object name already exists, so
    ''' rerunning the script is harmless. The key check matches any object named R_1054, whatever
    ''' its type.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte1SQL() As String

        Dim mensagem As New System.Text.StringBuilder

        mensagem.AppendLine("If Not Exists(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME = 'NotaSaida' And COLUMN_NAME = 'Cd_Destinatario')")
        mensagem.AppendLine("ALTER TABLE NotaSaida")
        mensagem.AppendLine("ADD Cd_Destinatario int NULL")
        mensagem.AppendLine("")
        mensagem.AppendLine("If Not Exists(SELECT * FROM sys.objects WHERE  Name = 'R_1054')")
        mensagem.AppendLine("ALTER TABLE NotaSaida")
        mensagem.AppendLine("ADD Constraint R_1054 FOREIGN KEY (Cd_Destinatario) REFERENCES Pessoa(Cd_Pessoa)")
        mensagem.AppendLine("")

        Return mensagem.ToString
    End Function
    ''' <summary>
    ''' Fills Cd_Destinatario from Cd_Pessoa only where the destination is null and the source is
    ''' not. Existing values are kept, and a second run changes nothing. The Parametro update has no
    ''' WHERE clause, so it sets both minimum versions on every row.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte2SQL() As String

        Dim mensagem As New System.Text.StringBuilder

        mensagem.AppendLine("UPDATE NotaSaida")
        mensagem.AppendLine("SET    Cd_Destinatario = Cd_Pessoa")
        mensagem.AppendLine("WHERE  NOT Cd_Pessoa Is NULL")
        mensagem.AppendLine("       AND Cd_Destinatario Is NULL")
        mensagem.AppendLine("")
        mensagem.AppendLine("UPDATE Parametro")
        mensagem.AppendLine("SET    No_VersaoMinimaPermitidaPDV = 1538")
        mensagem.AppendLine("	  ,No_VersaoMinimaPermitidaRetGerencial = 1547")
        mensagem.AppendLine("")

        Return mensagem.ToString
    End Function
    ''' <summary>
    ''' Adds the two nullable "5" minimum-version columns, each guarded by its own existence check.
    ''' Parte2 gives them values.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte1SQL() As String

        Dim mensagem As New System.Text.StringBuilder

        mensagem.AppendLine("If Not Exists(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME = 'Parametro' And COLUMN_NAME = 'No_VersaoMinimaPermitidaPDV5')")
        mensagem.AppendLine("Alter Table Parametro")
        mensagem.AppendLine("Add No_VersaoMinimaPermitidaPDV5 int NULL")
        mensagem.AppendLine("")
        mensagem.AppendLine("If Not Exists(Select * FROM INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME = 'Parametro' And COLUMN_NAME = 'No_VersaoMinimaPermitidaRetGerencial5')")
        mensagem.AppendLine("Alter Table Parametro")
        mensagem.AppendLine("Add No_VersaoMinimaPermitidaRetGerencial5 int NULL")
        mensagem.AppendLine("")

        Return mensagem.ToString


    End Function
    ''' <summary>
    ''' Sets both new columns to 1550 on every Parametro row. It then repeats the NotaSaida fill and
    ''' the minimum-version update from 1550 Parte2. A row whose Cd_Destinatario is already set
    ''' stays as it is, and the Cd_Destinatario column from 1550 Parte1 must exist.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte2SQL() As String

        Dim mensagem As New System.Text.StringBuilder

        mensagem.AppendLine("UpDate Parametro")
        mensagem.AppendLine("Set No_VersaoMinimaPermitidaPDV5 =1550")
        mensagem.AppendLine("   ,No_VersaoMinimaPermitidaRetGerencial5 =1550")
        mensagem.AppendLine("")
        mensagem.AppendLine("UPDATE NotaSaida")
        mensagem.AppendLine("SET    Cd_Destinatario = Cd_Pessoa")
        mensagem.AppendLine("WHERE  NOT Cd_Pessoa Is NULL")
        mensagem.AppendLine("       AND Cd_Destinatario Is NULL")
        mensagem.AppendLine("")
        mensagem.AppendLine("UPDATE Parametro")
        mensagem.AppendLine("SET    No_VersaoMinimaPermitidaPDV = 1538")
        mensagem.AppendLine("	  ,No_VersaoMinimaPermitidaRetGerencial = 1547")
        mensagem.AppendLine("")

        Return mensagem.ToString


    End Function
    ''' <summary>
    ''' Raises both "5" minimums to 1552 on every row and then adds Ic_ConcluidoVenda if it is
    ''' absent. The update needs the columns that 1551 Parte1 adds.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1552Parte1SQL() As String

        Dim mensagem As New System.Text.StringBuilder

        mensagem.AppendLine("UpDate Parametro")
        mensagem.AppendLine("Set  No_VersaoMinimaPermitidaPDV5 =1552")
        mensagem.AppendLine("    ,No_VersaoMinimaPermitidaRetGerencial5 =1552")
        mensagem.AppendLine("")
        mensagem.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'NotaSaida' And COLUMN_NAME = 'Ic_ConcluidoVenda')")
        mensagem.AppendLine("Alter Table NotaSaida")
        mensagem.AppendLine("Add Ic_ConcluidoVenda bit NULL")
        mensagem.AppendLine("")

        Return mensagem.ToString


    End Function
    ''' <summary>
    ''' Creates a filtered unique index on (Cd_PessoaUsuaria, Cd_Abastecimento), covering only rows
    ''' where Cd_Abastecimento is not null. Two rows (7, NULL) are both accepted, but a second (7,
    ''' 12) is rejected. The existence check matches the index name on this table. If duplicate
    ''' non-null pairs already exist, index creation fails.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1555Parte1SQL() As String

        Dim mensagem As New System.Text.StringBuilder

        mensagem.AppendLine("If Not Exists(Select * From  sys.indexes  Where name = 'XAK1ItemNotaSaida' AND object_id = OBJECT_ID('ItemNotaSaida'))")
        mensagem.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX XAK1ItemNotaSaida ON ItemNotaSaida")
        mensagem.AppendLine("(")
        mensagem.AppendLine("	Cd_PessoaUsuaria ASC,")
        mensagem.AppendLine("	Cd_Abastecimento ASC")
        mensagem.AppendLine(")")
        mensagem.AppendLine("WHERE (Cd_Abastecimento IS NOT NULL)")
        ' With IGNORE_DUP_KEY OFF, a duplicate insert raises an error instead of being dropped
        ' silently. With ONLINE OFF, the index is built offline.
        mensagem.AppendLine("WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON)")
        mensagem.AppendLine("")

        Return mensagem.ToString


    End Function


End Class
