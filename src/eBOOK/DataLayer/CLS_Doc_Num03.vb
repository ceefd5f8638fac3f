Namespace eBOOK.DataLayer

    ''' <summary>
    ''' A numeric template field: a row of Num03, keyed like DATO_GRL_01 by template, section and name.
    ''' </summary>
    Public Class CLS_Doc_Num03
        Inherits CLS_BaseTemplateField

        Public Property Coord_X As Integer
        Public Property Coord_Y As Integer
        Public Property Dato_Num As String = String.Empty
        Public Property Idx_Tab As Integer
        Public Property Letra As String = String.Empty
        Public Property Nom_Col As String = String.Empty
        Public Property Plantilla As Integer

        Public ReadOnly Property GetInsertScript As String
            Get
                Return "INSERT INTO Num03 (Cve_Doc, Tipo_Sec, Nombre, DefValue, EnvironmentVariable, Unico, DisplayFormat, FunctionInParameters, FunctionOutParameters, Coord_X, Coord_Y, Dato_Num, Idx_Tab, Letra, Nom_Col, Plantilla) VALUES (" &
                       m_Cve_Doc & ",'" & m_Tipo_Sec & "','" & ModFunciones.sqlEscape(m_Nombre) & "','" & ModFunciones.sqlEscape(CStr(m_DefValue)) & "'," &
                       m_EnvironmentVariable & ",'" & m_Unico & "','" & ModFunciones.sqlEscape(m_DisplayFormat) & "','" &
                       ModFunciones.sqlEscape(FunctionInParameters) & "','" & ModFunciones.sqlEscape(FunctionOutParameters) & "'," &
                       Coord_X & "," & Coord_Y & ",'" & ModFunciones.sqlEscape(Dato_Num) & "'," & Idx_Tab & ",'" & Letra & "','" & ModFunciones.sqlEscape(Nom_Col) & "'," & Plantilla & ")"
            End Get
        End Property

        ''' <summary>
        ''' The spreadsheet letter of a zero-based column, which a numeric field of a virtual book is read from: 0 is A, 25 is Z, 26 is AA.
        ''' </summary>
        Public Shared Function GetLetter(ByVal Column As Integer) As String
            Dim Letter As String = String.Empty
            Column += 1
            Do While Column > 0
                Letter = ChrW(AscW("A"c) + (Column - 1) Mod 26) & Letter
                Column = (Column - 1) \ 26
            Loop
            Return Letter
        End Function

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
