' Declares data access for BackupsBO records keyed by IdBackup. It also offers lookups by client
' and device: a configuration read, a device-id lookup and an insert built from locally known
' paths. FabricaDeDados.FabricarBackupsDAL supplies the implementation.
Imports System.Data.Common

Public Interface IBackupsDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdBackup As Integer = Nothing, _
                        Optional ByVal IdCliente As Integer = Nothing, _
                        Optional ByVal IdDispositivo As Integer = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef IdBackup As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BackupsBO As BackupsBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BackupsBO As BackupsBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdBackup As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef IdBackup As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdBackup As Integer) As Integer

    ''' <summary>
    ''' This second _consultar overload filters by names instead of numeric ids. The compiler
    ''' chooses between the two overloads by argument type, so passing strings selects this one.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal NmCliente As String = "", _
                        Optional ByVal NmDispositivo As String = "") As DbDataReader

    ''' <summary>
    ''' Mixes id and text filters. Omitted ids arrive as 0 and omitted strings as empty.
    ''' </summary>
    Function _obterConfiguracaoBackup(ByRef BDados As BancoDeDados, Optional ByVal IdBackup As Integer = Nothing, _
                        Optional ByVal IdCliente As Integer = Nothing, _
                        Optional ByVal IdDispositivo As Integer = Nothing, _
                        Optional ByVal NmDispositivo As String = "", _
                        Optional ByVal DsSerie As String = "") As DbDataReader


    ''' <summary>
    ''' Every argument is required and ByVal. The row is described by one local path and two mirror
    ''' paths, plus the database instance, database name, disk serial and device name.
    ''' </summary>
    Sub _inserirDadosNaTabelaBackupComBaseNoArquivoLocal(ByRef BDados As BancoDeDados, ByVal IdBackup As Integer, _
                                                         ByVal IdCliente As Integer, ByVal IdDispositivo As Integer, _
                                                         ByVal NoPlanoDeBackup As Integer, _
                                                         ByVal DsCaminhoBackupLocal As String, _
                                                         ByVal DsCaminhoBackupEspelho1 As String, ByVal DsCaminhoBackupEspelho2 As String, _
                                                         ByVal NmEstanciaBD As String, ByVal NmBD As String, ByVal DsSerieHD As String, _
                                                         ByVal NmDispositivo As String)

    ''' <summary>
    ''' The device is located by IdCliente together with DsSerieHD and NmDispositivo, the same two
    ''' texts that the insert above receives.
    ''' </summary>
    Function _obterIdDispositivo(ByRef BDados As BancoDeDados, ByVal IdCliente As Integer, ByVal DsSerieHD As String, ByVal NmDispositivo As String) As Integer

End Interface
