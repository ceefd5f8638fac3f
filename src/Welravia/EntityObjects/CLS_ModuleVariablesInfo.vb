Namespace Welravia.EntityObjects

    ''' <summary>
    ''' A module variable (XIModuleVariables). Texts start empty: findBy filters on what differs from a new object.
    ''' </summary>
    Public Class CLS_ModuleVariablesInfo

        Public Property ModuleName As String = String.Empty
        Public Property VariableName As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property Type As String = String.Empty
        Public Property CreateDate As String = String.Empty
        Public Property Mode As String = String.Empty

    End Class

End Namespace
