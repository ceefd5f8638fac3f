' Holds one configuration record as plain auto-implemented properties, with no behaviour of its
' own.
Namespace eBOOK.DataLayer
Public Class CLS_DashBoardOperationConfig
    Property Id As Integer
    ''' <summary>
    ''' String properties start as empty strings, not Nothing, until a caller assigns otherwise.
    ''' </summary>
    Property Encabezado As String = String.Empty
    Property CNivelD As String = String.Empty
    Property Departamento As String = String.Empty
    Property Oper1 As String = String.Empty
    Property Oper2 As String = String.Empty
    Property Oper3 As String = String.Empty
    ''' <summary>
    ''' Unset value-type properties keep language defaults: False here, zero for the Integers.
    ''' </summary>
    Property Print_Row As Boolean
    Property C100 As String = String.Empty
    Property D100 As String = String.Empty
    Property nVar As Integer
    Property Renglon As Integer
    Property Anexo As String = String.Empty
    Property CampoCrystal1 As String = String.Empty
    Property CampoCrystal2 As String = String.Empty
    Property CampoCrystal3 As String = String.Empty
    Property CuentaContable As String = String.Empty
End Class
End Namespace
