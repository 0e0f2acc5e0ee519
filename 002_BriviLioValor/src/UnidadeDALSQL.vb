Option Strict On
Option Explicit On

Imports System.Text
Imports System.Math
Imports System.Data.SqlClient

Friend Class UnidadeDALSQL

    ''' <summary>
    ''' Obtem o SQL de select para obter identificadores de Unidades
    ''' </summary>
    ''' <returns>String contendo o select</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sqlTexto As New StringBuilder

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de select que busca Unidades parametrizadas
    ''' </summary>
    ''' <param name="CdUnidade">Código da unidade do item</param>
    ''' <param name="DsUnidadeMedida">Descrição da unidade de medida do item</param>
    ''' <returns>String conendo o select</returns>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdUnidade As String = "", _
                                               Optional ByVal DsUnidadeMedida As String = "") As String

        Dim sqlTexto As New StringBuilder

        sqlTexto.AppendLine("SELECT ")
        sqlTexto.AppendLine("       Unidade.Cd_Unidade,")
        sqlTexto.AppendLine("       Unidade.Ds_UnidadeMedida,")
        sqlTexto.AppendLine("       Unidade.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) covers every column of the row, not only the three listed. A
        ' change in any column feeds into the value, and the same expression is used in
        ' _obterSQLSelect and _obterNoCheckSumSQLSelect.
        sqlTexto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlTexto.AppendLine("FROM   Unidade")
        ' The first filter added gets WHERE and every later one gets And, so filters can be
        ' added or removed without breaking the statement.
        Dim iniciaWhere As Boolean
        ' A blank or whitespace-only value adds no filter, and with both filters blank every
        ' unit is returned. Passing Nothing throws on Trim, which is why the optional defaults
        ' are empty strings.
        If (CdUnidade.Trim <> "") Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            ' Only the column is uppercased, so the match ignores case only if the caller
            ' passes an uppercase value. Wildcards come from the parameter value, because LIKE
            ' treats % and _ in it as patterns.
            sqlTexto.AppendLine("Upper(Unidade.Cd_Unidade) Like @CdUnidade")
        End If
        If (DsUnidadeMedida.Trim <> "") Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("Upper(Unidade.Ds_UnidadeMedida) Like @DsUnidadeMedida")
        End If

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de select que busca a Unidade
    ''' </summary>
    ''' <param name="CdUnidade">Código do unidade</param>
    ''' <returns>String conendo o select</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdUnidade As String) As String

        Dim sqlTexto As New StringBuilder

        sqlTexto.AppendLine("SELECT ")
        sqlTexto.AppendLine("       Unidade.Cd_Unidade,")
        sqlTexto.AppendLine("       Unidade.Ds_UnidadeMedida,")
        sqlTexto.AppendLine("       Unidade.Ic_Sincronizado,")
        sqlTexto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlTexto.AppendLine("FROM   Unidade")
        Dim iniciaWhere As Boolean
        ' With a blank code no WHERE is added and the statement returns every unit, not just
        ' one.
        If (CdUnidade.Trim <> "") Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("Upper(Unidade.Cd_Unidade) Like @CdUnidade")
        End If

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de select que verifica se existe a Unidade cadastrada.
    ''' </summary>
    ''' <param name="CdUnidade">Código do unidade</param>
    ''' <returns>String conendo o select</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdUnidade As String) As String

        Dim sqlTexto As New StringBuilder

        ' Unlike the other selects, this one leaves out No_CheckSum, so its result cannot be
        ' compared with a stored checksum.
        sqlTexto.AppendLine("SELECT ")
        sqlTexto.AppendLine("       Unidade.Cd_Unidade,")
        sqlTexto.AppendLine("       Unidade.Ds_UnidadeMedida,")
        sqlTexto.AppendLine("       Unidade.Ic_Sincronizado")
        sqlTexto.AppendLine("FROM   Unidade")
        Dim iniciaWhere As Boolean
        If (CdUnidade.Trim <> "") Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("Upper(Unidade.Cd_Unidade) Like @CdUnidade")
        End If

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de select que busca o CheckSum da Unidade
    ''' </summary>
    ''' <param name="CdUnidade">Código do unidade</param>
    ''' <returns>String conendo o select</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdUnidade As String) As String

        Dim sqlTexto As New StringBuilder

        sqlTexto.AppendLine("SELECT ")
        ' The checksum expression and filter match _obterSQLSelect, so a value read here can
        ' be compared with one read there for the same unit.
        sqlTexto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlTexto.AppendLine("FROM   Unidade")
        Dim iniciaWhere As Boolean
        If (CdUnidade.Trim <> "") Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("Upper(Unidade.Cd_Unidade) Like @CdUnidade")
        End If

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de Insert da Unidade
    ''' </summary>
    ''' <returns>String contendo o insert</returns>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sqlTexto As New StringBuilder

        sqlTexto.AppendLine("INSERT INTO Unidade")
        sqlTexto.AppendLine("           (Cd_Unidade")
        sqlTexto.AppendLine("           ,Ds_UnidadeMedida")
        sqlTexto.AppendLine("           ,Ic_Sincronizado)")
        sqlTexto.AppendLine("VALUES")
        sqlTexto.AppendLine("           (@Cd_Unidade")
        sqlTexto.AppendLine("           ,@Ds_UnidadeMedida")
        sqlTexto.AppendLine("           ,@Ic_Sincronizado)")

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de Update da Unidade
    ''' </summary>
    ''' <returns>String conendo o update</returns>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sqlTexto As New StringBuilder

        sqlTexto.AppendLine("Update Unidade")
        sqlTexto.AppendLine("SET    Ds_UnidadeMedida = @Ds_UnidadeMedida")
        sqlTexto.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        ' Rows are matched only on Cd_Unidade, so this statement never changes the code
        ' itself. If no row has that code, it affects zero rows.
        sqlTexto.AppendLine("WHERE  Cd_Unidade = @Cd_Unidade")

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de Delete da Unidade
    ''' </summary>
    ''' <returns>String conendo o delete</returns>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sqlTexto As New StringBuilder

        sqlTexto.AppendLine("DELETE ")
        sqlTexto.AppendLine("FROM   Unidade")
        sqlTexto.AppendLine("WHERE  Cd_Unidade = @Cd_Unidade")

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Cria comando Update da Unidade para atualizar No_CheckSumPAF para os testes do PAF
    ''' </summary>
    ''' <returns>Comando Update parametrizado</returns>
    ''' <remarks>As colunas devem ser iguais ao metodo "_selectValidarCheckSumDeRegistroPAFSQL"</remarks>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sqlTexto As New StringBuilder

        sqlTexto.AppendLine("Update Unidade")
        sqlTexto.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_UnidadeMedida")
        sqlTexto.AppendLine("      ,Ic_Sincronizado")
        sqlTexto.AppendLine("WHERE  Cd_Unidade = @Cd_Unidade")

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Cria comando Update da tabela CheckSumTabela para atualizar o No_CheckSum da Unidade para os testes do PAF
    ''' </summary>
    ''' <returns>Comando Update</returns>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sqlTexto As New StringBuilder

        sqlTexto.AppendLine("UPDATE CheckSumTabela")
        ' This stores the current row count of Unidade, not a checksum of its contents.
        ' Count(*) is never null, so the IsNull has no effect.
        sqlTexto.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Unidade)")
        sqlTexto.AppendLine("WHERE  Nm_Tabela = 'Unidade'")

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Cria comando select que vai retornar a diferença dos registros da tabela para validar integridade dos dados com o CheckSum
    ''' </summary>
    ''' <returns>Comando Select</returns>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sqlTexto As New StringBuilder

        ' Result is the live row count minus the count stored by
        ' _selectUpDateCheckSumDeTabelaPAFSQL. For example, 42 rows against a stored 40 gives
        ' 2, and 0 means the counts agree. If CheckSumTabela has no 'Unidade' row, the
        ' subquery is NULL and so is the result.
        sqlTexto.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sqlTexto.AppendLine("                             FROM   CheckSumTabela")
        sqlTexto.AppendLine("                            WHERE  Nm_Tabela = 'Unidade') As Qt_DiferencaCheckSum")
        sqlTexto.AppendLine("FROM   Unidade")

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Cria comando Select da Unidade para validar No_CheckSumPAF para os testes do PAF
    ''' </summary>
    ''' <returns>Comando Select parametrizado</returns>
    ''' <remarks>As colunas devem ser iguais ao metodo "_selectUpDateCheckSumDeRegistroPAFSQL"</remarks>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sqlTexto As New StringBuilder

        sqlTexto.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ds_UnidadeMedida")
        sqlTexto.AppendLine("      ,Ic_Sincronizado")
        sqlTexto.AppendLine("WHERE  Cd_Unidade = @Cd_Unidade")

        Return sqlTexto.ToString

    End Function


End Class
