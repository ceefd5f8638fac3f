Namespace CRM.EntityObjects
    ''' <summary>A hotel record.</summary>
    Public Class CLS_HotelInfo
        Public Property Id As Integer
        Public Property Code As String
        Public Property Name As String
        Public Property Description As String
        ''' <summary>
        ''' Only Server and EmailHotelAdministrator start as String.Empty; Code, Name, Description,
        ''' Port and StatType start as Nothing.
        ''' </summary>
        Public Property Server As String = String.Empty
        ''' <summary>
        ''' Port is text, not a number.
        ''' </summary>
        Public Property Port As String
        Public Property StatType As String
        Public Property EmailHotelAdministrator As String = String.Empty
    End Class
End Namespace
