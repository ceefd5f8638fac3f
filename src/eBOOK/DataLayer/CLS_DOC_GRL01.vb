Option Explicit On 
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA

Namespace eBOOK.DataLayer
''' <summary>
''' Maps one row of DATO_GRL_01, keyed by ID_Dato01, to a template field. Reads come from a row or
''' an id, and writes are built as SQL text and run through SqlHelper. Each property's initial value
''' also means "not set" to FindBy and SimpleHelp_FindBy, so changing a default changes which
''' searches can filter on that property.
''' </summary>
Public Class CLS_DOC_GRL01
    Inherits DataLayer.CLS_BaseTemplateField
    'Conexion a la base de datos
    Private _ConnectionString As String
    ''' <summary>
    ''' Base constructor. The other two constructors run it first, so the connection string and the
    ''' initial values below are in place before any row is read.
    ''' </summary>
    Public Sub New()
        ' Every instance starts on the global system connection, including those built by
        ' FindBy(Dato, ConnectionString). Point ConnectionString elsewhere before Update or Delete
        ' if the row came from another database.
        Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        ' These start as String.Empty rather than Nothing because the insert and update scripts
        ' pass CStr(m_DefValue) and m_DisplayFormat straight into the SQL text.
        Me.m_DefValue = String.Empty
        ' Find(DataRow) assigns DefValue and DisplayFormat with no blank check. After a load they
        ' hold the row's trimmed text, or '' for NULL. These initial values only matter for
        ' instances that are never loaded, such as those built for Insert or as search examples.
        Me.m_DisplayFormat = String.Empty
    End Sub 'New
    ''' <summary>
    ''' Loads the row with this ID_Dato01. When no row matches, no error is raised, and the instance
    ''' keeps its initial values with Id_Dato01 at 0.
    ''' </summary>
    Public Sub New(ByVal Id_Grl01 As Integer)
        ' Visual Basic accepts a call to another constructor only as the first statement, so the
        ' defaults and the connection are always set before the lookup. An id with no row, 0
        ' included, leaves Id_Dato01 at 0, and that is the only sign to the caller that nothing
        ' was found.
        Me.New()
        ' Find(Integer) reads through ConnectionString, which at this point is always the global
        ' system one set by New(), so this constructor cannot load from another database.
        Find(Id_Grl01)
    End Sub 'New
    ''' <summary>
    ''' Fills the instance from a row without querying. The row must carry every column that
    ''' Find(DataRow) reads, or indexing by name throws. A Nothing row fails with "No existen datos
    ''' para mostrar".
    ''' </summary>
    Public Sub New(ByVal Row As DataRow)
        ' Because the base constructor runs first, any column that Find(DataRow) skips keeps the
        ' value from its field initializer, never a value from an earlier instance. Skipped
        ' columns are NULL numbers and blank flags, plus a blank Llave, Oculto, SoloLectura or
        ' FuncionAutomatica.
        Me.New()
        ' If Find(Row) throws, for a Nothing row or for a conversion that fails midway, the
        ' exception leaves the constructor and no instance reaches the caller. A partly copied row
        ' is therefore never seen.
        Find(Row)
    End Sub 'New
    'Identificador de conexion a la base de datos
    Public Property ConnectionString() As String
        Get
            ' Insert(), Update(), Delete() and the id lookup use this value. The shared FindBy and
            ' SimpleHelp_FindBy do not read it.
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            ' Insert(String) and Update(String) take their own connection string and neither read
            ' nor change this value. Delete has no such overload and always uses what is stored
            ' here.
            _ConnectionString = Value
        End Set
    End Property
    ''' <summary>
    ''' Stays 0 until a row is loaded or the caller sets it. It selects the row that Update and
    ''' Delete touch. Insert returns the new identity but does not store it here.
    ''' </summary>
    Private _Id_Dato01 As Integer
    'Identificador de la llave primaria
    Public Property Id_Dato01() As Integer
        Get
            Return _Id_Dato01
        End Get
        Set(ByVal Value As Integer)
            ' Assigning an id to a fresh instance is enough to aim Update or Delete at that row
            ' without loading it. Update then writes this instance's current values, initial ones
            ' included, over every column its first statement sets.
            _Id_Dato01 = Value
        End Set
    End Property
    ''' <summary>
    ''' Every update script copies Dato_Gen to the other rows its second statement matches. A change
    ''' made here therefore spreads beyond this row on the next Update.
    ''' </summary>
    Private _Dato_Gen As String = String.Empty
    Public Property Dato_Gen() As String
        Get
            Return _Dato_Gen
        End Get
        Set(ByVal Value As String)
            _Dato_Gen = Value
        End Set
    End Property
    ''' <summary>
    ''' Single-character flags default to "0". Find(DataRow) replaces them only when the column text
    ''' is not blank, so a NULL or blank column reads back as "0" and is written as "0" on the next
    ''' save.
    ''' </summary>
    Private _F_Obs As Char = "0"
    ''' <summary>
    ''' As a Char, F_Obs holds exactly one character. Find(DataRow) keeps the first character of the
    ''' trimmed column text, and every script writes it between quotes as it stands.
    ''' </summary>
    Public Property F_Obs() As Char
        Get
            Return _F_Obs
        End Get
        Set(ByVal Value As Char)
            _F_Obs = Value
        End Set
    End Property
    Private _C_Dato As Integer
    ''' <summary>
    ''' C_Dato goes into the INSERT and into search conditions as a bare number. The update scripts
    ''' wrap it in quotes, as they do every numeric column, so the database has to convert that text
    ''' back to a number.
    ''' </summary>
    Public Property C_Dato() As Integer
        Get
            Return _C_Dato
        End Get
        Set(ByVal Value As Integer)
            _C_Dato = Value
        End Set
    End Property
    ''' <summary>
    ''' O_Dato is one of the values the second update statement copies to rows sharing Nombre and
    ''' Tipo_Sec, so every matched row ends up with the same O_Dato.
    ''' </summary>
    Private _O_Dato As Char = "0"
    Public Property O_Dato() As Char
        Get
            Return _O_Dato
        End Get
        Set(ByVal Value As Char)
            _O_Dato = Value
        End Set
    End Property
    ''' <summary>
    ''' Coord_X and Coord_Y are Short, so a stored value outside -32768 to 32767 makes CShort in
    ''' Find(DataRow) throw and the whole load fail. Both start at 0, which therefore cannot be used
    ''' as a search condition.
    ''' </summary>
    Private _Coord_X As Short
    Public Property Coord_X() As Short
        Get
            Return _Coord_X
        End Get
        Set(ByVal Value As Short)
            _Coord_X = Value
        End Set
    End Property
    Private _Coord_Y As Short
    Public Property Coord_Y() As Short
        Get
            Return _Coord_Y
        End Get
        Set(ByVal Value As Short)
            _Coord_Y = Value
        End Set
    End Property
    ''' <summary>
    ''' Longitud defaults to 50 and Width to 112. FindBy ignores any property equal to a fresh
    ''' instance's value, so a search cannot filter on Longitud = 50 or Width = 112.
    ''' </summary>
    Private _Longitud As Short = 50
    ''' <summary>
    ''' Longitud is copied by the second update statement. After an id-keyed Update, every row with
    ''' the same Nombre and Tipo_Sec carries this row's length, even if it had its own before.
    ''' </summary>
    Public Property Longitud() As Short
        Get
            Return _Longitud
        End Get
        Set(ByVal Value As Short)
            _Longitud = Value
        End Set
    End Property
    ''' <summary>
    ''' Idx_Tab stays per row because no copy statement touches it, so rows sharing Nombre can keep
    ''' different tab orders. It is also one of the seven columns SimpleHelp_FindBy reads.
    ''' </summary>
    Private _Idx_Tab As Short
    Public Property Idx_Tab() As Short
        Get
            Return _Idx_Tab
        End Get
        Set(ByVal Value As Short)
            _Idx_Tab = Value
        End Set
    End Property
    ''' <summary>
    ''' Width, like Coord_X and Coord_Y, stays per row because no copy statement sets it.
    ''' Find(DataRow) reads it with CShort, so the Short range limits what the column may hold.
    ''' </summary>
    Private _Width As Short = 112
    Public Property Width() As Short
        Get
            Return _Width
        End Get
        Set(ByVal Value As Short)
            _Width = Value
        End Set
    End Property
    'Campo oficial descripcion del dato Oficial
    Private _Nom_Col As String = String.Empty
    ''' <summary>
    ''' Nom_Col is not among the copied values. The template-keyed update overloads still choose
    ''' their target rows by it through the FieldName argument, so rows with the same Nombre but
    ''' another Nom_Col are not reached by those overloads.
    ''' </summary>
    Public Property Nom_Col() As String
        Get
            Return _Nom_Col
        End Get
        Set(ByVal Value As String)
            _Nom_Col = Value
        End Set
    End Property
    Private _Cmp_Padre As String = String.Empty
    'Nombre del campo padre del dato_plantilla
    Public Property Cmp_Padre() As String
        Get
            Return _Cmp_Padre
        End Get
        Set(ByVal Value As String)
            _Cmp_Padre = Value
        End Set
    End Property
    ''' <summary>
    ''' Cmp_Padre, Cmp_Filtro and Cmp_Binding are all copied to matching rows by every update
    ''' variant. The search compares them trimmed and case-insensitively against the fresh value ''.
    ''' An example whose Cmp_Filtro is only spaces therefore adds no condition, because its trimmed
    ''' form equals the empty default.
    ''' </summary>
    Private _Cmp_Filtro As String = String.Empty
    'Nombre del Campo Filtro para Combo de los dato_plantilla
    Public Property Cmp_Filtro() As String
        Get
            Return _Cmp_Filtro
        End Get
        Set(ByVal Value As String)
            _Cmp_Filtro = Value
        End Set
    End Property
    ''' <summary>
    ''' The id-keyed GetUpdateScript() never filters on Plantilla. Its copy statement reaches rows
    ''' with the same Nombre and Tipo_Sec in this template as well as in others. Only the
    ''' template-keyed overloads exclude the TemplateId they are given.
    ''' </summary>
    Private _Plantilla As Integer
    Public Property Plantilla() As Integer
        Get
            Return _Plantilla
        End Get
        Set(ByVal Value As Integer)
            _Plantilla = Value
        End Set
    End Property
    Private _Cmp_Binding As String = String.Empty
    Public Property Cmp_Binding() As String
        Get
            Return _Cmp_Binding
        End Get
        Set(ByVal Value As String)
            _Cmp_Binding = Value
        End Set
    End Property
    ''' <summary>
    ''' Oculto, SoloLectura and FuncionAutomatica copy this value when the instance is built, so all
    ''' four start as "Nombre". Find(DataRow) keeps "Nombre" when the column is blank, and the next
    ''' save writes it back to the table.
    ''' </summary>
    Private _Llave As String = "Nombre"
    Public Property Llave() As String
        Get
            Return _Llave
        End Get
        Set(ByVal Value As String)
            _Llave = Value
        End Set
    End Property
    ''' <summary>
    ''' Tab_Bng is an Integer copied to matching rows. Its initial value is 0, so a search cannot
    ''' ask for Tab_Bng = 0.
    ''' </summary>
    Private _Tab_Bng As Integer
    Public Property Tab_Bng() As Integer
        Get
            Return _Tab_Bng
        End Get
        Set(ByVal Value As Integer)
            _Tab_Bng = Value
        End Set
    End Property
    ''' <summary>
    ''' Field initializers run in declaration order, so this reads "Nombre" only because _Llave is
    ''' declared above. Declaring _Oculto before _Llave would copy Nothing.
    ''' </summary>
    Private _Oculto As String = Llave
    'Campo Oficial Tabla Instructivo
    Public Property Oculto() As String
        Get
            ' Oculto shares Llave's initial value. Unlike Llave, the update scripts do not copy it
            ' to other rows, so each row keeps its own Oculto.
            Return _Oculto
        End Get
        Set(ByVal Value As String)
            _Oculto = Value
        End Set
    End Property
    'Campo Checka Actualiza
    Private _ActualizaChecka As String = "No"
    ''' <summary>
    ''' Holds text, not a Boolean. It is "No" by default, and "True" (CStr(True)) after loading a
    ''' row whose column reads TRUE in any letter case. Any other stored text, such as "Si" or "1",
    ''' loads as "No". Only the insert script writes this column; the update scripts leave it as
    ''' stored.
    ''' </summary>
    Public Property ActualizaChecka() As String
        Get
            ' The byCheckaModule overload of GetUpdateScript skips rows whose stored text, trimmed
            ' and uppercased, is TRUE. Inserting an instance after it loaded such a row writes
            ' 'True', so the new row keeps that protection. A fresh instance writes 'No', and its
            ' row stays open to those updates.
            Return _ActualizaChecka
        End Get
        Set(ByVal Value As String)
            ' Any text is accepted here. Only text that reads TRUE after trimming and uppercasing
            ' counts as set, both on load and in the byCheckaModule filter. A value such as ' yes
            ' ' therefore behaves like 'No'.
            _ActualizaChecka = Value
        End Set
    End Property
    Private _Multiple As Char = "0"
    ''' <summary>
    ''' Multiple is read by SimpleHelp_FindBy as well as by Find(DataRow), and every update script
    ''' copies it to matching rows.
    ''' </summary>
    Public Property Multiple() As Char
        Get
            Return _Multiple
        End Get
        Set(ByVal Value As Char)
            _Multiple = Value
        End Set
    End Property
    ''' <summary>
    ''' Same dependency on _Llave being declared first as _Oculto.
    ''' </summary>
    Private _SoloLectura As String = Llave
    'Campo Oficial Tabla Instructivo
    Public Property SoloLectura() As String
        Get
            Return _SoloLectura
        End Get
        Set(ByVal Value As String)
            _SoloLectura = Value
        End Set
    End Property
    ''' <summary>
    ''' CmpBase stays per row. The insert and the row statements write it, but no copy statement
    ''' includes it.
    ''' </summary>
    Private _CmpBase As Char = "0"
    Public Property CmpBase() As Char
        Get
            Return _CmpBase
        End Get
        Set(ByVal Value As Char)
            _CmpBase = Value
        End Set
    End Property
    Private _Rel_Def As Char = "0"
    Public Property Rel_Def() As Char
        Get
            Return _Rel_Def
        End Get
        Set(ByVal Value As Char)
            _Rel_Def = Value
        End Set
    End Property
    ''' <summary>
    ''' Documentacion, ValidacionEsp and FuncionEsp are assigned on every load with no blank check.
    ''' A NULL column becomes '' and is written back as '' on the next save. All three are copied to
    ''' rows matched by the copy statements, and a search matches them only on their whole stored
    ''' text.
    ''' </summary>
    Private _Documentacion As String = String.Empty
    Public Property Documentacion() As String
        Get
            Return _Documentacion
        End Get
        Set(ByVal Value As String)
            _Documentacion = Value
        End Set
    End Property
    'Campo Implementación
    Private _ValidacionEsp As String = String.Empty
    Public Property ValidacionEsp() As String
        Get
            Return _ValidacionEsp
        End Get
        Set(ByVal Value As String)
            _ValidacionEsp = Value
        End Set
    End Property

    Private _FuncionEsp As String = String.Empty
    Public Property FuncionEsp() As String
        Get
            Return _FuncionEsp
        End Get
        Set(ByVal Value As String)
            _FuncionEsp = Value
        End Set
    End Property
    ''' <summary>
    ''' Same dependency on _Llave being declared first as _Oculto.
    ''' </summary>
    Private _FuncionAutomatica As String = Llave
    ''' <summary>
    ''' Unlike Oculto and SoloLectura, FuncionAutomatica is copied to matching rows. The initial
    ''' 'Nombre' of a fresh instance used with Update therefore spreads to those rows too.
    ''' </summary>
    Public Property FuncionAutomatica() As String
        Get
            Return _FuncionAutomatica
        End Get
        Set(ByVal Value As String)
            _FuncionAutomatica = Value
        End Set
    End Property
    ''' <summary>
    ''' HourType and Multilinea are written and searched as 1 or 0 and read back with CBool, so a
    ''' numeric column holding any non-zero value loads as True.
    ''' </summary>
    Private _HourType As Boolean = False
    Public Property HourType() As Boolean
        Get
            Return _HourType
        End Get
        Set(ByVal Value As Boolean)
            _HourType = Value
        End Set
    End Property
    ''' <summary>
    ''' Multilinea has no initializer, but a Boolean field starts as False. That is the same value
    ''' the search treats as unset, so only True can be searched for.
    ''' </summary>
    Private _Multilinea As Boolean
    Public Property Multilinea() As Boolean
        Get
            Return _Multilinea
        End Get
        Set(ByVal Value As Boolean)
            _Multilinea = Value
        End Set
    End Property
    'Configure Index order
    Private _Page_Index As Integer
    ''' <summary>
    ''' Page_Index stays per row: the row statements write it and the copy statements do not. Its
    ''' initial 0 cannot be searched for.
    ''' </summary>
    Public Property Page_Index() As Integer
        Get
            Return _Page_Index
        End Get
        Set(ByVal Value As Integer)
            _Page_Index = Value
        End Set
    End Property
    ''' <summary>
    ''' Field_is_Email is a Short written and searched as a number. Unlike HourType and Multilinea,
    ''' a non-zero value is kept as it is rather than folded to 1. It is copied to matching rows.
    ''' </summary>
    Private _Field_is_Email As Short
    Public Property Field_is_Email() As Short
        Get
            Return _Field_is_Email
        End Get
        Set(ByVal Value As Short)
            _Field_is_Email = Value
        End Set
    End Property

    ''' <summary>
    ''' The VALUES list follows the column list position by position: 39 columns, with ID_Dato01
    ''' left out so the database assigns it. A new column must go at the same position on both
    ''' sides, or values land in the wrong columns. Text values pass through ModFunciones.sqlEscape.
    ''' Numbers, Chars and the 1/0 booleans are concatenated as they are.
    ''' </summary>
    Protected Friend Overridable Function GetInsertScript() As String
        Try
            ' Insert always builds its SQL here, so a subclass overriding this changes what Insert
            ' runs.
            Return "INSERT INTO DATO_GRL_01 (" & _
             "Cve_Doc" & _
             ",Dato_Gen" & _
             ",F_Obs" & _
             ",C_Dato" & _
             ",O_Dato" & _
             ",Coord_X" & _
             ",Coord_Y" & _
             ",Tipo_Sec" & _
             ",Longitud" & _
             ",Idx_Tab" & _
             ",Width" & _
             ",Nom_Col" & _
             ",Cmp_Padre" & _
             ",Cmp_Filtro" & _
             ",Plantilla" & _
             ",Cmp_Binding" & _
             ",Llave" & _
             ",Tab_Bng" & _
             ",Oculto" & _
             ",Unico" & _
             ",Multiple" & _
             ",SoloLectura" & _
             ",CmpBase" & _
             ",Rel_Def" & _
             ",Nombre" & _
             ",Documentacion" & _
             ",ValidacionEsp" & _
             ",FuncionEsp" & _
             ",FuncionAutomatica" & _
             ",DefValue" & _
             ",HourType" & _
             ",Multilinea" & _
             ",Field_is_Email" & _
             ",Page_Index" & _
             ",EnvironmentVariable" & _
             ",DisplayFormat" & _
             ",ActualizaChecka" & _
             ",FunctionInParameters" & _
             ",FunctionOutParameters" & _
             ") VALUES (" & _
             m_Cve_Doc & _
             ",'" & ModFunciones.sqlEscape(Dato_Gen) & "'" & _
             ",'" & F_Obs & "'" & _
             "," & C_Dato & _
             ",'" & O_Dato & "'" & _
             "," & Coord_X & _
             "," & Coord_Y & _
             ",'" & m_Tipo_Sec & "'" & _
             "," & Longitud & _
             "," & Idx_Tab & _
             "," & Width & _
             ",'" & ModFunciones.sqlEscape(Nom_Col) & "'" & _
             ",'" & ModFunciones.sqlEscape(Cmp_Padre) & "'" & _
             ",'" & ModFunciones.sqlEscape(Cmp_Filtro) & "'" & _
             "," & Plantilla & _
             ",'" & ModFunciones.sqlEscape(Cmp_Binding) & "'" & _
             ",'" & ModFunciones.sqlEscape(Llave) & "'" & _
             "," & Tab_Bng & _
             ",'" & ModFunciones.sqlEscape(Oculto) & "'" & _
             ",'" & m_Unico & "'" & _
             ",'" & Multiple & "'" & _
             ",'" & ModFunciones.sqlEscape(SoloLectura) & "'" & _
             ",'" & CmpBase & "'" & _
             ",'" & Rel_Def & "'" & _
             ",'" & ModFunciones.sqlEscape(m_Nombre) & "'" & _
            ",'" & ModFunciones.sqlEscape(Documentacion) & "'" & _
            ",'" & ModFunciones.sqlEscape(ValidacionEsp) & "'" & _
            ",'" & ModFunciones.sqlEscape(FuncionEsp) & "'" & _
            ",'" & ModFunciones.sqlEscape(FuncionAutomatica) & "'" & _
            ",'" & ModFunciones.sqlEscape(CStr(m_DefValue)) & "'" & _
            "," & IIf(HourType = True, 1, 0) & _
            "," & IIf(Multilinea = True, 1, 0) & _
            "," & Field_is_Email & _
            "," & Page_Index & _
            "," & m_EnvironmentVariable & _
            ",'" & ModFunciones.sqlEscape(m_DisplayFormat) & "'" & _
            ",'" & ModFunciones.sqlEscape(ActualizaChecka) & "'" & _
            ",'" & ModFunciones.sqlEscape(FunctionInParameters) & "'" & _
            ",'" & ModFunciones.sqlEscape(FunctionOutParameters) & "'" & _
             ") "

        Catch ex As Exception
            ' Every method in this class reports failure the same way. It writes the message to
            ' the console and throws a plain Exception whose message starts with the method's full
            ' name. Callers therefore see Exception rather than the provider's type, and the
            ' original error survives only as text.
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.GetInsertScript:{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function

    ''' <summary>
    ''' Inserts through ConnectionString and returns the new ID_Dato01.
    ''' </summary>
    Public Function Insert() As Integer
        ' Passing ConnectionString keeps both overloads on one path. An error is therefore
        ' reported under the Insert(String) label even when this overload was called.
        Return Me.Insert(Me.ConnectionString)
    End Function

    ''' <summary>
    ''' The instance's own ConnectionString is neither read nor changed here, so a later Update() or
    ''' Delete() still goes to the stored connection, not to ConnString. For example, an instance
    ''' inserted with Insert(other) might get 42. Delete() after setting Id_Dato01 = 42 would then
    ''' look for id 42 in the global database.
    ''' </summary>
    Public Function Insert(ByVal ConnString As String) As Integer
        Try
            ' The trailing SELECT @@IDENTITY supplies the value ExecuteScalar returns, which is
            ' the identity generated by this insert. Assign it to Id_Dato01 before calling Update
            ' or Delete on this instance.
            Return CInt(SqlHelper.ExecuteScalar(String.Format("{0};SELECT @@IDENTITY;", GetInsertScript()), ConnString))
        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.Insert(String):{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function

    Public Function GetUpdateScript() As String
        Try
            ' Cve_Doc, F_Obs, Coord_X, Coord_Y, Idx_Tab, Width, Nom_Col, Plantilla, Oculto,
            ' SoloLectura, CmpBase, Nombre, DefValue, Page_Index, EnvironmentVariable and
            ' DisplayFormat are not copied to the other rows, so those stay per row. The copy
            ' matches on the in-memory Nombre, so after renaming a field it reaches rows that
            ' already carry the new name, not those with the old one.
            Return "UPDATE DATO_GRL_01 SET" & _
            " Cve_Doc=" & m_Cve_Doc & _
            ",Dato_Gen='" & ModFunciones.sqlEscape(Dato_Gen) & "'" & _
            ",F_Obs='" & F_Obs & "'" & _
            ",C_Dato='" & C_Dato & "'" & _
            ",O_Dato='" & O_Dato & "'" & _
            ",Coord_X='" & Coord_X & "'" & _
            ",Coord_Y='" & Coord_Y & "'" & _
            ",Tipo_Sec='" & m_Tipo_Sec & "'" & _
            ",Longitud='" & Longitud & "'" & _
            ",Idx_Tab='" & Idx_Tab & "'" & _
            ",Width='" & Width & "'" & _
            ",Nom_Col='" & ModFunciones.sqlEscape(Nom_Col) & "'" & _
            ",Cmp_Padre='" & ModFunciones.sqlEscape(Cmp_Padre) & "'" & _
            ",Cmp_Filtro='" & ModFunciones.sqlEscape(Cmp_Filtro) & "'" & _
            ",Plantilla='" & Plantilla & "'" & _
            ",Cmp_Binding='" & ModFunciones.sqlEscape(Cmp_Binding) & "'" & _
            ",Llave='" & ModFunciones.sqlEscape(Llave) & "'" & _
            ",Tab_Bng='" & Tab_Bng & "'" & _
            ",Oculto='" & ModFunciones.sqlEscape(Oculto) & "'" & _
            ",Unico='" & m_Unico & "'" & _
            ",Multiple='" & Multiple & "'" & _
            ",SoloLectura='" & ModFunciones.sqlEscape(SoloLectura) & "'" & _
            ",CmpBase='" & CmpBase & "'" & _
            ",Rel_Def='" & Rel_Def & "'" & _
            ",Nombre='" & ModFunciones.sqlEscape(m_Nombre) & "'" & _
            ",Documentacion='" & ModFunciones.sqlEscape(Documentacion) & "'" & _
            ",ValidacionEsp='" & ModFunciones.sqlEscape(ValidacionEsp) & "'" & _
            ",FuncionEsp='" & ModFunciones.sqlEscape(FuncionEsp) & "'" & _
            ",FuncionAutomatica='" & ModFunciones.sqlEscape(FuncionAutomatica) & "'" & _
            ",DefValue='" & ModFunciones.sqlEscape(CStr(m_DefValue)) & "'" & _
            ",HourType='" & IIf(HourType = True, 1, 0) & "'" & _
            ",Multilinea='" & IIf(Multilinea = True, 1, 0) & "'" & _
            ",Field_is_Email='" & Field_is_Email & "'" & _
            ",Page_Index='" & Page_Index & "'" & _
            ",EnvironmentVariable='" & m_EnvironmentVariable & "'" & _
            ",DisplayFormat='" & ModFunciones.sqlEscape(m_DisplayFormat) & "'" & _
            ",FunctionInParameters='" & ModFunciones.sqlEscape(FunctionInParameters) & "'" & _
            ",FunctionOutParameters='" & ModFunciones.sqlEscape(FunctionOutParameters) & "'" & _
            " WHERE ID_Dato01=" & Id_Dato01 & ";SELECT @@ROWCOUNT;" & vbCrLf & _
            "UPDATE DATO_GRL_01 SET Dato_Gen='" & ModFunciones.sqlEscape(Dato_Gen) & "'" & _
            ",Longitud='" & Longitud & "'" & _
            ",O_Dato='" & O_Dato & "'" & _
            ",C_Dato='" & C_Dato & "'" & _
            ",Cmp_Padre='" & ModFunciones.sqlEscape(Cmp_Padre) & "'" & _
            ",Cmp_Filtro='" & ModFunciones.sqlEscape(Cmp_Filtro) & "'" & _
            ",Cmp_Binding='" & ModFunciones.sqlEscape(Cmp_Binding) & "'" & _
            ",Llave='" & ModFunciones.sqlEscape(Llave) & "'" & _
            ",Tab_Bng='" & Tab_Bng & "'" & _
            ",Unico='" & m_Unico & "'" & _
            ",Multiple='" & Multiple & "'" & _
            ",Rel_Def='" & Rel_Def & "'" & _
            ",Documentacion='" & ModFunciones.sqlEscape(Documentacion) & "'" & _
            ",ValidacionEsp='" & ModFunciones.sqlEscape(ValidacionEsp) & "'" & _
            ",FuncionEsp='" & ModFunciones.sqlEscape(FuncionEsp) & "'" & _
            ",FuncionAutomatica='" & ModFunciones.sqlEscape(FuncionAutomatica) & "'" & _
            ",HourType='" & IIf(HourType = True, 1, 0) & "'" & _
            ",Multilinea='" & IIf(Multilinea = True, 1, 0) & "'" & _
            ",Field_is_Email='" & Field_is_Email & "'" & _
            ",FunctionInParameters='" & ModFunciones.sqlEscape(FunctionInParameters) & "'" & _
            ",FunctionOutParameters='" & ModFunciones.sqlEscape(FunctionOutParameters) & "'" & _
            " WHERE Nombre='" & ModFunciones.sqlEscape(m_Nombre) & "'" & _
            " AND Tipo_Sec='" & m_Tipo_Sec & "'" & _
            " AND ID_Dato01<>" & Id_Dato01 & ";" & vbCrLf

        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.GetUpdateScript():{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function

    ''' <summary>
    ''' Variant keyed by template, section and column name rather than by id. The first statement
    ''' rewrites the rows with Plantilla = TemplateId, Tipo_Sec = SectionType and Nom_Col =
    ''' FieldName. The second copies the shared settings, including DefValue, to rows with the same
    ''' Nombre and Nom_Col in every other template. No row count is selected, and
    ''' EnvironmentVariable and ActualizaChecka are left as stored.
    ''' </summary>
    Public Function GetUpdateScript(ByVal TemplateId As Integer, ByVal SectionType As String, ByVal FieldName As String) As String
        ' Nothing here uses Id_Dato01, so the instance need not have been loaded; only its
        ' property values and the three arguments matter. For example, TemplateId 3, SectionType
        ' 'A' and FieldName 'Edad' rewrite the rows with Plantilla=3, Tipo_Sec='A' and
        ' Nom_Col='Edad'. The copy then reaches rows with this Nombre and Nom_Col 'Edad' whose
        ' Plantilla is not 3.
        Try
            ' The copy requires both Tipo_Sec = m_Tipo_Sec and Tipo_Sec = SectionType, so it
            ' changes nothing when the two differ. The first statement also sets Plantilla,
            ' Tipo_Sec and Nom_Col from the properties. A row can therefore leave the key it was
            ' found by when these differ from the arguments.
            Return "UPDATE DATO_GRL_01 SET" & _
            " Cve_Doc=" & m_Cve_Doc & _
            ",Dato_Gen='" & ModFunciones.sqlEscape(Dato_Gen) & "'" & _
            ",F_Obs='" & F_Obs & "'" & _
            ",C_Dato='" & C_Dato & "'" & _
            ",O_Dato='" & O_Dato & "'" & _
            ",Coord_X='" & Coord_X & "'" & _
            ",Coord_Y='" & Coord_Y & "'" & _
            ",Tipo_Sec='" & m_Tipo_Sec & "'" & _
            ",Longitud='" & Longitud & "'" & _
            ",Idx_Tab='" & Idx_Tab & "'" & _
            ",Width='" & Width & "'" & _
            ",Nom_Col='" & ModFunciones.sqlEscape(Nom_Col) & "'" & _
            ",Cmp_Padre='" & ModFunciones.sqlEscape(Cmp_Padre) & "'" & _
            ",Cmp_Filtro='" & ModFunciones.sqlEscape(Cmp_Filtro) & "'" & _
            ",Plantilla='" & Plantilla & "'" & _
            ",Cmp_Binding='" & ModFunciones.sqlEscape(Cmp_Binding) & "'" & _
            ",Llave='" & ModFunciones.sqlEscape(Llave) & "'" & _
            ",Tab_Bng='" & Tab_Bng & "'" & _
            ",Oculto='" & ModFunciones.sqlEscape(Oculto) & "'" & _
            ",Unico='" & m_Unico & "'" & _
            ",Multiple='" & Multiple & "'" & _
            ",SoloLectura='" & ModFunciones.sqlEscape(SoloLectura) & "'" & _
            ",CmpBase='" & CmpBase & "'" & _
            ",Rel_Def='" & Rel_Def & "'" & _
            ",Nombre='" & ModFunciones.sqlEscape(m_Nombre) & "'" & _
            ",Documentacion='" & ModFunciones.sqlEscape(Documentacion) & "'" & _
            ",ValidacionEsp='" & ModFunciones.sqlEscape(ValidacionEsp) & "'" & _
            ",FuncionEsp='" & ModFunciones.sqlEscape(FuncionEsp) & "'" & _
            ",FuncionAutomatica='" & ModFunciones.sqlEscape(FuncionAutomatica) & "'" & _
            ",DefValue='" & ModFunciones.sqlEscape(CStr(m_DefValue)) & "'" & _
            ",HourType='" & IIf(HourType = True, 1, 0) & "'" & _
            ",Multilinea='" & IIf(Multilinea = True, 1, 0) & "'" & _
            ",Field_is_Email='" & Field_is_Email & "'" & _
            ",Page_Index='" & Page_Index & "'" & _
            ",DisplayFormat='" & ModFunciones.sqlEscape(m_DisplayFormat) & "'" & _
            ",FunctionInParameters='" & ModFunciones.sqlEscape(FunctionInParameters) & "'" & _
            ",FunctionOutParameters='" & ModFunciones.sqlEscape(FunctionOutParameters) & "'" & _
            " WHERE Plantilla=" & TemplateId & " AND Tipo_Sec='" & ModFunciones.sqlEscape(SectionType) & "' AND Nom_Col='" & ModFunciones.sqlEscape(FieldName) & "';" & vbCrLf & _
            "UPDATE DATO_GRL_01 SET Dato_Gen='" & ModFunciones.sqlEscape(Dato_Gen) & "'" & _
            ",Longitud='" & Longitud & "'" & _
            ",O_Dato='" & O_Dato & "'" & _
            ",C_Dato='" & C_Dato & "'" & _
            ",Cmp_Padre='" & ModFunciones.sqlEscape(Cmp_Padre) & "'" & _
            ",Cmp_Filtro='" & ModFunciones.sqlEscape(Cmp_Filtro) & "'" & _
            ",Cmp_Binding='" & ModFunciones.sqlEscape(Cmp_Binding) & "'" & _
            ",Llave='" & ModFunciones.sqlEscape(Llave) & "'" & _
            ",Tab_Bng='" & Tab_Bng & "'" & _
            ",Unico='" & m_Unico & "'" & _
            ",Multiple='" & Multiple & "'" & _
            ",Rel_Def='" & Rel_Def & "'" & _
            ",Documentacion='" & ModFunciones.sqlEscape(Documentacion) & "'" & _
            ",ValidacionEsp='" & ModFunciones.sqlEscape(ValidacionEsp) & "'" & _
            ",FuncionEsp='" & ModFunciones.sqlEscape(FuncionEsp) & "'" & _
            ",FuncionAutomatica='" & ModFunciones.sqlEscape(FuncionAutomatica) & "'" & _
            ",DefValue='" & ModFunciones.sqlEscape(CStr(m_DefValue)) & "'" & _
            ",HourType='" & IIf(HourType = True, 1, 0) & "'" & _
            ",Multilinea='" & IIf(Multilinea = True, 1, 0) & "'" & _
            ",Field_is_Email='" & Field_is_Email & "'" & _
            ",FunctionInParameters='" & ModFunciones.sqlEscape(FunctionInParameters) & "'" & _
            ",FunctionOutParameters='" & ModFunciones.sqlEscape(FunctionOutParameters) & "'" & _
            " WHERE Nombre='" & ModFunciones.sqlEscape(m_Nombre) & "'" & _
            " AND Tipo_Sec='" & m_Tipo_Sec & "'" & _
            " AND Plantilla<>" & TemplateId & " AND Tipo_Sec='" & ModFunciones.sqlEscape(SectionType) & "' AND Nom_Col='" & ModFunciones.sqlEscape(FieldName) & "';" & vbCrLf

        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.GetUpdateScript():{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function

    Public Function GetUpdateScript(ByVal TemplateId As Integer, ByVal SectionType As String, ByVal FieldName As String, ByVal byCheckaModule As Boolean) As String
        Try
            ' IIf returns an Object and evaluates both branches, which is harmless here because
            ' both branches are constant strings. The & operator turns the chosen branch into
            ' text.
            Return "UPDATE DATO_GRL_01 SET" & _
            " Cve_Doc=" & m_Cve_Doc & _
            ",Dato_Gen='" & ModFunciones.sqlEscape(Dato_Gen) & "'" & _
            ",F_Obs='" & F_Obs & "'" & _
            ",C_Dato='" & C_Dato & "'" & _
            ",O_Dato='" & O_Dato & "'" & _
            ",Coord_X='" & Coord_X & "'" & _
            ",Coord_Y='" & Coord_Y & "'" & _
            ",Tipo_Sec='" & m_Tipo_Sec & "'" & _
            ",Longitud='" & Longitud & "'" & _
            ",Idx_Tab='" & Idx_Tab & "'" & _
            ",Width='" & Width & "'" & _
            ",Nom_Col='" & ModFunciones.sqlEscape(Nom_Col) & "'" & _
            ",Cmp_Padre='" & ModFunciones.sqlEscape(Cmp_Padre) & "'" & _
            ",Cmp_Filtro='" & ModFunciones.sqlEscape(Cmp_Filtro) & "'" & _
            ",Plantilla='" & Plantilla & "'" & _
            ",Cmp_Binding='" & ModFunciones.sqlEscape(Cmp_Binding) & "'" & _
            ",Llave='" & ModFunciones.sqlEscape(Llave) & "'" & _
            ",Tab_Bng='" & Tab_Bng & "'" & _
            ",Oculto='" & ModFunciones.sqlEscape(Oculto) & "'" & _
            ",Unico='" & m_Unico & "'" & _
            ",Multiple='" & Multiple & "'" & _
            ",SoloLectura='" & ModFunciones.sqlEscape(SoloLectura) & "'" & _
            ",CmpBase='" & CmpBase & "'" & _
            ",Rel_Def='" & Rel_Def & "'" & _
            ",Nombre='" & ModFunciones.sqlEscape(m_Nombre) & "'" & _
            ",Documentacion='" & ModFunciones.sqlEscape(Documentacion) & "'" & _
            ",ValidacionEsp='" & ModFunciones.sqlEscape(ValidacionEsp) & "'" & _
            ",FuncionEsp='" & ModFunciones.sqlEscape(FuncionEsp) & "'" & _
            ",FuncionAutomatica='" & ModFunciones.sqlEscape(FuncionAutomatica) & "'" & _
            ",DefValue='" & ModFunciones.sqlEscape(CStr(m_DefValue)) & "'" & _
            ",HourType='" & IIf(HourType = True, 1, 0) & "'" & _
            ",Multilinea='" & IIf(Multilinea = True, 1, 0) & "'" & _
            ",Field_is_Email='" & Field_is_Email & "'" & _
            ",Page_Index='" & Page_Index & "'" & _
            ",DisplayFormat='" & ModFunciones.sqlEscape(m_DisplayFormat) & "'" & _
            ",FunctionInParameters='" & ModFunciones.sqlEscape(FunctionInParameters) & "'" & _
            ",FunctionOutParameters='" & ModFunciones.sqlEscape(FunctionOutParameters) & "'" & _
            " WHERE Plantilla=" & TemplateId & " AND Tipo_Sec='" & ModFunciones.sqlEscape(SectionType) & "' AND Nom_Col='" & ModFunciones.sqlEscape(FieldName) & "'" & _
            IIf(byCheckaModule, " AND (ActualizaChecka IS Null OR UPPER(LTRIM(RTRIM(ActualizaChecka)))<>'TRUE')", "") & ";SELECT @@ROWCOUNT;" & vbCrLf & _
            "UPDATE DATO_GRL_01 SET Dato_Gen='" & ModFunciones.sqlEscape(Dato_Gen) & "'" & _
            ",Longitud='" & Longitud & "'" & _
            ",O_Dato='" & O_Dato & "'" & _
            ",C_Dato='" & C_Dato & "'" & _
            ",Cmp_Padre='" & ModFunciones.sqlEscape(Cmp_Padre) & "'" & _
            ",Cmp_Filtro='" & ModFunciones.sqlEscape(Cmp_Filtro) & "'" & _
            ",Cmp_Binding='" & ModFunciones.sqlEscape(Cmp_Binding) & "'" & _
            ",Llave='" & ModFunciones.sqlEscape(Llave) & "'" & _
            ",Tab_Bng='" & Tab_Bng & "'" & _
            ",Unico='" & m_Unico & "'" & _
            ",Multiple='" & Multiple & "'" & _
            ",Rel_Def='" & Rel_Def & "'" & _
            ",Documentacion='" & ModFunciones.sqlEscape(Documentacion) & "'" & _
            ",ValidacionEsp='" & ModFunciones.sqlEscape(ValidacionEsp) & "'" & _
            ",FuncionEsp='" & ModFunciones.sqlEscape(FuncionEsp) & "'" & _
            ",FuncionAutomatica='" & ModFunciones.sqlEscape(FuncionAutomatica) & "'" & _
            ",DefValue='" & ModFunciones.sqlEscape(CStr(m_DefValue)) & "'" & _
            ",HourType='" & IIf(HourType = True, 1, 0) & "'" & _
            ",Multilinea='" & IIf(Multilinea = True, 1, 0) & "'" & _
            ",Field_is_Email='" & Field_is_Email & "'" & _
            ",FunctionInParameters='" & ModFunciones.sqlEscape(FunctionInParameters) & "'" & _
            ",FunctionOutParameters='" & ModFunciones.sqlEscape(FunctionOutParameters) & "'" & _
            " WHERE Nombre='" & ModFunciones.sqlEscape(m_Nombre) & "'" & _
            " AND Tipo_Sec='" & m_Tipo_Sec & "'" & _
            " AND Plantilla<>" & TemplateId & " AND Tipo_Sec='" & ModFunciones.sqlEscape(SectionType) & "' AND Nom_Col='" & ModFunciones.sqlEscape(FieldName) & "'" & _
            IIf(byCheckaModule, " AND (ActualizaChecka IS Null OR UPPER(LTRIM(RTRIM(ActualizaChecka)))<>'TRUE')", "") & ";" & vbCrLf

        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.GetUpdateScript():{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function

    ''' <summary>
    ''' Runs GetUpdateScript() on ConnectionString. With Id_Dato01 still 0, the first statement
    ''' matches no row. The second still rewrites every row with this Nombre and Tipo_Sec whose id
    ''' is not 0.
    ''' </summary>
    Public Function Update() As Integer
        ' ConnectionString is read at the moment of the call, so a change made after loading takes
        ' effect here. Update(String) leaves that property as it is.
        Return Me.Update(Me.ConnectionString)
    End Function

    Public Function Update(ByVal ConnString As String) As Integer
        Try
            ' ExecuteScalar returns the first value of the first result. That is the @@ROWCOUNT
            ' taken right after the row update: the number of rows with this id that changed, and
            ' 0 when none exists. Rows changed in other templates are not counted.
            Return CInt(SqlHelper.ExecuteScalar(GetUpdateScript() & ";SELECT @@ROWCOUNT;", ConnString))
        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.Update(String):{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function

    ''' <summary>
    ''' Delete leaves every field as it was, Id_Dato01 included. Insert() on the same instance
    ''' afterwards adds the row again under a new id, returned but not stored. Update() would match
    ''' no row in its first statement and return 0, while its copy statement still rewrites rows
    ''' sharing Nombre and Tipo_Sec.
    ''' </summary>
    Public Function Delete() As Integer
        Try
            ' Deletes only this row, by Id_Dato01, and returns the number of rows removed, 0 when
            ' the id is not found. The same field in other templates is not touched.
            Return CInt(SqlHelper.ExecuteScalar(String.Format("DELETE FROM DATO_GRL_01 WHERE ID_Dato01={0};SELECT @@ROWCOUNT;", Id_Dato01), ConnectionString))
        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.Delete():{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function

    ''' <summary>
    ''' Loads by id through ConnectionString. An id with no row leaves the instance unchanged rather
    ''' than failing.
    ''' </summary>
    Private Sub Find(ByVal s As Integer)
        Try
            ' This column list must cover every name Find(DataRow) indexes; a name missing here
            ' makes that indexing throw. The id is concatenated as a number, so it needs no
            ' quotes.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT ID_Dato01,Cve_Doc,Dato_Gen,F_Obs,C_Dato,O_Dato,Cve_Doc,Coord_X,Coord_Y,Tipo_Sec,Longitud,Idx_Tab,Width,Nom_Col,Cmp_Padre,Cmp_Filtro,Plantilla,Cmp_Binding,Llave,Tab_Bng,Oculto,Unico,Multiple,Nombre,Rel_Def,Documentacion,ValidacionEsp,FuncionEsp,FuncionAutomatica,DefValue,HourType,Multilinea,Field_is_Email,Page_Index,EnvironmentVariable,DisplayFormat,SoloLectura,CmpBase,ActualizaChecka,FunctionInParameters,FunctionOutParameters FROM DATO_GRL_01 WHERE ID_Dato01=" & s, ConnectionString)
            ' Only the first returned row is used.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' Errors raised while copying the row are wrapped once by Find(DataRow) and again
                ' by the catch below. The caller's message therefore carries two prefixes before
                ' the original text.
                Find(dt.Rows(0))
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.Find(Integer):{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Sub

    ''' <summary>
    ''' Copies a row into the fields. It is only called from the constructors and Find(Integer), so
    ''' a value skipped for being NULL or blank keeps the field's initial value. Integer and short
    ''' columns use CInt and CShort, which throw outside the target range. For example, a Width of
    ''' 40000 exceeds the Short maximum of 32767 and fails the whole load.
    ''' </summary>
    Private Sub Find(ByVal s As DataRow)
        Try
            If Not s Is Nothing Then
                ' ID_Dato01 is copied so that a later Update or Delete on this instance targets
                ' this same row.
                If Not IsDBNull(s("ID_Dato01")) Then
                    _Id_Dato01 = CInt(s("ID_Dato01"))
                End If
                If Not IsDBNull(s("Cve_Doc")) Then
                    ' Cve_Doc goes straight into the inherited m_Cve_Doc field, as do Tipo_Sec,
                    ' Unico, Nombre, DefValue, EnvironmentVariable and DisplayFormat below. CInt
                    ' throws for values outside the Integer range.
                    m_Cve_Doc = CInt(s("Cve_Doc"))
                End If
                ' DBNull.ToString() gives an empty string, so NULL text columns load as "" rather
                ' than Nothing.
                _Dato_Gen = s("Dato_Gen").ToString().Trim()
                ' CChar keeps only the first character, so a stored "10" loads as "1".
                If s("F_Obs").ToString().Trim() <> String.Empty Then
                    _F_Obs = CChar(s("F_Obs").ToString().Trim())
                End If
                If Not IsDBNull(s("C_Dato")) Then
                    _C_Dato = CInt(s("C_Dato"))
                End If
                If s("O_Dato").ToString().Trim() <> String.Empty Then
                    _O_Dato = CChar(s("O_Dato").ToString().Trim())
                End If
                If Not IsDBNull(s("Coord_X")) Then
                    _Coord_X = CShort(s("Coord_X"))
                End If
                If Not IsDBNull(s("Coord_Y")) Then
                    _Coord_Y = CShort(s("Coord_Y"))
                End If
                ' Tipo_Sec is replaced on every load, with none of the blank check the flag
                ' columns get. Only its first character is kept. It feeds the Tipo_Sec filter of
                ' every copy statement.
                m_Tipo_Sec = CChar(s("Tipo_Sec").ToString().Trim())
                If Not IsDBNull(s("Longitud")) Then
                    _Longitud = CShort(s("Longitud"))
                End If
                If Not IsDBNull(s("Idx_Tab")) Then
                    _Idx_Tab = CShort(s("Idx_Tab"))
                End If
                If Not IsDBNull(s("Width")) Then
                    _Width = CShort(s("Width"))
                End If
                _Nom_Col = s("Nom_Col").ToString().Trim()
                _Cmp_Padre = s("Cmp_Padre").ToString().Trim()
                _Cmp_Filtro = s("Cmp_Filtro").ToString().Trim()
                If Not IsDBNull(s("Plantilla")) Then
                    _Plantilla = CInt(s("Plantilla"))
                End If
                _Cmp_Binding = s("Cmp_Binding").ToString().Trim()
                ' Llave, like Oculto, SoloLectura and FuncionAutomatica, keeps 'Nombre' when the
                ' column is blank. Nom_Col and Cmp_Padre above differ: they take the blank text as
                ' ''.
                If s("Llave").ToString().Trim() <> String.Empty Then
                    _Llave = s("Llave").ToString().Trim()
                End If
                If Not IsDBNull(s("Tab_Bng")) Then
                    _Tab_Bng = CInt(s("Tab_Bng"))
                End If
                If s("Oculto").ToString().Trim() <> String.Empty Then
                    _Oculto = s("Oculto").ToString().Trim()
                End If
                ' The trim-and-uppercase test matches the byCheckaModule clause in
                ' GetUpdateScript. A row that loads here as 'True' is exactly one that clause
                ' skips.
                If s("ActualizaChecka").ToString().Trim().ToUpper() = "TRUE" Then
                    _ActualizaChecka = CStr(True)
                End If
                If s("Unico").ToString().Trim() <> String.Empty Then
                    ' Unico follows the flag pattern: blank text keeps the value the instance
                    ' already had, and only the first character is kept.
                    m_Unico = CChar(s("Unico").ToString().Trim())
                End If
                If s("Multiple").ToString().Trim() <> String.Empty Then
                    _Multiple = CChar(s("Multiple").ToString().Trim())
                End If
                If s("SoloLectura").ToString().Trim() <> String.Empty Then
                    _SoloLectura = s("SoloLectura").ToString().Trim()
                End If
                If s("CmpBase").ToString().Trim() <> String.Empty Then
                    _CmpBase = CChar(s("CmpBase").ToString().Trim())
                End If
                If s("Rel_Def").ToString().Trim() <> String.Empty Then
                    _Rel_Def = CChar(s("Rel_Def").ToString().Trim())
                End If
                ' Nombre drives the copy statement in every update script, so it is read even when
                ' blank. A blank Nombre makes an id-keyed Update copy its settings to every other
                ' row of the same Tipo_Sec whose Nombre is also ''.
                m_Nombre = s("Nombre").ToString().Trim()
                _Documentacion = s("Documentacion").ToString().Trim()
                _ValidacionEsp = s("ValidacionEsp").ToString().Trim()
                _FuncionEsp = s("FuncionEsp").ToString().Trim()
                If s("FuncionAutomatica").ToString().Trim() <> String.Empty Then
                    _FuncionAutomatica = s("FuncionAutomatica").ToString().Trim()
                End If
                ' DefValue is stored as trimmed text whatever the column's type. Leading and
                ' trailing spaces in a default value are lost on load, and the next save writes
                ' the trimmed value.
                m_DefValue = s("DefValue").ToString().Trim()
                If Not IsDBNull(s("HourType")) Then
                    ' CBool turns any non-zero number into True. Text reading True or False also
                    ' converts, but other text makes CBool throw and fails the whole load.
                    _HourType = CBool(s("HourType"))
                End If
                If Not IsDBNull(s("Multilinea")) Then
                    _Multilinea = CBool(s("Multilinea"))
                End If

                If Not IsDBNull(s("Field_is_Email")) Then
                    ' Field_is_Email goes through CShort, so a value above 32767 fails the load
                    ' just as Width would.
                    _Field_is_Email = CShort(s("Field_is_Email"))
                End If

                If Not IsDBNull(s("Page_Index")) Then
                    _Page_Index = CInt(s("Page_Index"))
                End If
                If Not IsDBNull(s("EnvironmentVariable")) Then
                    ' The insert script and GetUpdateScript() write EnvironmentVariable back. The
                    ' template-keyed overloads leave the stored column as it is.
                    m_EnvironmentVariable = CInt(s("EnvironmentVariable"))
                End If
                m_DisplayFormat = s("DisplayFormat").ToString().Trim()

                ' FunctionInParameters and FunctionOutParameters are set through their inherited
                ' properties rather than fields. The insert and every update statement write them,
                ' including the copy statements.
                FunctionInParameters = s("FunctionInParameters").ToString().Trim()
                FunctionOutParameters = s("FunctionOutParameters").ToString().Trim()

            Else
                ' This message, prefixed with the method name, is what callers receive for a
                ' Nothing row.
                Throw New Exception("No existen datos para mostrar")
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.Find(Integer):{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Sub

    ''' <summary>
    ''' Searches by example. Each property of Dato that differs from a freshly built instance
    ''' becomes an equality condition, joined with AND. A property left at its initial value adds no
    ''' condition, so 0 in C_Dato, 50 in Longitud or "Nombre" in Llave cannot be searched for. A
    ''' Dato with nothing changed returns every row. Always runs on the global system connection.
    ''' </summary>
    Public Shared Function FindBy(ByVal Dato As CLS_DOC_GRL01) As CLS_DOC_GRL01()
        ' Filtro is declared before the Try so it is in scope throughout. It gathers the
        ' conditions without the WHERE keyword, which is added only when at least one condition
        ' exists.
        Dim Filtro As String = String.Empty
        Try
            If Not Dato Is Nothing Then
                ' iDato supplies the initial values that mean "not set". It runs only the base
                ' constructor, so building it does not query the database.
                Dim iDato As New CLS_DOC_GRL01()
                ' Each block appends its condition, with ' AND ' in front unless Filtro is still
                ' empty, so the block order fixes the WHERE order. For example, an example with
                ' Nom_Col 'Edad' and Plantilla 3 gives WHERE Nom_Col='Edad' AND Plantilla=3,
                ' because the Nom_Col block comes first.
                If Dato.C_Dato <> iDato.C_Dato Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "C_Dato=" & Dato.C_Dato
                    Else
                        Filtro &= " AND C_Dato=" & Dato.C_Dato
                    End If
                End If
                ' Text properties are compared trimmed and ignoring case, but the condition uses
                ' the untrimmed text. Llave set to "NOMBRE" adds no condition because it matches
                ' the default ignoring case. " abc" is searched with its leading space. Whether
                ' the SQL match itself ignores case depends on the column's collation.
                If Dato.Cmp_Binding.Trim().ToUpper() <> iDato.Cmp_Binding.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Binding='" & ModFunciones.sqlEscape(Dato.Cmp_Binding) & "'"
                    Else
                        Filtro &= " AND Cmp_Binding='" & ModFunciones.sqlEscape(Dato.Cmp_Binding) & "'"
                    End If
                End If
                If Dato.Cmp_Filtro.Trim().ToUpper() <> iDato.Cmp_Filtro.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Filtro='" & ModFunciones.sqlEscape(Dato.Cmp_Filtro) & "'"
                    Else
                        Filtro &= " AND Cmp_Filtro='" & ModFunciones.sqlEscape(Dato.Cmp_Filtro) & "'"
                    End If
                End If
                If Dato.Cmp_Padre.Trim().ToUpper() <> iDato.Cmp_Padre.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Padre='" & ModFunciones.sqlEscape(Dato.Cmp_Padre) & "'"
                    Else
                        Filtro &= " AND Cmp_Padre='" & ModFunciones.sqlEscape(Dato.Cmp_Padre) & "'"
                    End If
                End If
                ' Flags are compared character for character, so only a character other than the
                ' default "0" adds a condition.
                If Dato.CmpBase <> iDato.CmpBase Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "CmpBase='" & Dato.CmpBase & "'"
                    Else
                        Filtro &= " AND CmpBase='" & Dato.CmpBase & "'"
                    End If
                End If
                If Dato.Coord_X <> iDato.Coord_X Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Coord_X=" & Dato.Coord_X
                    Else
                        Filtro &= " AND Coord_X=" & Dato.Coord_X
                    End If
                End If
                If Dato.Coord_Y <> iDato.Coord_Y Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Coord_Y=" & Dato.Coord_Y
                    Else
                        Filtro &= " AND Coord_Y=" & Dato.Coord_Y
                    End If
                End If
                ' Cve_Doc is compared with a fresh instance's value, so whatever that inherited
                ' default is cannot be searched for.
                If Dato.Cve_Doc <> iDato.Cve_Doc Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cve_Doc=" & Dato.Cve_Doc
                    Else
                        Filtro &= " AND Cve_Doc=" & Dato.Cve_Doc
                    End If
                End If
                If Dato.Dato_Gen.Trim().ToUpper() <> iDato.Dato_Gen.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Dato_Gen='" & ModFunciones.sqlEscape(Dato.Dato_Gen) & "'"
                    Else
                        Filtro &= " AND Dato_Gen='" & ModFunciones.sqlEscape(Dato.Dato_Gen) & "'"
                    End If
                End If
                ' A Nothing DefValue adds no condition.
                If Not Dato.DefValue Is Nothing AndAlso Dato.DefValue.ToString().Trim().ToUpper <> iDato.DefValue.ToString().Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "DefValue='" & ModFunciones.sqlEscape(CStr(Dato.DefValue)) & "'"
                    Else
                        Filtro &= " AND DefValue='" & ModFunciones.sqlEscape(CStr(Dato.DefValue)) & "'"
                    End If
                End If
                ' Free text such as Documentacion is matched on its whole value with '=', so a
                ' search cannot look for part of it.
                If Dato.Documentacion.Trim().ToUpper() <> iDato.Documentacion.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Documentacion='" & ModFunciones.sqlEscape(Dato.Documentacion) & "'"
                    Else
                        Filtro &= " AND Documentacion='" & ModFunciones.sqlEscape(Dato.Documentacion) & "'"
                    End If
                End If
                ' F_Obs starts as '0', so an example asking for F_Obs = '0' adds no condition and
                ' returns rows with any F_Obs.
                If Dato.F_Obs <> iDato.F_Obs Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "F_Obs='" & Dato.F_Obs & "'"
                    Else
                        Filtro &= " AND F_Obs='" & Dato.F_Obs & "'"
                    End If
                End If
                If Dato.Field_is_Email <> iDato.Field_is_Email Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Field_is_Email=" & Dato.Field_is_Email
                    Else
                        Filtro &= " AND Field_is_Email=" & Dato.Field_is_Email
                    End If
                End If
                ' FuncionAutomatica, Oculto and SoloLectura all start as 'Nombre'. A search for
                ' that value, in any letter case, adds no condition on these three.
                If Dato.FuncionAutomatica.Trim().ToUpper() <> iDato.FuncionAutomatica.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "FuncionAutomatica='" & ModFunciones.sqlEscape(Dato.FuncionAutomatica) & "'"
                    Else
                        Filtro &= " AND FuncionAutomatica='" & ModFunciones.sqlEscape(Dato.FuncionAutomatica) & "'"
                    End If
                End If
                If Dato.FuncionEsp.Trim().ToUpper() <> iDato.FuncionEsp.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "FuncionEsp='" & ModFunciones.sqlEscape(Dato.FuncionEsp) & "'"
                    Else
                        Filtro &= " AND FuncionEsp='" & ModFunciones.sqlEscape(Dato.FuncionEsp) & "'"
                    End If
                End If
                ' Booleans go in as 1 or 0. Since the initial value is False, only True can be
                ' searched for.
                If Dato.HourType <> iDato.HourType Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "HourType=" & IIf(Dato.HourType = True, 1, 0)
                    Else
                        Filtro &= " AND HourType=" & IIf(Dato.HourType = True, 1, 0)
                    End If
                End If
                ' Setting Id_Dato01 narrows the search to that row, but every other changed
                ' property is still ANDed, so any mismatch returns Nothing.
                If Dato.Id_Dato01 <> iDato.Id_Dato01 Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Id_Dato01=" & Dato.Id_Dato01
                    Else
                        Filtro &= " AND Id_Dato01=" & Dato.Id_Dato01
                    End If
                End If
                If Dato.Idx_Tab <> iDato.Idx_Tab Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Idx_Tab=" & Dato.Idx_Tab
                    Else
                        Filtro &= " AND Idx_Tab=" & Dato.Idx_Tab
                    End If
                End If
                If Dato.Llave.Trim().ToUpper() <> iDato.Llave.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Llave='" & ModFunciones.sqlEscape(Dato.Llave) & "'"
                    Else
                        Filtro &= " AND Llave='" & ModFunciones.sqlEscape(Dato.Llave) & "'"
                    End If
                End If
                If Dato.Longitud <> iDato.Longitud Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Longitud=" & Dato.Longitud
                    Else
                        Filtro &= " AND Longitud=" & Dato.Longitud
                    End If
                End If
                If Dato.Multiple <> iDato.Multiple Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Multiple='" & Dato.Multiple & "'"
                    Else
                        Filtro &= " AND Multiple='" & Dato.Multiple & "'"
                    End If
                End If
                If Dato.Nom_Col.Trim().ToUpper() <> iDato.Nom_Col.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Nom_Col='" & ModFunciones.sqlEscape(Dato.Nom_Col) & "'"
                    Else
                        Filtro &= " AND Nom_Col='" & ModFunciones.sqlEscape(Dato.Nom_Col) & "'"
                    End If
                End If
                If Dato.Nombre.Trim().ToUpper() <> iDato.Nombre.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Nombre='" & ModFunciones.sqlEscape(Dato.Nombre) & "'"
                    Else
                        Filtro &= "AND Nombre='" & ModFunciones.sqlEscape(Dato.Nombre) & "'"
                    End If
                End If
                If Dato.O_Dato <> iDato.O_Dato Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "O_Dato='" & Dato.O_Dato & "'"
                    Else
                        Filtro &= " AND O_Dato='" & Dato.O_Dato & "'"
                    End If
                End If
                If Dato.Oculto.Trim().ToUpper() <> iDato.Oculto.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Oculto='" & ModFunciones.sqlEscape(Dato.Oculto) & "'"
                    Else
                        Filtro &= " AND Oculto='" & ModFunciones.sqlEscape(Dato.Oculto) & "'"
                    End If
                End If
                If Dato.Page_Index <> iDato.Page_Index Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Page_Index=" & Dato.Page_Index
                    Else
                        Filtro &= " AND Page_Index=" & Dato.Page_Index
                    End If
                End If
                ' Plantilla 0 means unset, so a search by template needs a non-zero template id.
                If Dato.Plantilla <> iDato.Plantilla Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Plantilla=" & Dato.Plantilla
                    Else
                        Filtro &= " AND Plantilla=" & Dato.Plantilla
                    End If
                End If
                If Dato.Rel_Def <> iDato.Rel_Def Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Rel_Def='" & Dato.Rel_Def & "'"
                    Else
                        Filtro &= " AND Rel_Def='" & Dato.Rel_Def & "'"
                    End If
                End If
                If Dato.SoloLectura.Trim().ToUpper() <> iDato.SoloLectura.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "SoloLectura='" & ModFunciones.sqlEscape(Dato.SoloLectura) & "'"
                    Else
                        Filtro &= " AND SoloLectura='" & ModFunciones.sqlEscape(Dato.SoloLectura) & "'"
                    End If
                End If
                If Dato.Tab_Bng <> iDato.Tab_Bng Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Tab_Bng=" & Dato.Tab_Bng
                    Else
                        Filtro &= " AND Tab_Bng=" & Dato.Tab_Bng
                    End If
                End If
                ' Tipo_Sec and Unico are compared and written as single Chars between quotes, like
                ' the flags, not through the trimmed, case-insensitive test used for text
                ' properties.
                If Dato.Tipo_Sec <> iDato.Tipo_Sec Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Tipo_Sec='" & Dato.Tipo_Sec & "'"
                    Else
                        Filtro &= " AND Tipo_Sec='" & Dato.Tipo_Sec & "'"
                    End If
                End If
                If Dato.Unico <> iDato.Unico Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Unico='" & Dato.Unico & "'"
                    Else
                        Filtro &= " AND Unico='" & Dato.Unico & "'"
                    End If
                End If
                If Dato.ValidacionEsp.Trim().ToUpper() <> iDato.ValidacionEsp.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "ValidacionEsp='" & ModFunciones.sqlEscape(Dato.ValidacionEsp) & "'"
                    Else
                        Filtro &= " AND ValidacionEsp='" & ModFunciones.sqlEscape(Dato.ValidacionEsp) & "'"
                    End If
                End If
                If Dato.Width <> iDato.Width Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Width=" & Dato.Width
                    Else
                        Filtro &= " AND Width='" & Dato.Width & "'"
                    End If
                End If
                ' This is the last block, so Multilinea's condition always comes last in the
                ' WHERE. As with HourType, only True adds a condition.
                If Dato.Multilinea <> iDato.Multilinea Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Multilinea=" & IIf(Dato.Multilinea = True, 1, 0)
                    Else
                        Filtro &= " AND Multilinea=" & IIf(Dato.Multilinea = True, 1, 0)
                    End If
                End If
                ' With no condition the query has no WHERE and returns the whole table.
                If Filtro.Trim() <> String.Empty Then
                    Filtro = " WHERE " & Filtro
                End If
                ' Selects every column Find(DataRow) reads, so each row can build a full instance
                ' through New(DataRow).
                Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT ID_Dato01,Cve_Doc,Dato_Gen,F_Obs,C_Dato,O_Dato,Cve_Doc,Coord_X,Coord_Y,Tipo_Sec,Longitud,Idx_Tab,Width,Nom_Col,Cmp_Padre,Cmp_Filtro,Plantilla,Cmp_Binding,Llave,Tab_Bng,Oculto,Unico,Multiple,Nombre,Rel_Def,Documentacion,ValidacionEsp,FuncionEsp,FuncionAutomatica,DefValue,HourType,Multilinea,Field_is_Email,Page_Index,EnvironmentVariable,DisplayFormat,SoloLectura,CmpBase,ActualizaChecka,FunctionInParameters,FunctionOutParameters FROM DATO_GRL_01" & Filtro, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' The query has no ORDER BY, so rows come back in whatever order the database
                ' returns them.
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' The array starts empty rather than Nothing so iList.Length can be read on
                    ' the first pass. On the first row, ReDim Preserve iList(0) gives length 1 and
                    ' the row goes to index 0. On the second, iList(1) gives length 2 and the row
                    ' goes to index 1.
                    Dim iList() As CLS_DOC_GRL01 = {}
                    For Each iRow As DataRow In dt.Rows
                        ' Grows the array by one element per row, so its length always equals the
                        ' number of rows read so far.
                        ReDim Preserve iList(iList.Length)
                        iList(iList.Length - 1) = New CLS_DOC_GRL01(iRow)
                    Next
                    Return iList
                Else
                    ' No matching row yields Nothing, not an empty array, so callers must check
                    ' for Nothing.
                    Return Nothing
                End If
            Else
                ' A Nothing Dato also returns Nothing, with this console message and no exception.
                Console.WriteLine("El filtro de búsqueda es Nothing, debe especificar el filtro")
                Return Nothing
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.FindBy(CLS_DOC_GRL01):{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function

    ''' <summary>
    ''' Same search as FindBy(Dato), but reads from the given ConnectionString. The instances it
    ''' returns are still built with New, so their own ConnectionString is the global system one.
    ''' Update or Delete on them goes there unless it is reset.
    ''' </summary>
    Public Shared Function FindBy(ByVal Dato As CLS_DOC_GRL01, ByVal ConnectionString As String) As CLS_DOC_GRL01()
        ' Builds the same filter as FindBy(Dato), block for block; only the connection used for
        ' the SELECT differs. A change to one search's conditions must be made in the other three
        ' search methods as well.
        Dim Filtro As String = String.Empty
        Try
            If Not Dato Is Nothing Then
                ' The example instance comes from New(), so it reads from neither connection, and
                ' its initial values match those FindBy(Dato) compares against.
                Dim iDato As New CLS_DOC_GRL01()
                If Dato.C_Dato <> iDato.C_Dato Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "C_Dato=" & Dato.C_Dato
                    Else
                        Filtro &= " AND C_Dato=" & Dato.C_Dato
                    End If
                End If
                If Dato.Cmp_Binding.Trim().ToUpper() <> iDato.Cmp_Binding.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Binding='" & ModFunciones.sqlEscape(Dato.Cmp_Binding) & "'"
                    Else
                        Filtro &= " AND Cmp_Binding='" & ModFunciones.sqlEscape(Dato.Cmp_Binding) & "'"
                    End If
                End If
                If Dato.Cmp_Filtro.Trim().ToUpper() <> iDato.Cmp_Filtro.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Filtro='" & ModFunciones.sqlEscape(Dato.Cmp_Filtro) & "'"
                    Else
                        Filtro &= " AND Cmp_Filtro='" & ModFunciones.sqlEscape(Dato.Cmp_Filtro) & "'"
                    End If
                End If
                If Dato.Cmp_Padre.Trim().ToUpper() <> iDato.Cmp_Padre.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Padre='" & ModFunciones.sqlEscape(Dato.Cmp_Padre) & "'"
                    Else
                        Filtro &= " AND Cmp_Padre='" & ModFunciones.sqlEscape(Dato.Cmp_Padre) & "'"
                    End If
                End If
                If Dato.CmpBase <> iDato.CmpBase Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "CmpBase='" & Dato.CmpBase & "'"
                    Else
                        Filtro &= " AND CmpBase='" & Dato.CmpBase & "'"
                    End If
                End If
                If Dato.Coord_X <> iDato.Coord_X Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Coord_X=" & Dato.Coord_X
                    Else
                        Filtro &= " AND Coord_X=" & Dato.Coord_X
                    End If
                End If
                If Dato.Coord_Y <> iDato.Coord_Y Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Coord_Y=" & Dato.Coord_Y
                    Else
                        Filtro &= " AND Coord_Y=" & Dato.Coord_Y
                    End If
                End If
                If Dato.Cve_Doc <> iDato.Cve_Doc Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cve_Doc=" & Dato.Cve_Doc
                    Else
                        Filtro &= " AND Cve_Doc=" & Dato.Cve_Doc
                    End If
                End If
                If Dato.Dato_Gen.Trim().ToUpper() <> iDato.Dato_Gen.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Dato_Gen='" & ModFunciones.sqlEscape(Dato.Dato_Gen) & "'"
                    Else
                        Filtro &= " AND Dato_Gen='" & ModFunciones.sqlEscape(Dato.Dato_Gen) & "'"
                    End If
                End If
                If Not Dato.DefValue Is Nothing AndAlso Dato.DefValue.ToString().Trim().ToUpper <> iDato.DefValue.ToString().Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "DefValue='" & ModFunciones.sqlEscape(CStr(Dato.DefValue)) & "'"
                    Else
                        Filtro &= " AND DefValue='" & ModFunciones.sqlEscape(CStr(Dato.DefValue)) & "'"
                    End If
                End If
                If Dato.Documentacion.Trim().ToUpper() <> iDato.Documentacion.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Documentacion='" & ModFunciones.sqlEscape(Dato.Documentacion) & "'"
                    Else
                        Filtro &= " AND Documentacion='" & ModFunciones.sqlEscape(Dato.Documentacion) & "'"
                    End If
                End If
                If Dato.F_Obs <> iDato.F_Obs Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "F_Obs='" & Dato.F_Obs & "'"
                    Else
                        Filtro &= " AND F_Obs='" & Dato.F_Obs & "'"
                    End If
                End If
                If Dato.Field_is_Email <> iDato.Field_is_Email Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Field_is_Email=" & Dato.Field_is_Email
                    Else
                        Filtro &= " AND Field_is_Email=" & Dato.Field_is_Email
                    End If
                End If
                If Dato.FuncionAutomatica.Trim().ToUpper() <> iDato.FuncionAutomatica.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "FuncionAutomatica='" & ModFunciones.sqlEscape(Dato.FuncionAutomatica) & "'"
                    Else
                        Filtro &= " AND FuncionAutomatica='" & ModFunciones.sqlEscape(Dato.FuncionAutomatica) & "'"
                    End If
                End If
                If Dato.FuncionEsp.Trim().ToUpper() <> iDato.FuncionEsp.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "FuncionEsp='" & ModFunciones.sqlEscape(Dato.FuncionEsp) & "'"
                    Else
                        Filtro &= " AND FuncionEsp='" & ModFunciones.sqlEscape(Dato.FuncionEsp) & "'"
                    End If
                End If
                If Dato.HourType <> iDato.HourType Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "HourType=" & IIf(Dato.HourType = True, 1, 0)
                    Else
                        Filtro &= " AND HourType=" & IIf(Dato.HourType = True, 1, 0)
                    End If
                End If
                If Dato.Id_Dato01 <> iDato.Id_Dato01 Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Id_Dato01=" & Dato.Id_Dato01
                    Else
                        Filtro &= " AND Id_Dato01=" & Dato.Id_Dato01
                    End If
                End If
                If Dato.Idx_Tab <> iDato.Idx_Tab Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Idx_Tab=" & Dato.Idx_Tab
                    Else
                        Filtro &= " AND Idx_Tab=" & Dato.Idx_Tab
                    End If
                End If
                If Dato.Llave.Trim().ToUpper() <> iDato.Llave.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Llave='" & ModFunciones.sqlEscape(Dato.Llave) & "'"
                    Else
                        Filtro &= " AND Llave='" & ModFunciones.sqlEscape(Dato.Llave) & "'"
                    End If
                End If
                If Dato.Longitud <> iDato.Longitud Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Longitud=" & Dato.Longitud
                    Else
                        Filtro &= " AND Longitud=" & Dato.Longitud
                    End If
                End If
                If Dato.Multiple <> iDato.Multiple Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Multiple='" & Dato.Multiple & "'"
                    Else
                        Filtro &= " AND Multiple='" & Dato.Multiple & "'"
                    End If
                End If
                If Dato.Nom_Col.Trim().ToUpper() <> iDato.Nom_Col.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Nom_Col='" & ModFunciones.sqlEscape(Dato.Nom_Col) & "'"
                    Else
                        Filtro &= " AND Nom_Col='" & ModFunciones.sqlEscape(Dato.Nom_Col) & "'"
                    End If
                End If
                If Dato.Nombre.Trim().ToUpper() <> iDato.Nombre.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Nombre='" & ModFunciones.sqlEscape(Dato.Nombre) & "'"
                    Else
                        Filtro &= "AND Nombre='" & ModFunciones.sqlEscape(Dato.Nombre) & "'"
                    End If
                End If
                If Dato.O_Dato <> iDato.O_Dato Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "O_Dato='" & Dato.O_Dato & "'"
                    Else
                        Filtro &= " AND O_Dato='" & Dato.O_Dato & "'"
                    End If
                End If
                If Dato.Oculto.Trim().ToUpper() <> iDato.Oculto.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Oculto='" & ModFunciones.sqlEscape(Dato.Oculto) & "'"
                    Else
                        Filtro &= " AND Oculto='" & ModFunciones.sqlEscape(Dato.Oculto) & "'"
                    End If
                End If
                If Dato.Page_Index <> iDato.Page_Index Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Page_Index=" & Dato.Page_Index
                    Else
                        Filtro &= " AND Page_Index=" & Dato.Page_Index
                    End If
                End If
                If Dato.Plantilla <> iDato.Plantilla Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Plantilla=" & Dato.Plantilla
                    Else
                        Filtro &= " AND Plantilla=" & Dato.Plantilla
                    End If
                End If
                If Dato.Rel_Def <> iDato.Rel_Def Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Rel_Def='" & Dato.Rel_Def & "'"
                    Else
                        Filtro &= " AND Rel_Def='" & Dato.Rel_Def & "'"
                    End If
                End If
                If Dato.SoloLectura.Trim().ToUpper() <> iDato.SoloLectura.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "SoloLectura='" & ModFunciones.sqlEscape(Dato.SoloLectura) & "'"
                    Else
                        Filtro &= " AND SoloLectura='" & ModFunciones.sqlEscape(Dato.SoloLectura) & "'"
                    End If
                End If
                If Dato.Tab_Bng <> iDato.Tab_Bng Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Tab_Bng=" & Dato.Tab_Bng
                    Else
                        Filtro &= " AND Tab_Bng=" & Dato.Tab_Bng
                    End If
                End If
                If Dato.Tipo_Sec <> iDato.Tipo_Sec Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Tipo_Sec='" & Dato.Tipo_Sec & "'"
                    Else
                        Filtro &= " AND Tipo_Sec='" & Dato.Tipo_Sec & "'"
                    End If
                End If
                If Dato.Unico <> iDato.Unico Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Unico='" & Dato.Unico & "'"
                    Else
                        Filtro &= " AND Unico='" & Dato.Unico & "'"
                    End If
                End If
                If Dato.ValidacionEsp.Trim().ToUpper() <> iDato.ValidacionEsp.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "ValidacionEsp='" & ModFunciones.sqlEscape(Dato.ValidacionEsp) & "'"
                    Else
                        Filtro &= " AND ValidacionEsp='" & ModFunciones.sqlEscape(Dato.ValidacionEsp) & "'"
                    End If
                End If
                If Dato.Width <> iDato.Width Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Width=" & Dato.Width
                    Else
                        Filtro &= " AND Width='" & Dato.Width & "'"
                    End If
                End If
                If Dato.Multilinea <> iDato.Multilinea Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Multilinea=" & IIf(Dato.Multilinea = True, 1, 0)
                    Else
                        Filtro &= " AND Multilinea=" & IIf(Dato.Multilinea = True, 1, 0)
                    End If
                End If
                If Filtro.Trim() <> String.Empty Then
                    Filtro = " WHERE " & Filtro
                End If
                ' Inside this Shared function, ConnectionString names the parameter. The SELECT
                ' runs there, while the instances built below read no connection at all.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT ID_Dato01,Cve_Doc,Dato_Gen,F_Obs,C_Dato,O_Dato,Cve_Doc,Coord_X,Coord_Y,Tipo_Sec,Longitud,Idx_Tab,Width,Nom_Col,Cmp_Padre,Cmp_Filtro,Plantilla,Cmp_Binding,Llave,Tab_Bng,Oculto,Unico,Multiple,Nombre,Rel_Def,Documentacion,ValidacionEsp,FuncionEsp,FuncionAutomatica,DefValue,HourType,Multilinea,Field_is_Email,Page_Index,EnvironmentVariable,DisplayFormat,SoloLectura,CmpBase,ActualizaChecka,FunctionInParameters,FunctionOutParameters FROM DATO_GRL_01" & Filtro, ConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim iList() As CLS_DOC_GRL01 = {}
                    For Each iRow As DataRow In dt.Rows
                        ReDim Preserve iList(iList.Length)
                        ' New(iRow) gives each result the global connection, not this function's
                        ' ConnectionString.
                        iList(iList.Length - 1) = New CLS_DOC_GRL01(iRow)
                    Next
                    Return iList
                Else
                    Return Nothing
                End If
            Else
                Console.WriteLine("El filtro de búsqueda es Nothing, debe especificar el filtro")
                Return Nothing
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.FindBy(CLS_DOC_GRL01):{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function

    ''' <summary>
    ''' Same filter as FindBy, but reads only ID_Dato01, Dato_Gen, Nombre, Tipo_Sec, Idx_Tab, F_Obs
    ''' and Multiple. Every other property of the results keeps its initial value, such as Longitud
    ''' 50, Width 112 and Llave "Nombre". Saving one of them with Update would write those values
    ''' over the stored columns, so load the full row by id before saving.
    ''' </summary>
    Public Shared Function SimpleHelp_FindBy(ByVal Dato As CLS_DOC_GRL01) As CLS_DOC_GRL01()
        ' Builds the same filter as FindBy, so conditions may name any column even though only
        ' seven columns are returned.
        Dim Filtro As String = String.Empty
        Try
            If Not Dato Is Nothing Then
                Dim iDato As New CLS_DOC_GRL01()
                If Dato.C_Dato <> iDato.C_Dato Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "C_Dato=" & Dato.C_Dato
                    Else
                        Filtro &= " AND C_Dato=" & Dato.C_Dato
                    End If
                End If
                If Dato.Cmp_Binding.Trim().ToUpper() <> iDato.Cmp_Binding.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Binding='" & ModFunciones.sqlEscape(Dato.Cmp_Binding) & "'"
                    Else
                        Filtro &= " AND Cmp_Binding='" & ModFunciones.sqlEscape(Dato.Cmp_Binding) & "'"
                    End If
                End If
                If Dato.Cmp_Filtro.Trim().ToUpper() <> iDato.Cmp_Filtro.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Filtro='" & ModFunciones.sqlEscape(Dato.Cmp_Filtro) & "'"
                    Else
                        Filtro &= " AND Cmp_Filtro='" & ModFunciones.sqlEscape(Dato.Cmp_Filtro) & "'"
                    End If
                End If
                If Dato.Cmp_Padre.Trim().ToUpper() <> iDato.Cmp_Padre.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Padre='" & ModFunciones.sqlEscape(Dato.Cmp_Padre) & "'"
                    Else
                        Filtro &= " AND Cmp_Padre='" & ModFunciones.sqlEscape(Dato.Cmp_Padre) & "'"
                    End If
                End If
                If Dato.CmpBase <> iDato.CmpBase Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "CmpBase='" & Dato.CmpBase & "'"
                    Else
                        Filtro &= " AND CmpBase='" & Dato.CmpBase & "'"
                    End If
                End If
                If Dato.Coord_X <> iDato.Coord_X Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Coord_X=" & Dato.Coord_X
                    Else
                        Filtro &= " AND Coord_X=" & Dato.Coord_X
                    End If
                End If
                If Dato.Coord_Y <> iDato.Coord_Y Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Coord_Y=" & Dato.Coord_Y
                    Else
                        Filtro &= " AND Coord_Y=" & Dato.Coord_Y
                    End If
                End If
                If Dato.Cve_Doc <> iDato.Cve_Doc Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cve_Doc=" & Dato.Cve_Doc
                    Else
                        Filtro &= " AND Cve_Doc=" & Dato.Cve_Doc
                    End If
                End If
                If Dato.Dato_Gen.Trim().ToUpper() <> iDato.Dato_Gen.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Dato_Gen='" & ModFunciones.sqlEscape(Dato.Dato_Gen) & "'"
                    Else
                        Filtro &= " AND Dato_Gen='" & ModFunciones.sqlEscape(Dato.Dato_Gen) & "'"
                    End If
                End If
                ' DefValue.Trim is called directly here. With DefValue Nothing, the AndAlso stops
                ' before reaching it.
                If Not Dato.DefValue Is Nothing AndAlso Dato.DefValue.Trim().ToUpper <> iDato.DefValue.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "DefValue='" & ModFunciones.sqlEscape(CStr(Dato.DefValue)) & "'"
                    Else
                        Filtro &= " AND DefValue='" & ModFunciones.sqlEscape(CStr(Dato.DefValue)) & "'"
                    End If
                End If
                If Dato.Documentacion.Trim().ToUpper() <> iDato.Documentacion.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Documentacion='" & ModFunciones.sqlEscape(Dato.Documentacion) & "'"
                    Else
                        Filtro &= " AND Documentacion='" & ModFunciones.sqlEscape(Dato.Documentacion) & "'"
                    End If
                End If
                If Dato.F_Obs <> iDato.F_Obs Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "F_Obs='" & Dato.F_Obs & "'"
                    Else
                        Filtro &= " AND F_Obs='" & Dato.F_Obs & "'"
                    End If
                End If
                If Dato.Field_is_Email <> iDato.Field_is_Email Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Field_is_Email=" & Dato.Field_is_Email
                    Else
                        Filtro &= " AND Field_is_Email=" & Dato.Field_is_Email
                    End If
                End If
                If Dato.FuncionAutomatica.Trim().ToUpper() <> iDato.FuncionAutomatica.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "FuncionAutomatica='" & ModFunciones.sqlEscape(Dato.FuncionAutomatica) & "'"
                    Else
                        Filtro &= " AND FuncionAutomatica='" & ModFunciones.sqlEscape(Dato.FuncionAutomatica) & "'"
                    End If
                End If
                If Dato.FuncionEsp.Trim().ToUpper() <> iDato.FuncionEsp.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "FuncionEsp='" & ModFunciones.sqlEscape(Dato.FuncionEsp) & "'"
                    Else
                        Filtro &= " AND FuncionEsp='" & ModFunciones.sqlEscape(Dato.FuncionEsp) & "'"
                    End If
                End If
                If Dato.HourType <> iDato.HourType Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "HourType=" & IIf(Dato.HourType = True, 1, 0)
                    Else
                        Filtro &= " AND HourType=" & IIf(Dato.HourType = True, 1, 0)
                    End If
                End If
                If Dato.Id_Dato01 <> iDato.Id_Dato01 Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Id_Dato01=" & Dato.Id_Dato01
                    Else
                        Filtro &= " AND Id_Dato01=" & Dato.Id_Dato01
                    End If
                End If
                If Dato.Idx_Tab <> iDato.Idx_Tab Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Idx_Tab=" & Dato.Idx_Tab
                    Else
                        Filtro &= " AND Idx_Tab=" & Dato.Idx_Tab
                    End If
                End If
                If Dato.Llave.Trim().ToUpper() <> iDato.Llave.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Llave='" & ModFunciones.sqlEscape(Dato.Llave) & "'"
                    Else
                        Filtro &= " AND Llave='" & ModFunciones.sqlEscape(Dato.Llave) & "'"
                    End If
                End If
                If Dato.Longitud <> iDato.Longitud Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Longitud=" & Dato.Longitud
                    Else
                        Filtro &= " AND Longitud=" & Dato.Longitud
                    End If
                End If
                If Dato.Multiple <> iDato.Multiple Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Multiple='" & Dato.Multiple & "'"
                    Else
                        Filtro &= " AND Multiple='" & Dato.Multiple & "'"
                    End If
                End If
                If Dato.Nom_Col.Trim().ToUpper() <> iDato.Nom_Col.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Nom_Col='" & ModFunciones.sqlEscape(Dato.Nom_Col) & "'"
                    Else
                        Filtro &= " AND Nom_Col='" & ModFunciones.sqlEscape(Dato.Nom_Col) & "'"
                    End If
                End If
                If Dato.Nombre.Trim().ToUpper() <> iDato.Nombre.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Nombre='" & ModFunciones.sqlEscape(Dato.Nombre) & "'"
                    Else
                        Filtro &= "AND Nombre='" & ModFunciones.sqlEscape(Dato.Nombre) & "'"
                    End If
                End If
                If Dato.O_Dato <> iDato.O_Dato Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "O_Dato='" & Dato.O_Dato & "'"
                    Else
                        Filtro &= " AND O_Dato='" & Dato.O_Dato & "'"
                    End If
                End If
                If Dato.Oculto.Trim().ToUpper() <> iDato.Oculto.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Oculto='" & ModFunciones.sqlEscape(Dato.Oculto) & "'"
                    Else
                        Filtro &= " AND Oculto='" & ModFunciones.sqlEscape(Dato.Oculto) & "'"
                    End If
                End If
                If Dato.Page_Index <> iDato.Page_Index Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Page_Index=" & Dato.Page_Index
                    Else
                        Filtro &= " AND Page_Index=" & Dato.Page_Index
                    End If
                End If
                If Dato.Plantilla <> iDato.Plantilla Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Plantilla=" & Dato.Plantilla
                    Else
                        Filtro &= " AND Plantilla=" & Dato.Plantilla
                    End If
                End If
                If Dato.Rel_Def <> iDato.Rel_Def Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Rel_Def='" & Dato.Rel_Def & "'"
                    Else
                        Filtro &= " AND Rel_Def='" & Dato.Rel_Def & "'"
                    End If
                End If
                If Dato.SoloLectura.Trim().ToUpper() <> iDato.SoloLectura.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "SoloLectura='" & ModFunciones.sqlEscape(Dato.SoloLectura) & "'"
                    Else
                        Filtro &= " AND SoloLectura='" & ModFunciones.sqlEscape(Dato.SoloLectura) & "'"
                    End If
                End If
                If Dato.Tab_Bng <> iDato.Tab_Bng Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Tab_Bng=" & Dato.Tab_Bng
                    Else
                        Filtro &= " AND Tab_Bng=" & Dato.Tab_Bng
                    End If
                End If
                If Dato.Tipo_Sec <> iDato.Tipo_Sec Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Tipo_Sec='" & Dato.Tipo_Sec & "'"
                    Else
                        Filtro &= " AND Tipo_Sec='" & Dato.Tipo_Sec & "'"
                    End If
                End If
                If Dato.Unico <> iDato.Unico Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Unico='" & Dato.Unico & "'"
                    Else
                        Filtro &= " AND Unico='" & Dato.Unico & "'"
                    End If
                End If
                If Dato.ValidacionEsp.Trim().ToUpper() <> iDato.ValidacionEsp.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "ValidacionEsp='" & ModFunciones.sqlEscape(Dato.ValidacionEsp) & "'"
                    Else
                        Filtro &= " AND ValidacionEsp='" & ModFunciones.sqlEscape(Dato.ValidacionEsp) & "'"
                    End If
                End If
                If Dato.Width <> iDato.Width Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Width=" & Dato.Width
                    Else
                        Filtro &= " AND Width='" & Dato.Width & "'"
                    End If
                End If
                If Dato.Multilinea <> iDato.Multilinea Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Multilinea=" & IIf(Dato.Multilinea = True, 1, 0)
                    Else
                        Filtro &= " AND Multilinea=" & IIf(Dato.Multilinea = True, 1, 0)
                    End If
                End If
                If Filtro.Trim() <> String.Empty Then
                    Filtro = " WHERE " & Filtro
                End If
                ' Seven columns are too few for Find(DataRow), so each row is copied by hand below
                ' instead of through New(DataRow).
                Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT ID_Dato01 , Dato_Gen,Nombre,Tipo_Sec,Idx_Tab,F_Obs,Multiple FROM DATO_GRL_01" & Filtro, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim iList() As CLS_DOC_GRL01 = {}
                    For Each iRow As DataRow In dt.Rows
                        ReDim Preserve iList(iList.Length)
                        ' Each result is a fresh default instance, so its ConnectionString is the
                        ' global system one.
                        iList(iList.Length - 1) = New CLS_DOC_GRL01()
                        With iList(iList.Length - 1)
                            ' Id_Dato01 is filled, so a result's id can be passed to New(Integer)
                            ' to load the full row before any save.
                            .Id_Dato01 = CInt(iRow("ID_Dato01"))
                            .Dato_Gen = iRow("Dato_Gen").ToString().Trim()
                            .Nombre = iRow("Nombre").ToString.Trim
                            ' Nombre and Tipo_Sec are set through their inherited properties. As
                            ' in Find(DataRow), only the first character of the trimmed Tipo_Sec
                            ' text is kept.
                            .Tipo_Sec = CChar(iRow("Tipo_Sec").ToString().Trim())
                            ' A NULL Idx_Tab leaves the initial 0.
                            If Not IsDBNull(iRow("Idx_Tab")) Then
                                .Idx_Tab = CShort(iRow("Idx_Tab"))
                            End If
                            ' Unlike Find(DataRow), F_Obs and Multiple are set here without
                            ' checking for blank text.
                            .F_Obs = CChar(iRow("F_Obs").ToString().Trim())

                            .Multiple = CChar(iRow("Multiple").ToString().Trim())
                        End With
                    Next
                    Return iList
                Else
                    Return Nothing
                End If
            Else
                Console.WriteLine("El filtro de búsqueda es Nothing, debe especificar el filtro")
                Return Nothing
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.SimpleHelp_FindBy(CLS_DOC_GRL01):{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function

    ''' <summary>
    ''' Same as SimpleHelp_FindBy(Dato), reading from the given ConnectionString. The results still
    ''' carry the global connection and only the seven selected columns.
    ''' </summary>
    Public Shared Function SimpleHelp_FindBy(ByVal Dato As CLS_DOC_GRL01, ByVal ConnectionString As String) As CLS_DOC_GRL01()
        ' Same filter and seven-column select as SimpleHelp_FindBy(Dato); only the connection
        ' passed to the SELECT differs.
        Dim Filtro As String = String.Empty
        Try
            If Not Dato Is Nothing Then
                Dim iDato As New CLS_DOC_GRL01()
                If Dato.C_Dato <> iDato.C_Dato Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "C_Dato=" & Dato.C_Dato
                    Else
                        Filtro &= " AND C_Dato=" & Dato.C_Dato
                    End If
                End If
                If Dato.Cmp_Binding.Trim().ToUpper() <> iDato.Cmp_Binding.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Binding='" & ModFunciones.sqlEscape(Dato.Cmp_Binding) & "'"
                    Else
                        Filtro &= " AND Cmp_Binding='" & ModFunciones.sqlEscape(Dato.Cmp_Binding) & "'"
                    End If
                End If
                If Dato.Cmp_Filtro.Trim().ToUpper() <> iDato.Cmp_Filtro.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Filtro='" & ModFunciones.sqlEscape(Dato.Cmp_Filtro) & "'"
                    Else
                        Filtro &= " AND Cmp_Filtro='" & ModFunciones.sqlEscape(Dato.Cmp_Filtro) & "'"
                    End If
                End If
                If Dato.Cmp_Padre.Trim().ToUpper() <> iDato.Cmp_Padre.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cmp_Padre='" & ModFunciones.sqlEscape(Dato.Cmp_Padre) & "'"
                    Else
                        Filtro &= " AND Cmp_Padre='" & ModFunciones.sqlEscape(Dato.Cmp_Padre) & "'"
                    End If
                End If
                If Dato.CmpBase <> iDato.CmpBase Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "CmpBase='" & Dato.CmpBase & "'"
                    Else
                        Filtro &= " AND CmpBase='" & Dato.CmpBase & "'"
                    End If
                End If
                If Dato.Coord_X <> iDato.Coord_X Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Coord_X=" & Dato.Coord_X
                    Else
                        Filtro &= " AND Coord_X=" & Dato.Coord_X
                    End If
                End If
                If Dato.Coord_Y <> iDato.Coord_Y Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Coord_Y=" & Dato.Coord_Y
                    Else
                        Filtro &= " AND Coord_Y=" & Dato.Coord_Y
                    End If
                End If
                If Dato.Cve_Doc <> iDato.Cve_Doc Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Cve_Doc=" & Dato.Cve_Doc
                    Else
                        Filtro &= " AND Cve_Doc=" & Dato.Cve_Doc
                    End If
                End If
                If Dato.Dato_Gen.Trim().ToUpper() <> iDato.Dato_Gen.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Dato_Gen='" & ModFunciones.sqlEscape(Dato.Dato_Gen) & "'"
                    Else
                        Filtro &= " AND Dato_Gen='" & ModFunciones.sqlEscape(Dato.Dato_Gen) & "'"
                    End If
                End If
                If Not Dato.DefValue Is Nothing AndAlso Dato.DefValue.Trim().ToUpper <> iDato.DefValue.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "DefValue='" & ModFunciones.sqlEscape(CStr(Dato.DefValue)) & "'"
                    Else
                        Filtro &= " AND DefValue='" & ModFunciones.sqlEscape(CStr(Dato.DefValue)) & "'"
                    End If
                End If
                If Dato.Documentacion.Trim().ToUpper() <> iDato.Documentacion.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Documentacion='" & ModFunciones.sqlEscape(Dato.Documentacion) & "'"
                    Else
                        Filtro &= " AND Documentacion='" & ModFunciones.sqlEscape(Dato.Documentacion) & "'"
                    End If
                End If
                If Dato.F_Obs <> iDato.F_Obs Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "F_Obs='" & Dato.F_Obs & "'"
                    Else
                        Filtro &= " AND F_Obs='" & Dato.F_Obs & "'"
                    End If
                End If
                If Dato.Field_is_Email <> iDato.Field_is_Email Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Field_is_Email=" & Dato.Field_is_Email
                    Else
                        Filtro &= " AND Field_is_Email=" & Dato.Field_is_Email
                    End If
                End If
                If Dato.FuncionAutomatica.Trim().ToUpper() <> iDato.FuncionAutomatica.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "FuncionAutomatica='" & ModFunciones.sqlEscape(Dato.FuncionAutomatica) & "'"
                    Else
                        Filtro &= " AND FuncionAutomatica='" & ModFunciones.sqlEscape(Dato.FuncionAutomatica) & "'"
                    End If
                End If
                If Dato.FuncionEsp.Trim().ToUpper() <> iDato.FuncionEsp.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "FuncionEsp='" & ModFunciones.sqlEscape(Dato.FuncionEsp) & "'"
                    Else
                        Filtro &= " AND FuncionEsp='" & ModFunciones.sqlEscape(Dato.FuncionEsp) & "'"
                    End If
                End If
                If Dato.HourType <> iDato.HourType Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "HourType=" & IIf(Dato.HourType = True, 1, 0)
                    Else
                        Filtro &= " AND HourType=" & IIf(Dato.HourType = True, 1, 0)
                    End If
                End If
                If Dato.Id_Dato01 <> iDato.Id_Dato01 Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Id_Dato01=" & Dato.Id_Dato01
                    Else
                        Filtro &= " AND Id_Dato01=" & Dato.Id_Dato01
                    End If
                End If
                If Dato.Idx_Tab <> iDato.Idx_Tab Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Idx_Tab=" & Dato.Idx_Tab
                    Else
                        Filtro &= " AND Idx_Tab=" & Dato.Idx_Tab
                    End If
                End If
                If Dato.Llave.Trim().ToUpper() <> iDato.Llave.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Llave='" & ModFunciones.sqlEscape(Dato.Llave) & "'"
                    Else
                        Filtro &= " AND Llave='" & ModFunciones.sqlEscape(Dato.Llave) & "'"
                    End If
                End If
                If Dato.Longitud <> iDato.Longitud Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Longitud=" & Dato.Longitud
                    Else
                        Filtro &= " AND Longitud=" & Dato.Longitud
                    End If
                End If
                If Dato.Multiple <> iDato.Multiple Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Multiple='" & Dato.Multiple & "'"
                    Else
                        Filtro &= " AND Multiple='" & Dato.Multiple & "'"
                    End If
                End If
                If Dato.Nom_Col.Trim().ToUpper() <> iDato.Nom_Col.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Nom_Col='" & ModFunciones.sqlEscape(Dato.Nom_Col) & "'"
                    Else
                        Filtro &= " AND Nom_Col='" & ModFunciones.sqlEscape(Dato.Nom_Col) & "'"
                    End If
                End If
                If Dato.Nombre.Trim().ToUpper() <> iDato.Nombre.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Nombre='" & ModFunciones.sqlEscape(Dato.Nombre) & "'"
                    Else
                        Filtro &= "AND Nombre='" & ModFunciones.sqlEscape(Dato.Nombre) & "'"
                    End If
                End If
                If Dato.O_Dato <> iDato.O_Dato Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "O_Dato='" & Dato.O_Dato & "'"
                    Else
                        Filtro &= " AND O_Dato='" & Dato.O_Dato & "'"
                    End If
                End If
                If Dato.Oculto.Trim().ToUpper() <> iDato.Oculto.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Oculto='" & ModFunciones.sqlEscape(Dato.Oculto) & "'"
                    Else
                        Filtro &= " AND Oculto='" & ModFunciones.sqlEscape(Dato.Oculto) & "'"
                    End If
                End If
                If Dato.Page_Index <> iDato.Page_Index Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Page_Index=" & Dato.Page_Index
                    Else
                        Filtro &= " AND Page_Index=" & Dato.Page_Index
                    End If
                End If
                If Dato.Plantilla <> iDato.Plantilla Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Plantilla=" & Dato.Plantilla
                    Else
                        Filtro &= " AND Plantilla=" & Dato.Plantilla
                    End If
                End If
                If Dato.Rel_Def <> iDato.Rel_Def Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Rel_Def='" & Dato.Rel_Def & "'"
                    Else
                        Filtro &= " AND Rel_Def='" & Dato.Rel_Def & "'"
                    End If
                End If
                If Dato.SoloLectura.Trim().ToUpper() <> iDato.SoloLectura.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "SoloLectura='" & ModFunciones.sqlEscape(Dato.SoloLectura) & "'"
                    Else
                        Filtro &= " AND SoloLectura='" & ModFunciones.sqlEscape(Dato.SoloLectura) & "'"
                    End If
                End If
                If Dato.Tab_Bng <> iDato.Tab_Bng Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Tab_Bng=" & Dato.Tab_Bng
                    Else
                        Filtro &= " AND Tab_Bng=" & Dato.Tab_Bng
                    End If
                End If
                If Dato.Tipo_Sec <> iDato.Tipo_Sec Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Tipo_Sec='" & Dato.Tipo_Sec & "'"
                    Else
                        Filtro &= " AND Tipo_Sec='" & Dato.Tipo_Sec & "'"
                    End If
                End If
                If Dato.Unico <> iDato.Unico Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Unico='" & Dato.Unico & "'"
                    Else
                        Filtro &= " AND Unico='" & Dato.Unico & "'"
                    End If
                End If
                If Dato.ValidacionEsp.Trim().ToUpper() <> iDato.ValidacionEsp.Trim().ToUpper() Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "ValidacionEsp='" & ModFunciones.sqlEscape(Dato.ValidacionEsp) & "'"
                    Else
                        Filtro &= " AND ValidacionEsp='" & ModFunciones.sqlEscape(Dato.ValidacionEsp) & "'"
                    End If
                End If
                If Dato.Width <> iDato.Width Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Width=" & Dato.Width
                    Else
                        Filtro &= " AND Width='" & Dato.Width & "'"
                    End If
                End If
                If Dato.Multilinea <> iDato.Multilinea Then
                    If Filtro.Trim() = String.Empty Then
                        Filtro &= "Multilinea=" & IIf(Dato.Multilinea = True, 1, 0)
                    Else
                        Filtro &= " AND Multilinea=" & IIf(Dato.Multilinea = True, 1, 0)
                    End If
                End If
                If Filtro.Trim() <> String.Empty Then
                    Filtro = " WHERE " & Filtro
                End If
                ' Only this query uses the ConnectionString parameter. Each result below is built
                ' with New(), which sets its own connection.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT ID_Dato01 , Dato_Gen,Nombre,Tipo_Sec,Idx_Tab,F_Obs,Multiple FROM DATO_GRL_01" & Filtro, ConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim iList() As CLS_DOC_GRL01 = {}
                    For Each iRow As DataRow In dt.Rows
                        ReDim Preserve iList(iList.Length)
                        ' Starting from New() means every column outside the seven keeps its
                        ' initializer value, such as Longitud 50 and Width 112.
                        iList(iList.Length - 1) = New CLS_DOC_GRL01()
                        With iList(iList.Length - 1)
                            .Id_Dato01 = CInt(iRow("ID_Dato01"))
                            .Dato_Gen = iRow("Dato_Gen").ToString().Trim()
                            .Nombre = iRow("Nombre").ToString.Trim
                            .Tipo_Sec = CChar(iRow("Tipo_Sec").ToString().Trim())
                            If Not IsDBNull(iRow("Idx_Tab")) Then
                                .Idx_Tab = CShort(iRow("Idx_Tab"))
                            End If
                            .F_Obs = CChar(iRow("F_Obs").ToString().Trim())

                            .Multiple = CChar(iRow("Multiple").ToString().Trim())
                        End With
                    Next
                    Return iList
                Else
                    Return Nothing
                End If
            Else
                Console.WriteLine("El filtro de búsqueda es Nothing, debe especificar el filtro")
                Return Nothing
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.SimpleHelp_FindBy(CLS_DOC_GRL01):{0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function

End Class
End Namespace
