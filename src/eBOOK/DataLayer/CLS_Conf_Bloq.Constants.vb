Namespace eBOOK.DataLayer

    ''' <summary>
    ''' The SQL pieces, flag values and messages that CLS_Conf_Bloq names.
    ''' </summary>
    Partial Public Class CLS_Conf_Bloq

        ''' <summary>
        ''' These are pieces for stitching literal values into SQL text. For example, "1" &amp;
        ''' VIRGULILLA &amp; "x" &amp; PROP gives 1,'x'.
        ''' </summary>
        Private Const PROP As String = "'"
        Private Const VIRGULA As String = ","
        Private Const VIRGULILLA As String = ",'"
        ''' <summary>
        ''' Status flags are text ("1", "-1") and book periods are single letters, while FLGVIRTUAL
        ''' and FLGNOVIRTUAL below are Integers.
        ''' </summary>
        Private Const FLGOK As String = "1"
        Private Const FLGCANCEL As String = "-1"
        Private Const FLGMONTHLYBOOK As String = "M"
        Private Const FLGDAILYBOOK As String = "D"
        Private Const FLGVIRTUAL As Integer = 1
        Private Const FLGNOVIRTUAL As Integer = 0

        ''' <summary>
        ''' The messages are in Spanish. Those holding {0} are String.Format patterns; those ending
        ''' in a colon and space take the error text appended after them.
        ''' </summary>
        Private Const MESSAGE_DB_NOPARAMS As String = "No se recibió la información del bloque"
        Private Const MESSAGE_SUBERRORINFO As String = "Error al generar el script del bloque: "
        Private Const MESSAGE_BOOKINFOROW_ROWIN_NOTHING As String = "No se recibió el registro del bloque"
        Private Const MESSAGE_BOOKINFO_IN_NOTHING As String = "No se recibió el bloque a buscar"
        Private Const MESSAGE_BOOKIDISP As String = "No se indicó el nombre del bloque"
        Private Const MESSAGE_ERRORSIMPLEREPORT As String = "Error al obtener el reporte de bloques: {0}"
        Private Const MESSAGE_GETTINGMODULESNAME As String = "Error al obtener los nombres de los modulos: "
        Private Const ERROR_SAVING_CONSTANTE As String = "Error al guardar el bloque: {0}"
        Private Const ERROR_UPDATING As String = "Error al actualizar el bloque: {0}"
        Private Const ERROR_FINDING_CONSTANTE As String = "Error al buscar los bloques: {0}"
        Private Const MSG_ERRORDELETE As String = "Error al eliminar el bloque: "

        ''' <summary>
        ''' A nested holder for the literal state names Activa and Cancelada. Because the outer
        ''' class is Private, these literals can only be reached from inside CLS_Conf_Bloq.
        ''' </summary>
        Private NotInheritable Class SIMINETRA
            Public NotInheritable Class WEB
                Public Const Literal_Activa As String = "Activa"
                Public Const Literal_Cancelada As String = "Cancelada"
            End Class
        End Class

    End Class

End Namespace
