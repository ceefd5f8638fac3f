Namespace eBOOK.DataLayer

    Public Module ModEnums

        ''' <summary>
        ''' How the book layer sends a field: Texto and Clave as text, Numero as a number.
        ''' </summary>
        Public Enum FieldType
            Texto
            Numero
            Clave
            SiNo
            Fecha
        End Enum

        ''' <summary>
        ''' Generic column names of the master books; each value is the member's own name.
        ''' </summary>
        Public NotInheritable Class MasterFieldName
            Public Const masterInternalID_5 As String = "masterInternalID_5"
            Public Const masterInternalID_6 As String = "masterInternalID_6"
            Public Const masterInternalID_7 As String = "masterInternalID_7"
            Public Const masterInternalID_8 As String = "masterInternalID_8"
        End Class


        ' Columns of the payroll employee book eEmployee (CLS_EmployeeDAL): lAnn is column Ann
        ' (A17 the key), C_PROCnn column PROCnn.
        Public Const lA04 As String = "A04"
        Public Const lA09 As String = "A09"
        Public Const lA115 As String = "A115"
        Public Const lA15 As String = "A15"
        Public Const lA17 As String = "A17"
        Public Const lA19 As String = "A19"
        Public Const lA20 As String = "A20"
        Public Const lA22 As String = "A22"
        Public Const lA26 As String = "A26"
        Public Const lA29 As String = "A29"
        Public Const lA34 As String = "A34"
        Public Const lA39 As String = "A39"
        Public Const lA40 As String = "A40"
        Public Const lA41 As String = "A41"
        Public Const lA42 As String = "A42"
        Public Const lA47 As String = "A47"
        Public Const lA54 As String = "A54"
        Public Const lA56 As String = "A56"
        Public Const C_PROC2 As String = "PROC2"
        Public Const C_PROC7 As String = "PROC7"
        Public Const C_PROC15 As String = "PROC15"
        Public Const C_PROC16 As String = "PROC16"
        Public Const C_PROC18 As String = "PROC18"
        Public Const C_PROC21 As String = "PROC21"
        Public Const C_PROC22 As String = "PROC22"
        Public Const C_PROC25 As String = "PROC25"
        Public Const C_PROC29 As String = "PROC29"
        Public Const C_PROC33 As String = "PROC33"
        Public Const C_PROC34 As String = "PROC34"
        Public Const C_PROC38 As String = "PROC38"
        Public Const C_PROC39 As String = "PROC39"
        Public Const C_PROC40 As String = "PROC40"
        Public Const MSG_01 As String = "No se encontró la tabla del libro {0}."
        Public Const MSG_61 As String = "No se recibió el renglón del empleado."
        Public Const MSG_62 As String = "No se recibió el empleado."

    End Module

End Namespace
