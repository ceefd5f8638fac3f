Imports System.Data.SqlClient

Namespace Common.DataLayer.DataAccess.SQL
''' <summary>
''' Describes one column: its name, SqlDbType, and nullable, identity and primary-key flags.
''' FieldName starts empty rather than Nothing.
''' </summary>
Public Class SQLFieldStructureDefinition

#Region "Propiedades"
    Public Property FieldName As String = String.Empty
    Public Property FieldType As SqlDbType
    Public Property IsNullable As Boolean
    Public Property IsIdentity As Boolean
    Public Property IsPrimaryKey As Boolean
#End Region

End Class
End Namespace
