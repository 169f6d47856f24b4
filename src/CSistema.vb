Imports System.Data.OleDb
Imports Newtonsoft.Json.Linq

''' <summary>
''' One database ("system") of an account: its connection, identity, licence data, settings,
''' script and tool registries.
''' </summary>
Friend Class CSistema

    Public Enum TipoBackupSistema
        NoBackup = 0
        CloseProgramBackup = 1
    End Enum

End Class
