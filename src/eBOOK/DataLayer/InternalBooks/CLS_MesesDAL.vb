' Builds a two-column lookup of months, with the Id and Name columns of the table registered for
' the "Meses" book, read through the system connection string.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks
    ''' <summary>
    ''' Clase para el manejo del libro de Meses
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CLS_MesesDAL

#Region "Constantes"
        ''' <summary>
        ''' Nombre del Libro
        ''' </summary>
        ''' <remarks></remarks>
        Public Const BookName As String = "Meses"

#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Obtiene un datatable de ayuda simple de meses
        ''' </summary>
        ''' <returns>Datatable con dos columnas</returns>
        ''' <remarks></remarks>
        Public Shared Function GetSimpleHelpTable() As DataTable
            Try
                ' The physical table name is resolved at run time from the book name, so the query
                ' follows whatever table the book is mapped to.
                Dim HeaderTable As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

                ' Column names come from NameOf on CLS_MonthInfo, so renaming those properties
                ' changes the selected columns; WITH(NOLOCK) reads without waiting on locks and
                ' may return uncommitted rows.
                Dim Query As String = _
                    String.Format("SELECT {0}, {1} FROM {2} WITH(NOLOCK)", _
                                  NameOf(CLS_MonthInfo.Id), NameOf(CLS_MonthInfo.Name), HeaderTable)

                Return SqlHelper.ExecuteDatatable(Query, CONFIG.SystemConnectionString)

            Catch ex As Exception
                ' Any failure, including a missing table mapping, is written to the console and
                ' rethrown as a new exception whose message embeds the original text.
                Dim Message As String = String.Format("Ocurrio el sioguente error al solicitar la tabla de ayuda CLS_MesesDAL.GetSimpleHelpTable(): {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

#End Region

    End Class
End Namespace
