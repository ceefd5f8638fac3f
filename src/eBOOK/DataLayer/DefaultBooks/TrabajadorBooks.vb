Namespace eBOOK.DataLayer.DefaultBooks

    ''' <summary>
    ''' The books that the worker searches and reports read beside the workers' own.
    ''' </summary>
    Public NotInheritable Class TrabajadorDetail
        Public Const BookName As String = "eTrabajadorDetalle"
    End Class

    Public NotInheritable Class CoreBusiness
        Public Const BookName As String = "eGiro"
    End Class

    ''' <summary>Executives (Id, Nombre, Tipo: 'T' for the ones that attend workers).</summary>
    Public NotInheritable Class Executive
        Public Const BookName As String = "eEjecutivo"
    End Class

    Public NotInheritable Class MarketSegment
        Public Const BookName As String = "eSegmentoDeMercado"
    End Class

    Public NotInheritable Class TrabajadorStatus
        Public Const BookName As String = "eEstatusTrabajador"
    End Class

    Public NotInheritable Class CampaignDetail
        Public Const BookName As String = "eCampanaDetalle"
    End Class

    ''' <summary>The account-statement book, by id.</summary>
    Public NotInheritable Class EstadoCuenta
        Public Const BookName As String = "eEstadoCuenta"

        Public Shared ReadOnly Property BookId As Integer
            Get
                Return New CLS_Conf_Bloq().GetBookId(BookName)
            End Get
        End Property
    End Class

End Namespace
