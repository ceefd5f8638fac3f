Namespace eBook.EntityObjects

    ''' <summary>
    ''' A report definition of REPORTES.
    ''' </summary>
    Public Class CLS_ReportInfo

        ''' <summary>
        ''' Values are explicit: Crystal is 0 and Jasper is 1, so a new report's ReportType is
        ''' Crystal until set.
        ''' </summary>
        Public Enum eReportType
            Crystal = 0
            Jasper = 1
        End Enum

        Public Property Id As Integer
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property ReportType As eReportType
        Public Property Configuration As String = String.Empty
        Public Property IsBasic As Boolean
        Public Property SQLStatement As String = String.Empty
        Public Property ReporteX As Boolean
        ''' <summary>
        ''' BookWorkSpaceId and IdMailHelp start at 0 until assigned.
        ''' </summary>
        Public Property BookWorkSpaceId As Integer
        Public Property StoredProcedure As String = String.Empty
        ''' <summary>
        ''' The only property with a True initializer; every other Boolean here starts False, so a
        ''' new definition is active until IsActive is cleared.
        ''' </summary>
        Public Property IsActive As Boolean = True
        Public Property IsCommonTemplate As Boolean
        Public Property GenerateXls As Boolean
        Public Property GenerateXml As Boolean
        Public Property IdMailHelp As Integer
        Public Property ActualizarPorChk As Boolean

    End Class

End Namespace
