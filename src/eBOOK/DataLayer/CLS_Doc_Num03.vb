Namespace eBOOK.DataLayer

    ''' <summary>
    ''' A numeric template field: a row of Num03, keyed like DATO_GRL_01 by template, section and name.
    ''' </summary>
    Public Class CLS_Doc_Num03
        Inherits CLS_BaseTemplateField

        Public ReadOnly Property GetInsertScript As String
            Get
                Return "INSERT INTO Num03 (Cve_Doc, Tipo_Sec, Nombre, DefValue, EnvironmentVariable, Unico, DisplayFormat, FunctionInParameters, FunctionOutParameters) VALUES (" &
                       m_Cve_Doc & ",'" & m_Tipo_Sec & "','" & ModFunciones.sqlEscape(m_Nombre) & "','" & ModFunciones.sqlEscape(CStr(m_DefValue)) & "'," &
                       m_EnvironmentVariable & ",'" & m_Unico & "','" & ModFunciones.sqlEscape(m_DisplayFormat) & "','" &
                       ModFunciones.sqlEscape(FunctionInParameters) & "','" & ModFunciones.sqlEscape(FunctionOutParameters) & "')"
            End Get
        End Property

        ''' <summary>
        ''' Rewrites the row of this template, section and name; byCheckaModule adds nothing here.
        ''' </summary>
        Public Function GetUpdateScript(ByVal TemplateId As Integer, ByVal SectionType As Char, ByVal FieldName As String, Optional ByVal byCheckaModule As Boolean = False) As String
            Return "UPDATE Num03 SET DefValue='" & ModFunciones.sqlEscape(CStr(m_DefValue)) & "', EnvironmentVariable=" & m_EnvironmentVariable &
                   ", Unico='" & m_Unico & "', DisplayFormat='" & ModFunciones.sqlEscape(m_DisplayFormat) & "', FunctionInParameters='" & ModFunciones.sqlEscape(FunctionInParameters) &
                   "', FunctionOutParameters='" & ModFunciones.sqlEscape(FunctionOutParameters) & "' WHERE Cve_Doc=" & TemplateId & " AND Tipo_Sec='" & SectionType &
                   "' AND Nombre='" & ModFunciones.sqlEscape(FieldName) & "';"
        End Function

    End Class

End Namespace
