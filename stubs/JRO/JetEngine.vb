' Stand-in for the Jet engine's compactor (JRO.JetEngine), which does not exist here: the Jet engine
' is not rebuilt, so "compacting" copies the source database file to the destination file, as the
' real call leaves a fresh copy there. Like the real call, it refuses an existing destination.
Imports System.Data.Common
Imports System.IO

Namespace JRO
    Public Class JetEngine
        Public Sub CompactDatabase(ByVal sourceConnection As String, ByVal destConnection As String)
            Dim source As String = DataSourceOf(sourceConnection)
            Dim destination As String = DataSourceOf(destConnection)
            If File.Exists(destination) Then Throw New IOException("Database already exists: " & destination)
            File.Copy(source, destination)
        End Sub

        Private Shared Function DataSourceOf(ByVal connection As String) As String
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = connection
            Return CStr(builder("Data Source"))
        End Function
    End Class
End Namespace
