' Builds the SQL text for the Almoxarifado table: a batch that hands out the next Cd_Almoxarifado
' code, filter and key selects, and an INSERT, UPDATE and DELETE keyed on Cd_Almoxarifado plus
' Cd_PessoaUsuaria. The select builders add a WHERE condition only for non-zero or non-blank
' arguments, joining them with And. Filter parameters drop the underscore (@CdAlmoxarifado), while
' the write statements keep it (@Cd_Almoxarifado).
Imports System.Text

Friend Class AlmoxarifadoDALSQL

#Region "Sobrecarga"

#Region "Identificador"

  ''' <summary>
  ''' Returns a two-statement batch. The SELECT reads the code, then the UPDATE advances the
  ''' counter, so the code uses the counter's present value and the next run gets a new one. The
  ''' code is No_Sequencial followed by No_BD padded to two digits. For example, No_Sequencial 15
  ''' with No_BD 3 gives '15' + '0' + '3', i.e. 1503, and No_BD 12 gives 1512.
  ''' </summary>
  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim strCmd As New StringBuilder
    '
    strCmd.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
    strCmd.AppendLine("FROM    SequenciadorGeral, Parametro  ")
    strCmd.AppendLine("WHERE  Nm_Atributo = 'Cd_Almoxarifado'")
    strCmd.AppendLine("UPDATE SequenciadorGeral ")
    strCmd.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
    strCmd.AppendLine("WHERE  Nm_Atributo = 'Cd_Almoxarifado'")
    '
    Return strCmd.ToString
  End Function

#End Region

#Region "Consultas"

  ''' <summary>
  ''' Applies optional filters on code, user and name, where 0 or blank skips a filter. With no
  ''' filters the whole table is returned. NmAlmoxarifado is trimmed, so it must not be Nothing.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdAlmoxarifado As Integer = 0,
                                             Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmAlmoxarifado As String = "") As String
    Dim strCmd As New StringBuilder
    Dim Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    strCmd.AppendLine("       Almoxarifado.Cd_Almoxarifado,")
    strCmd.AppendLine("       Almoxarifado.Cd_PessoaUsuaria,")
    strCmd.AppendLine("       Almoxarifado.Ic_Sincronizado,")
    strCmd.AppendLine("       Almoxarifado.Nm_Almoxarifado,")
    ' Hashes all columns of the row, matching what _obterNoCheckSumSQLSelect returns for the same
    ' keys.
    strCmd.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strCmd.AppendLine("FROM   Almoxarifado")
    If CdAlmoxarifado <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("Almoxarifado.Cd_Almoxarifado=@CdAlmoxarifado")
    End If
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("Almoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If NmAlmoxarifado.Trim <> "" Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      ' Only the column is upper-cased. The bound @NmAlmoxarifado value must already carry any
      ' wildcards and case the caller wants.
      strCmd.AppendLine("Upper(Almoxarifado.Nm_Almoxarifado) Like @NmAlmoxarifado")
    End If
    '
    'Não sobrescrito
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Looks up a row by its two key parts with the checksum column. The ByRef arguments are only
  ''' read, and a key part of 0 is left out of the filter.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdAlmoxarifado As Integer _
                                       , ByRef CdPessoaUsuaria As Integer) As String
    '
    'Sobrescreva a partir daqui
    '
    Dim strCmd As New StringBuilder(), Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    strCmd.AppendLine("       Almoxarifado.Cd_Almoxarifado,")
    strCmd.AppendLine("       Almoxarifado.Cd_PessoaUsuaria,")
    strCmd.AppendLine("       Almoxarifado.Ic_Sincronizado,")
    strCmd.AppendLine("       Almoxarifado.Nm_Almoxarifado,")
    strCmd.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strCmd.AppendLine("FROM   Almoxarifado")
    If CdAlmoxarifado <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("Almoxarifado.Cd_Almoxarifado=@CdAlmoxarifado")
    End If
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("Almoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Same filter as _obterSQLSelect, without No_CheckSum.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdAlmoxarifado As Integer _
                                        , ByRef CdPessoaUsuaria As Integer) As String
    '
    'Sobrescreva a partir daqui
    '
    Dim strCmd As New StringBuilder(), Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    strCmd.AppendLine("       Almoxarifado.Cd_Almoxarifado,")
    strCmd.AppendLine("       Almoxarifado.Cd_PessoaUsuaria,")
    strCmd.AppendLine("       Almoxarifado.Ic_Sincronizado,")
    strCmd.AppendLine("       Almoxarifado.Nm_Almoxarifado")
    strCmd.AppendLine("FROM   Almoxarifado")
    If CdAlmoxarifado <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("Almoxarifado.Cd_Almoxarifado=@CdAlmoxarifado")
    End If
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("Almoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Reads only the checksum for the rows matching the keys.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAlmoxarifado As Integer _
                                                 , ByRef CdPessoaUsuaria As Integer) As String
    '
    'Sobrescreva a partir daqui
    '
    Dim strCmd As New StringBuilder(), Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    strCmd.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strCmd.AppendLine("FROM   Almoxarifado")
    If CdAlmoxarifado <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("Almoxarifado.Cd_Almoxarifado=@CdAlmoxarifado")
    End If
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("Almoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    '
    Return strCmd.ToString
  End Function

#End Region

#Region "CRUD"

  ''' <summary>
  ''' The caller supplies Cd_Almoxarifado with the other values. This statement does not run the
  ''' identifier batch itself.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String
    Dim strCmd As New StringBuilder
    '
    strCmd.AppendLine("INSERT INTO Almoxarifado")
    strCmd.AppendLine("           (Cd_Almoxarifado")
    strCmd.AppendLine("           ,Cd_PessoaUsuaria")
    strCmd.AppendLine("           ,Ic_Sincronizado")
    strCmd.AppendLine("           ,Nm_Almoxarifado)")
    strCmd.AppendLine("VALUES")
    strCmd.AppendLine("           (@Cd_Almoxarifado")
    strCmd.AppendLine("           ,@Cd_PessoaUsuaria")
    strCmd.AppendLine("           ,@Ic_Sincronizado")
    strCmd.AppendLine("           ,@Nm_Almoxarifado)")
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Changes only Ic_Sincronizado and the name. Both key parts are always in the WHERE, so 0 is
  ''' matched literally and the key columns stay untouched.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim strCmd As New StringBuilder
    '
    strCmd.AppendLine("Update Almoxarifado")
    strCmd.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
    strCmd.AppendLine("      ,Nm_Almoxarifado = @Nm_Almoxarifado")
    strCmd.AppendLine("WHERE  Cd_Almoxarifado = @Cd_Almoxarifado")
    strCmd.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Removes only rows matching both key values.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String
    Dim strCmd As New StringBuilder
    '
    strCmd.AppendLine("DELETE ")
    strCmd.AppendLine("FROM   Almoxarifado")
    strCmd.AppendLine("WHERE  Cd_Almoxarifado = @Cd_Almoxarifado")
    strCmd.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    '
    Return strCmd.ToString
  End Function

#End Region

#End Region

End Class
