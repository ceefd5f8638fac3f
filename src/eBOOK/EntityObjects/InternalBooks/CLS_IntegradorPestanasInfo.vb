Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A tab of an integrador (internal book iIntegradorPestanas): a related book, the field and
    ''' type of the relation, and its place among the tabs.
    ''' </summary>
    Public Class CLS_IntegradorPestanasInfo

        ''' <summary>How the tab's book relates to the integrador's record, kept as its number.</summary>
        Public Enum eRelationType
            Ninguna
        End Enum

        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property PageName As String = String.Empty
        Public Property PageDescription As String = String.Empty
        Public Property RelationFieldName As String = String.Empty
        Public Property RelationType As eRelationType
        Public Property IdConfiguracion As Integer
        Public Property ViewId As Integer
        Public Property OrderIndex As Integer
        Public Property CampoPadreRelacional As String = String.Empty

    End Class

End Namespace
