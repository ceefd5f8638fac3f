Namespace CRM.EntityObjects
    ''' <summary>A customer additional-info page.</summary>
    Public Class CLS_CustomerAdditionalInfo

        ''' <summary>
        ''' OneToOne is 0, so RelationType reads OneToOne until it is set.
        ''' </summary>
        Public Enum eRelationType
            OneToOne
            OneToMany
        End Enum

        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property ViewId As Integer
        ''' <summary>
        ''' PageName, PageDescription and RelationFieldName start as String.Empty rather than
        ''' Nothing on a new object.
        ''' </summary>
        Public Property PageName As String = String.Empty
        Public Property PageDescription As String = String.Empty
        Public Property RelationFieldName As String = String.Empty
        Public Property RelationType As eRelationType

    End Class
End Namespace
