' Public module fields holding shared PostgreSQL connection, command, adapter, reader and dataset
' objects.
Imports Devart.Data.PostgreSql


Module Conexao

    Public sCon As String
    Public con As PgSqlConnection
    Public Ds As Data.DataSet
    Public da As PgSqlDataAdapter
    Public dr As PgSqlDataReader
    Public cmd As PgSqlCommand

End Module
