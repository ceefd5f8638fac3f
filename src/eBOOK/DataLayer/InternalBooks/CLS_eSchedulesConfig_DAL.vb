Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Maps one schedule configuration record to and from the physical table behind the book named
    ''' by BookName. It also uses a loaded configuration to read appointments, statuses, labels and
    ''' resources from other books, whose table names are resolved at run time. Every reader
    ''' resolves its table through CLS_MAESTRA first and throws when no physical table is found, so
    ''' ConnectionString must be set before any call.
    ''' </summary>
    Public Class CLS_eSchedulesConfig_DAL

        ''' <summary>
        ''' NameOf yields the enum member's own name as a string, so the book key follows that
        ''' member if it is renamed; the header table is looked up by this key rather than written
        ''' into the code.
        ''' </summary>
        Public Const BookName As String = NameOf(ModEnumsTables.eSchedulesConfig)

        ''' <summary>
        ''' Stays Nothing after construction when the global configuration is missing or its system
        ''' connection string is empty. Callers must then set it before any method runs, because
        ''' each method passes it straight to CLS_MAESTRA and SqlHelper.
        ''' </summary>
        Public Property ConnectionString As String

        Sub New()
            ' Both checks are needed: the first avoids dereferencing a missing configuration
            ' object, the second keeps an empty string from being assigned as the connection
            ' string.
            If [GLOBAL].CONFIG IsNot Nothing Then
                If Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                    ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                End If
            End If
        End Sub

        '==GetEntityObject==
        Public Function GetEntityObject(Id As Integer) As CLS_eSchedulesConfig_Info
            ' Resolves the header table for this book, reads the row whose Id matches, and builds
            ' the entity from it through the DataRow overload; Nothing comes back when no row
            ' matches.
            Try
                Dim DT As New CLS_MAESTRA With {
                    .ConnectionString = ConnectionString
                }
                ' The physical table name comes from the book definition, not from this class, so
                ' the same code works whichever table the book is bound to.
                Dim HTN = DT.GetHeaderTableName(BookName)
                Dim DTN = DT.GetDetailTableName(BookName)
                If String.IsNullOrWhiteSpace(HTN) Then Throw New Exception(String.Format("El libro '{0}' no se encuentra definido en Formatos o no posee tabla física asignada.", BookName))
                ' Id is an Integer, so formatting it into the statement yields only digits; the
                ' table name is wrapped in brackets so names with spaces still parse.
                Dim dTable = SqlHelper.ExecuteDatatable(String.Format("Select * From [{0}] Where Id={1}", HTN, Id), ConnectionString)
                ' A Nothing table and a table with zero rows are handled alike; if several rows
                ' share the Id, only the first one is read.
                If dTable IsNot Nothing AndAlso dTable.Rows.Count > 0 Then
                    Return GetEntityObject(dTable.Rows(0))
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                ' Any failure, including the missing-table message above, is rewrapped using only
                ' the inner message text; the original exception is not attached as
                ' InnerException, so its stack trace is not carried along.
                Throw New Exception(String.Format("Error al intentar obtener el EntityObject" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Copies columns of the generic book layout (Cod, Nom, TxtNN, NumNN, ValNN, FecNN) into
        ''' named properties. GetFieldValuesList holds the reverse mapping, so a column moved here
        ''' must be moved there too. A DBNull leaves the property at the value the new entity starts
        ''' with, and a column missing from the row makes the DataRow indexer throw, which is
        ''' rewrapped below.
        ''' </summary>
        Private Function GetEntityObject(dRow As DataRow) As CLS_eSchedulesConfig_Info
            Try
                ' A Nothing row yields Nothing instead of an error, matching the no-match result
                ' of the Id overload.
                If dRow Is Nothing Then Return Nothing
                ' StartDateInfo, EndDateInfo and the mapping objects are written into but never
                ' created here, so this relies on a new CLS_eSchedulesConfig_Info already holding
                ' them.
                Dim EO As New CLS_eSchedulesConfig_Info
                With EO
                    ' Id is read back from the table although GetFieldValuesList never sends it;
                    ' the key is owned by the book layer.
                    If Not IsDBNull(dRow("Id")) Then .Id = CInt(dRow("Id"))
                    If Not IsDBNull(dRow("Cod")) Then .Code = CStr(dRow("Cod"))
                    If Not IsDBNull(dRow("Nom")) Then .Name = CStr(dRow("Nom"))
                    If Not IsDBNull(dRow("Description")) Then .Description = CStr(dRow("Description"))
                    If Not IsDBNull(dRow("Val00")) Then .OutOfInterval = CBool(dRow("Val00"))
                    If Not IsDBNull(dRow("Txt01")) Then .AptStartDateTimeOfDay = CStr(dRow("Txt01"))
                    If Not IsDBNull(dRow("Txt02")) Then .AptEndDateTimeOfDay = CStr(dRow("Txt02"))
                    If Not IsDBNull(dRow("Num00")) Then .AppointmentFilterId = CInt(dRow("Num00"))
                    If Not IsDBNull(dRow("Num01")) Then .ResourceFilterId = CInt(dRow("Num01"))
                    If Not IsDBNull(dRow("Txt03")) Then .FlyoutHtmlText = CStr(dRow("Txt03"))
                    If Not IsDBNull(dRow("Num02")) Then .RefreshDataTime = CInt(dRow("Num02"))
                    If Not IsDBNull(dRow("AddProcID")) Then .AddProcessId = CInt(dRow("AddProcID"))
                    If Not IsDBNull(dRow("EditProcID")) Then .EditProcessId = CInt(dRow("EditProcID"))
                    If Not IsDBNull(dRow("DelProcID")) Then .DeleteProcessId = CInt(dRow("DelProcID"))
                    ' Num03 and Num07 hold enum values as integers; CType turns the stored number
                    ' straight into the enum, so a number with no matching member still comes
                    ' through as an unnamed enum value.
                    If Not IsDBNull(dRow("Num03")) Then .StartDateInfo.Type = CType(dRow("Num03"), CLS_eSchedulesConfig_Info.eDateType)
                    If Not IsDBNull(dRow("Num04")) Then .StartDateInfo.IntervalValue = CInt(dRow("Num04"))
                    If Not IsDBNull(dRow("Num05")) Then .StartDateInfo.IntervalType = CType(dRow("Num05"), CLS_eSchedulesConfig_Info.eIntervalType)
                    If Not IsDBNull(dRow("Fec00")) Then .StartDateInfo.StartDate = CDate(dRow("Fec00"))
                    If Not IsDBNull(dRow("Txt04")) Then .StartDateInfo.BookName = CStr(dRow("Txt04"))
                    If Not IsDBNull(dRow("Txt05")) Then .StartDateInfo.FieldName = CStr(dRow("Txt05"))
                    If Not IsDBNull(dRow("Num06")) Then .StartDateInfo.DocumentNumber = CInt(dRow("Num06"))
                    If Not IsDBNull(dRow("Val01")) Then .StartDateInfo.Exclude = CBool(dRow("Val01"))
                    If Not IsDBNull(dRow("Num07")) Then .EndDateInfo.Type = CType(dRow("Num07"), CLS_eSchedulesConfig_Info.eDateType)
                    If Not IsDBNull(dRow("Num08")) Then .EndDateInfo.IntervalType = CType(dRow("Num08"), CLS_eSchedulesConfig_Info.eIntervalType)
                    If Not IsDBNull(dRow("Num09")) Then .EndDateInfo.IntervalValue = CInt(dRow("Num09"))
                    If Not IsDBNull(dRow("Fec01")) Then .EndDateInfo.AptEndDate = CDate(dRow("Fec01"))
                    If Not IsDBNull(dRow("Txt06")) Then .EndDateInfo.BookName = CStr(dRow("Txt06"))
                    If Not IsDBNull(dRow("Txt07")) Then .EndDateInfo.FieldName = CStr(dRow("Txt07"))
                    If Not IsDBNull(dRow("Num10")) Then .EndDateInfo.DocumentNumber = CInt(dRow("Num10"))
                    If Not IsDBNull(dRow("Val02")) Then .EndDateInfo.Exclude = CBool(dRow("Val02"))
                    If Not IsDBNull(dRow("Txt08")) Then .AppointmentDataSource = CStr(dRow("Txt08"))
                    ' Txt09 to Txt18 hold column names in the appointment book, not appointment
                    ' data; GetAppointments wraps them in brackets to build its select list and
                    ' its date filter.
                    If Not IsDBNull(dRow("Txt09")) Then .AppointmentMapping.AppointmentId = CStr(dRow("Txt09"))
                    If Not IsDBNull(dRow("Txt10")) Then .AppointmentMapping.Subject = CStr(dRow("Txt10"))
                    If Not IsDBNull(dRow("Txt11")) Then .AppointmentMapping.Description = CStr(dRow("Txt11"))
                    If Not IsDBNull(dRow("Txt12")) Then .AppointmentMapping.End = CStr(dRow("Txt12"))
                    If Not IsDBNull(dRow("Txt13")) Then .AppointmentMapping.Start = CStr(dRow("Txt13"))
                    If Not IsDBNull(dRow("Txt14")) Then .AppointmentMapping.AllDay = CStr(dRow("Txt14"))
                    If Not IsDBNull(dRow("Txt15")) Then .AppointmentMapping.Label = CStr(dRow("Txt15"))
                    If Not IsDBNull(dRow("Txt16")) Then .AppointmentMapping.Status = CStr(dRow("Txt16"))
                    If Not IsDBNull(dRow("Txt17")) Then .AppointmentMapping.Location = CStr(dRow("Txt17"))
                    If Not IsDBNull(dRow("Txt18")) Then .AppointmentMapping.ResourceId = CStr(dRow("Txt18"))
                    ' The status, label and resource groups follow the same pattern: a data source
                    ' book name, then the column names that GetAppointmentStatuses,
                    ' GetAppointmentLabels, GetResources and GetResourceStatuses select and
                    ' rename.
                    If Not IsDBNull(dRow("Txt19")) Then .AppointmentStatusDataSource = CStr(dRow("Txt19"))
                    If Not IsDBNull(dRow("Txt20")) Then .AppointmentStatusMapping.Id = CStr(dRow("Txt20"))
                    If Not IsDBNull(dRow("Txt21")) Then .AppointmentStatusMapping.DisplayName = CStr(dRow("Txt21"))
                    If Not IsDBNull(dRow("Txt22")) Then .AppointmentStatusMapping.Color = CStr(dRow("Txt22"))
                    If Not IsDBNull(dRow("Txt23")) Then .AppointmentLabelDataSource = CStr(dRow("Txt23"))
                    If Not IsDBNull(dRow("Txt24")) Then .AppointmentLabelMapping.Id = CStr(dRow("Txt24"))
                    If Not IsDBNull(dRow("Txt25")) Then .AppointmentLabelMapping.DisplayName = CStr(dRow("Txt25"))
                    If Not IsDBNull(dRow("Txt26")) Then .AppointmentLabelMapping.Color = CStr(dRow("Txt26"))
                    If Not IsDBNull(dRow("Txt27")) Then .ResourceDataSource = CStr(dRow("Txt27"))
                    If Not IsDBNull(dRow("Txt28")) Then .ResourceMapping.Id = CStr(dRow("Txt28"))
                    If Not IsDBNull(dRow("Txt29")) Then .ResourceMapping.DisplayName = CStr(dRow("Txt29"))
                    If Not IsDBNull(dRow("Txt30")) Then .ResourceMapping.ParentId = CStr(dRow("Txt30"))
                    If Not IsDBNull(dRow("Txt31")) Then .ResourceMapping.StatusId = CStr(dRow("Txt31"))
                    If Not IsDBNull(dRow("Txt32")) Then .ResourceMapping.Image = CStr(dRow("Txt32"))
                    If Not IsDBNull(dRow("Txt33")) Then .ResourceStatusDataSource = CStr(dRow("Txt33"))
                    If Not IsDBNull(dRow("Txt34")) Then .ResourceStatusMapping.Id = CStr(dRow("Txt34"))
                    If Not IsDBNull(dRow("Txt35")) Then .ResourceStatusMapping.DisplayName = CStr(dRow("Txt35"))
                    If Not IsDBNull(dRow("Txt36")) Then .ResourceStatusMapping.Color = CStr(dRow("Txt36"))
                    If Not IsDBNull(dRow("Txt37")) Then .ResourceStatusMapping.Image = CStr(dRow("Txt37"))
                End With
                Return EO
            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener el EntityObject de DataRow" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function

        '==Insert==
        Public Function Insert(EntityObject As CLS_eSchedulesConfig_Info) As Integer
            Try
                ' Rejecting Nothing here keeps GetFieldValuesList from dereferencing a null
                ' entity.
                If EntityObject Is Nothing Then Throw New Exception("No se puede utilizar un EntityObject Nulo")
                ' Id is not in the field list, so the book layer decides the new row's key; the
                ' integer returned is passed back unchanged from Functions.InsertinBook.
                Return Functions.InsertinBook(BookName, GetFieldValuesList(EntityObject), Nothing, ConnectionString)
            Catch ex As Exception
                Dim Msg = String.Format("No se pudo insertar el registro." & vbCrLf & "{0}", ex.Message)
                ' The message is written to the console before being rethrown, so it is still
                ' visible if a caller swallows the exception.
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

        '==Update==
        Public Function Update(EntityObject As CLS_eSchedulesConfig_Info) As Integer
            Try
                If EntityObject Is Nothing Then Throw New Exception("No se puede utilizar un EntityObject Nulo")
                ' The target row is chosen by EntityObject.Id, which is not in the field list, so
                ' Update never changes a record's Id. All columns from GetFieldValuesList are
                ' passed, except the two date columns when their dates fall before 1753.
                Return Functions.UpdateinBook(BookName, GetFieldValuesList(EntityObject), Nothing, EntityObject.Id, ConnectionString)
            Catch ex As Exception
                Dim Msg = String.Format("No se pudo actualizar el registro." & vbCrLf & "{0}", ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

        '==GetFieldValuesList==
        Private Function GetFieldValuesList(EntityObj As CLS_eSchedulesConfig_Info) As List(Of CLS_FieldValues)
            Try
                Dim FieldValues As New List(Of CLS_FieldValues)
                ' 1753-01-01 is the lowest value a SQL Server datetime column accepts. A date
                ' below it, such as an unset Date whose default is 0001-01-01, is left out of the
                ' list rather than sent.
                Dim EP As New DateTime(1753, 1, 1)
                With EntityObj
                    ' Column names here must match GetEntityObject(dRow) one for one. Id is absent
                    ' because Insert leaves it to the book layer and Update passes it separately.
                    FieldValues.Add(New CLS_FieldValues("Cod", .Code, ModEnums.FieldType.Clave))
                    FieldValues.Add(New CLS_FieldValues("Nom", .Name, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Description", .Description, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Val00", .OutOfInterval, ModEnums.FieldType.SiNo))
                    FieldValues.Add(New CLS_FieldValues("Txt01", .AptStartDateTimeOfDay, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt02", .AptEndDateTimeOfDay, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Num00", .AppointmentFilterId, ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Num01", .ResourceFilterId, ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Txt03", .FlyoutHtmlText, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Num02", .RefreshDataTime, ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("AddProcID", .AddProcessId, ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("EditProcID", .EditProcessId, ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("DelProcID", .DeleteProcessId, ModEnums.FieldType.Numero))
                    ' Enums are stored as their integer values through CInt, which is what the
                    ' CType in GetEntityObject converts back.
                    FieldValues.Add(New CLS_FieldValues("Num03", CInt(.StartDateInfo.Type), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Num05", CInt(.StartDateInfo.IntervalType), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Num04", .StartDateInfo.IntervalValue, ModEnums.FieldType.Numero))
                    ' When StartDate is below the floor, Fec00 is simply not in the list, so on
                    ' Update that column is not among the values passed.
                    If .StartDateInfo.StartDate >= EP Then FieldValues.Add(New CLS_FieldValues("Fec00", .StartDateInfo.StartDate, ModEnums.FieldType.Fecha))
                    FieldValues.Add(New CLS_FieldValues("Txt04", .StartDateInfo.BookName, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt05", .StartDateInfo.FieldName, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Num06", .StartDateInfo.DocumentNumber, ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Val01", .StartDateInfo.Exclude, ModEnums.FieldType.SiNo))
                    FieldValues.Add(New CLS_FieldValues("Num07", CInt(.EndDateInfo.Type), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Num08", CInt(.EndDateInfo.IntervalType), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Num09", .EndDateInfo.IntervalValue, ModEnums.FieldType.Numero))
                    If .EndDateInfo.AptEndDate >= EP Then FieldValues.Add(New CLS_FieldValues("Fec01", .EndDateInfo.AptEndDate, ModEnums.FieldType.Fecha))
                    FieldValues.Add(New CLS_FieldValues("Txt06", .EndDateInfo.BookName, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt07", .EndDateInfo.FieldName, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Num10", .EndDateInfo.DocumentNumber, ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Val02", .EndDateInfo.Exclude, ModEnums.FieldType.SiNo))
                    FieldValues.Add(New CLS_FieldValues("Txt08", .AppointmentDataSource, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt09", .AppointmentMapping.AppointmentId, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt10", .AppointmentMapping.Subject, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt11", .AppointmentMapping.Description, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt12", .AppointmentMapping.End, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt13", .AppointmentMapping.Start, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt14", .AppointmentMapping.AllDay, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt15", .AppointmentMapping.Label, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt16", .AppointmentMapping.Status, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt17", .AppointmentMapping.Location, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt18", .AppointmentMapping.ResourceId, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt19", .AppointmentStatusDataSource, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt20", .AppointmentStatusMapping.Id, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt21", .AppointmentStatusMapping.DisplayName, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt22", .AppointmentStatusMapping.Color, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt23", .AppointmentLabelDataSource, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt24", .AppointmentLabelMapping.Id, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt25", .AppointmentLabelMapping.DisplayName, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt26", .AppointmentLabelMapping.Color, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt27", .ResourceDataSource, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt28", .ResourceMapping.Id, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt29", .ResourceMapping.DisplayName, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt30", .ResourceMapping.ParentId, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt31", .ResourceMapping.StatusId, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt32", .ResourceMapping.Image, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt33", .ResourceStatusDataSource, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt34", .ResourceStatusMapping.Id, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt35", .ResourceStatusMapping.DisplayName, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt36", .ResourceStatusMapping.Color, ModEnums.FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues("Txt37", .ResourceStatusMapping.Image, ModEnums.FieldType.Texto))
                End With
                Return FieldValues
            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener GetFieldValuesList." & vbCrLf & "{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Does not remove the row. It writes the negated absolute value of Id into that row's Id
        ''' column, so Id 42 becomes -42, and -42 stays -42. Afterwards GetEntityObject(42) no
        ''' longer finds the record.
        ''' </summary>
        Public Function Delete(Id As Integer) As Integer
            Try
                Dim FieldValues As New List(Of CLS_FieldValues)
                FieldValues.Add(New CLS_FieldValues("Id", CStr(-1 * Math.Abs(Id)), ModEnums.FieldType.Numero))
                ' The row is still located by the Id passed in, and the list holds only the Id
                ' column; the result is whatever Functions.UpdateinBook returns.
                Return Functions.UpdateinBook(BookName, FieldValues, Nothing, Id, ConnectionString)
            Catch ex As Exception
                Dim Msg = String.Format("No se pudo eliminar el registro." & vbCrLf & "{0}", ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

        ''' <summary>
        ''' Returns only Id, Cod and Nom for a lookup list, sorted by code. There is no Where
        ''' clause, so rows given a negative Id by Delete are listed as well.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            Try
                Dim DT As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim HTN = DT.GetHeaderTableName(BookName)
                If String.IsNullOrWhiteSpace(HTN) Then Throw New Exception(String.Format("El libro '{0}' no se encuentra definido en Formatos o no posee tabla física asignada.", BookName))
                Return SqlHelper.ExecuteDatatable(String.Format("Select [Id],[Cod],[Nom] From [{0}] Order By [Cod]", HTN), ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener Tabla de Ayuda" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Looks up the Id for a code. Single quotes in Code are doubled so the value stays inside
        ''' the SQL string literal, and a Nothing code is searched as an empty string. The result is
        ''' 0 when no row matches or the Id is NULL; with duplicate codes, ExecuteScalar returns the
        ''' first row's Id.
        ''' </summary>
        Public Function GetId(Code As String) As Integer
            Try
                Dim DT As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim HTN = DT.GetHeaderTableName(BookName)
                If String.IsNullOrWhiteSpace(HTN) Then Throw New Exception(String.Format("El libro '{0}' no se encuentra definido en Formatos o no posee tabla física asignada.", BookName))
                Dim obj As Object
                obj = SqlHelper.ExecuteScalar(String.Format("Select [Id] From [{0}] Where Cod='{1}'", HTN, If(Code, String.Empty).Replace("'", "''")), ConnectionString)
                If obj IsNot Nothing AndAlso Not IsDBNull(obj) Then Return CInt(obj)
                Return 0
            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener Id" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Reads one date field from any book by Id. The BookName parameter hides the class
        ''' constant inside this method, so the table is resolved from the caller's book. If no row
        ''' is found or the value is NULL, the function ends without Return and gives the default
        ''' Date, 0001-01-01 at midnight; GetStartDate and GetEndDate then raise that to 1900-01-01.
        ''' </summary>
        Public Function GetDate(BookName As String, FieldName As String, Id As Integer) As Date
            Try
                Dim DT As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim HTN = DT.GetHeaderTableName(BookName)
                If String.IsNullOrWhiteSpace(HTN) Then Throw New Exception(String.Format("El libro '{0}' no se encuentra definido en Formatos o no posee tabla física asignada.", BookName))
                ' FieldName is placed in brackets as a column name; ExecuteScalar reads only the
                ' first column of the first row.
                Dim obj = SqlHelper.ExecuteScalar(String.Format("Select [{1}] From [{0}] Where Id={2}", HTN, FieldName, Id), ConnectionString)
                If obj IsNot Nothing AndAlso Not IsDBNull(obj) Then Return Convert.ToDateTime(obj)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener la Fecha" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Builds and runs one query over the appointment book named by AppointmentDataSource,
        ''' limited to a date window computed from the configuration. Mapped columns come back under
        ''' fixed aliases such as Subject, Start and End. Optional time-of-day settings then
        ''' overwrite the time part of Start and End, and Decimal columns are turned into Double
        ''' before returning.
        ''' </summary>
        Public Function GetAppointments(SchedulesConfigInfo As CLS_eSchedulesConfig_Info, Filter As String) As DataTable
            Try
                Dim DT As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim HTN = DT.GetHeaderTableName(SchedulesConfigInfo.AppointmentDataSource)
                If String.IsNullOrWhiteSpace(HTN) Then Throw New Exception(String.Format("El libro '{0}' no se encuentra definido en Formatos o no posee tabla física asignada.", BookName))

                ' The window is anchored on today's date at midnight. The start rule is evaluated
                ' against today, but the end rule is evaluated against the computed start. For
                ' example, start Interval/Month with IntervalValue 1 gives the first of next
                ' month, and end Interval/Month with IntervalValue 0 then gives the last day of
                ' that same next month.
                Dim CurrentDate As Date = Now.Date
                Dim AptStartDate As Date = GetStartDate(CurrentDate, SchedulesConfigInfo.StartDateInfo)
                Dim AptEndDate As Date = GetEndDate(AptStartDate, SchedulesConfigInfo.EndDateInfo)
                ' If the end rule lands before the start, the window collapses to the single start
                ' day instead of an inverted range.
                If AptEndDate < AptStartDate Then AptEndDate = AptStartDate

                ' Seeded with the table's own Id column, so the builder is never empty and each
                ' mapped column below is always preceded by a comma.
                Dim SelectList As New Text.StringBuilder("Id")

                ' Only mapped columns are selected. Each is bracketed and renamed, so callers see
                ' the same column names whatever the source book calls them; an unmapped field is
                ' simply absent from the result table.
                With SchedulesConfigInfo.AppointmentMapping
                    If Not String.IsNullOrWhiteSpace(.AppointmentId) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .AppointmentId, "AppointmentId"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.Subject) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Subject, "Subject"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.Description) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Description, "Description"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.Start) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Start, "Start"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.[End]) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .[End], "End"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.ResourceId) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .ResourceId, "ResourceId"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.Status) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Status, "Status"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.Label) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Label, "Label"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.Location) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Location, "Location"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.AllDay) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .AllDay, "AllDay"))
                    End If
                End With

                ' When flyout text is set, each value in the book's EU column that appears in that
                ' text wrapped in # signs, compared without case, is appended to the select list
                ' in that same #NAME# form. This is skipped when a mapped column already uses that
                ' alias. Example: EU value "subject" matches "#SUBJECT#" in the text, but the list
                ' already holds "] AS [SUBJECT]" from the Subject mapping, so nothing is added.
                If Not String.IsNullOrWhiteSpace(SchedulesConfigInfo.FlyoutHtmlText) Then
                    Dim DTE = SqlHelper.ExecuteDatatable(String.Format("Select EU From [{0}]", HTN), ConnectionString)
                    If DTE IsNot Nothing AndAlso DTE.Rows.Count > 0 Then
                        For Each iRow As DataRow In DTE.Rows
                            ' ToString turns a NULL EU into an empty string, which the next check
                            ' skips.
                            Dim iEU = iRow("EU").ToString.ToUpper.Trim()
                            If Not String.IsNullOrWhiteSpace(iEU) Then
                                If SchedulesConfigInfo.FlyoutHtmlText.ToUpper.Contains(String.Format("#{0}#", iEU)) Then
                                    ' Upper-casing the list also turns the alias keyword "As" into
                                    ' "AS", which is why the probe spells it in capitals.
                                    If Not SelectList.ToString.ToUpper.Contains(String.Format("] AS [{0}]", iEU)) Then
                                        If SelectList.Length > 0 Then SelectList.Append(",")
                                        SelectList.Append(String.Format("#{0}#", iEU))
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' Dates are sent as date-only text in year-month-day order, so each bound means
                ' midnight at the start of that day.
                Dim DBStringFormat As String = "yyyy-MM-dd"

                Dim DateFilter As New Text.StringBuilder
                With SchedulesConfigInfo.AppointmentMapping
                    ' OutOfInterval selects an overlap test: an appointment is kept when it starts
                    ' before the window end and ends after the window start, so ones that begin
                    ' earlier or run past the window are included. Otherwise only appointments
                    ' lying wholly inside are kept. Because the bounds are midnights, in that
                    ' second mode an End later than midnight on AptEndDate's own day already fails
                    ' the test.
                    If SchedulesConfigInfo.OutOfInterval Then
                        DateFilter.AppendFormat("([{0}] < '{1}' And [{2}] > '{3}')", .Start, AptEndDate.ToString(DBStringFormat), .[End], AptStartDate.ToString(DBStringFormat))
                    Else
                        DateFilter.AppendFormat("([{0}] >= '{1}' And [{2}] <= '{3}')", .Start, AptStartDate.ToString(DBStringFormat), .[End], AptEndDate.ToString(DBStringFormat))
                    End If
                End With

                Dim SqlQuery As New Text.StringBuilder
                ' Filter is appended verbatim after " And ". A Nothing, empty or blank Filter adds
                ' nothing, because String.Format renders Nothing as empty.
                SqlQuery.AppendFormat("Select {1} From [{0}] " &
                                        "Where {2}{3}",
                                        HTN,
                                        SelectList.ToString,
                                        DateFilter.ToString,
                                        If(String.IsNullOrWhiteSpace(Filter), Nothing, " And " & Filter.Trim)
                                     )

                ' The rows are edited in place below and only then copied by GetCleanDataTable.
                Dim Resultado As DataTable = SqlHelper.ExecuteDatatable(SqlQuery.ToString, ConnectionString)

                Dim AptStartDateTimeOfDay_OK As Boolean = False
                Dim AptStartDateTimeOfDay As New TimeSpan
                ' A time of day configured as text, for example "08:30", parses to 8 hours 30
                ' minutes. Text that does not parse leaves the flag False, and that override is
                ' skipped without an error.
                If Not String.IsNullOrWhiteSpace(SchedulesConfigInfo.AptStartDateTimeOfDay) Then
                    AptStartDateTimeOfDay_OK = TimeSpan.TryParse(SchedulesConfigInfo.AptStartDateTimeOfDay, AptStartDateTimeOfDay)
                End If

                Dim AptEndDateTimeOfDay_OK As Boolean = False
                Dim AptEndDateTimeOfDay As New TimeSpan
                If Not String.IsNullOrWhiteSpace(SchedulesConfigInfo.AptEndDateTimeOfDay) Then
                    AptEndDateTimeOfDay_OK = TimeSpan.TryParse(SchedulesConfigInfo.AptEndDateTimeOfDay, AptEndDateTimeOfDay)
                End If

                ' The loop reads the aliased Start and End columns, so it relies on those mappings
                ' being selected; rows with blank values are left alone. Each value keeps its date
                ' and takes the configured hours, minutes and seconds: 14:10 on some day with
                ' "08:30" becomes 08:30:00 on the same day.
                If AptStartDateTimeOfDay_OK OrElse AptEndDateTimeOfDay_OK Then
                    With SchedulesConfigInfo.AppointmentMapping
                        For Each iRow As DataRow In Resultado.Rows

                            If AptStartDateTimeOfDay_OK AndAlso Not String.IsNullOrWhiteSpace(iRow("Start").ToString) Then
                                Try
                                    ' The value is turned into text and parsed back, so the round
                                    ' trip follows the current culture's date format.
                                    Dim AptStartDate_Tmp As Date = Convert.ToDateTime(iRow("Start").ToString)
                                    iRow("Start") = New Date(AptStartDate_Tmp.Year, AptStartDate_Tmp.Month, AptStartDate_Tmp.Day, AptStartDateTimeOfDay.Hours, AptStartDateTimeOfDay.Minutes, AptStartDateTimeOfDay.Seconds)
                                Catch ex As Exception
                                    ' The inner message is wrapped again by the outer Catch, so a
                                    ' caller sees both the appointment error and the time-setting
                                    ' error text.
                                    Throw New Exception(String.Format("Error al intentar establecer la hora de inicio de servicio." & vbCrLf & "{0}", ex.Message))
                                End Try
                            End If

                            If AptEndDateTimeOfDay_OK AndAlso Not String.IsNullOrWhiteSpace(iRow("End").ToString) Then
                                Try
                                    Dim AptEndDate_Tmp As Date = Convert.ToDateTime(iRow("End").ToString)
                                    iRow("End") = New Date(AptEndDate_Tmp.Year, AptEndDate_Tmp.Month, AptEndDate_Tmp.Day, AptEndDateTimeOfDay.Hours, AptEndDateTimeOfDay.Minutes, AptEndDateTimeOfDay.Seconds)
                                Catch ex As Exception
                                    Throw New Exception(String.Format("Error al intentar establecer la hora de fin de servicio." & vbCrLf & "{0}", ex.Message))
                                End Try
                            End If

                        Next
                    End With
                End If

                ' Returns a copy of the edited rows, not the table SqlHelper produced.
                Return GetCleanDataTable(Resultado)

            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener Citas" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns the distinct combinations of Id, DisplayName and Color from the book named by
        ''' AppointmentStatusDataSource, each renamed to a fixed alias; only mapped fields are
        ''' selected. Order By 1 sorts by the first selected column, which is Id when Id is mapped
        ''' and otherwise the next mapped field.
        ''' </summary>
        Public Function GetAppointmentStatuses(SchedulesConfigInfo As CLS_eSchedulesConfig_Info) As DataTable
            Try
                Dim DT As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim HTN = DT.GetHeaderTableName(SchedulesConfigInfo.AppointmentStatusDataSource)
                If String.IsNullOrWhiteSpace(HTN) Then Throw New Exception(String.Format("El libro '{0}' no se encuentra definido en Formatos o no posee tabla física asignada.", BookName))

                ' Unlike GetAppointments, the list starts empty, so the first mapped column gets
                ' no leading comma.
                Dim SelectList As New Text.StringBuilder()
                With SchedulesConfigInfo.AppointmentStatusMapping
                    If Not String.IsNullOrWhiteSpace(.Id) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Id, "Id"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.DisplayName) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .DisplayName, "DisplayName"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.Color) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Color, "Color"))
                    End If
                End With

                Dim SqlQuery As New Text.StringBuilder
                ' Distinct removes repeated rows, so the source book may carry the same status on
                ' many records and each one still appears once.
                SqlQuery.AppendFormat("Select Distinct {1} From [{0}] " &
                                      "Order By 1",
                                        HTN,
                                        SelectList.ToString
                                    )

                Dim Resultado As DataTable = SqlHelper.ExecuteDatatable(SqlQuery.ToString, ConnectionString)
                Return GetCleanDataTable(Resultado)

            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener Estatus de Citas" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Same shape as GetAppointmentStatuses, but it reads labels from the book named by
        ''' AppointmentLabelDataSource through AppointmentLabelMapping.
        ''' </summary>
        Public Function GetAppointmentLabels(SchedulesConfigInfo As CLS_eSchedulesConfig_Info) As DataTable
            Try
                Dim DT As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim HTN = DT.GetHeaderTableName(SchedulesConfigInfo.AppointmentLabelDataSource)
                If String.IsNullOrWhiteSpace(HTN) Then Throw New Exception(String.Format("El libro '{0}' no se encuentra definido en Formatos o no posee tabla física asignada.", BookName))

                Dim SelectList As New Text.StringBuilder()
                With SchedulesConfigInfo.AppointmentLabelMapping
                    If Not String.IsNullOrWhiteSpace(.Id) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Id, "Id"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.DisplayName) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .DisplayName, "DisplayName"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.Color) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Color, "Color"))
                    End If
                End With

                Dim SqlQuery As New Text.StringBuilder
                SqlQuery.AppendFormat("Select Distinct {1} From [{0}] " &
                                      "Order By 1",
                                        HTN,
                                        SelectList.ToString
                                    )

                Dim Resultado As DataTable = SqlHelper.ExecuteDatatable(SqlQuery.ToString, ConnectionString)
                Return GetCleanDataTable(Resultado)

            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener Etiquetas de Citas" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Reads distinct Id, DisplayName, ParentId and StatusId from the book named by
        ''' ResourceDataSource, with the same alias and ordering rules as the status readers.
        ''' ResourceMapping.Image is stored with the configuration but is not in this select list.
        ''' </summary>
        Public Function GetResources(SchedulesConfigInfo As CLS_eSchedulesConfig_Info, Filter As String) As DataTable
            Try
                Dim DT As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim HTN = DT.GetHeaderTableName(SchedulesConfigInfo.ResourceDataSource)
                If String.IsNullOrWhiteSpace(HTN) Then Throw New Exception(String.Format("El libro '{0}' no se encuentra definido en Formatos o no posee tabla física asignada.", BookName))

                Dim SelectList As New Text.StringBuilder()
                With SchedulesConfigInfo.ResourceMapping
                    If Not String.IsNullOrWhiteSpace(.Id) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Id, "Id"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.DisplayName) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .DisplayName, "DisplayName"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.ParentId) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .ParentId, "ParentId"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.StatusId) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .StatusId, "StatusId"))
                    End If
                End With

                Dim SqlQuery As New Text.StringBuilder
                ' "Where 1=1" keeps the Where clause valid when no filter follows, so the optional
                ' filter can always start with " And ".
                SqlQuery.AppendFormat("Select Distinct {1} From [{0}] Where 1=1{2} " &
                                      "Order By 1",
                                        HTN,
                                        SelectList.ToString,
                                        If(String.IsNullOrWhiteSpace(Filter), Nothing, " And " & Filter.Trim)
                                    )

                Dim Resultado As DataTable = SqlHelper.ExecuteDatatable(SqlQuery.ToString, ConnectionString)
                Return GetCleanDataTable(Resultado)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener Estatus de Citas" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as the other status readers, with an Image column added, so up to four
        ''' fields are selected from the book named by ResourceStatusDataSource.
        ''' </summary>
        Public Function GetResourceStatuses(SchedulesConfigInfo As CLS_eSchedulesConfig_Info) As DataTable
            Try
                Dim DT As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim HTN = DT.GetHeaderTableName(SchedulesConfigInfo.ResourceStatusDataSource)
                If String.IsNullOrWhiteSpace(HTN) Then Throw New Exception(String.Format("El libro '{0}' no se encuentra definido en Formatos o no posee tabla física asignada.", BookName))

                Dim SelectList As New Text.StringBuilder()
                With SchedulesConfigInfo.ResourceStatusMapping
                    If Not String.IsNullOrWhiteSpace(.Id) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Id, "Id"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.DisplayName) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .DisplayName, "DisplayName"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.Color) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Color, "Color"))
                    End If
                    If Not String.IsNullOrWhiteSpace(.Image) Then
                        If SelectList.Length > 0 Then SelectList.Append(",")
                        SelectList.Append(String.Format("[{0}] As [{1}]", .Image, "Image"))
                    End If
                End With

                Dim SqlQuery As New Text.StringBuilder
                SqlQuery.AppendFormat("Select Distinct {1} From [{0}] " &
                                      "Order By 1",
                                        HTN,
                                        SelectList.ToString
                                    )

                Dim Resultado As DataTable = SqlHelper.ExecuteDatatable(SqlQuery.ToString, ConnectionString)
                Return GetCleanDataTable(Resultado)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener Estatus de Recursos" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Computes the first day of the service window from BaseDate and the rule in
        ''' StartDateInfo. HelpTable reads the date from another record, while StaticDate and
        ''' Interval/Fixed use the stored StartDate. The remaining interval types count whole
        ''' periods from BaseDate by IntervalValue, which may be negative to reach back in time.
        ''' </summary>
        Public Function GetStartDate(BaseDate As DateTime, StartDateInfo As CLS_eSchedulesConfig_Info.CLS_StartDate_Info) As Date
            Try
                ' 1900-01-01 is both the result for a Type or IntervalType not matched below and
                ' the floor applied afterwards.
                Dim EP As New DateTime(1900, 1, 1)
                Dim SD As Date = EP
                With StartDateInfo
                    ' IntervalType and IntervalValue are consulted only when Type is Interval; the
                    ' other types ignore them.
                    Select Case .Type
                        Case CLS_eSchedulesConfig_Info.eDateType.HelpTable
                            Try
                                ' BookName, FieldName and DocumentNumber point at another book's
                                ' record, and DocumentNumber is used as that record's Id.
                                SD = GetDate(.BookName, .FieldName, .DocumentNumber)
                            Catch ex As Exception
                                Throw New Exception(String.Format("No se pudo obtener la fecha inicial desde {0}.{1}{2}", .BookName, .FieldName, ex.Message))
                            End Try
                        Case CLS_eSchedulesConfig_Info.eDateType.StaticDate
                            SD = .StartDate
                        Case CLS_eSchedulesConfig_Info.eDateType.Interval
                            Select Case .IntervalType
                                Case CLS_eSchedulesConfig_Info.eIntervalType.Day
                                    SD = BaseDate
                                Case CLS_eSchedulesConfig_Info.eIntervalType.Fixed
                                    SD = .StartDate
                                Case CLS_eSchedulesConfig_Info.eIntervalType.Year
                                    ' IntervalValue 0 gives 1 January of BaseDate's year, 1 gives
                                    ' the next year and -1 the previous one.
                                    SD = New Date(BaseDate.Year, 1, 1).AddYears(.IntervalValue)
                                Case CLS_eSchedulesConfig_Info.eIntervalType.Month
                                    ' Always the first of a month: a BaseDate in mid-month with
                                    ' IntervalValue 2 gives the first day of the month two ahead.
                                    SD = New Date(BaseDate.Year, BaseDate.Month, 1).AddMonths(.IntervalValue)
                                Case CLS_eSchedulesConfig_Info.eIntervalType.Week
                                    ' Subtracting DayOfWeek goes back to that week's Sunday, then
                                    ' 7 * IntervalValue moves whole weeks. A Wednesday (3) with
                                    ' IntervalValue 0 goes back 3 days to Sunday; with
                                    ' IntervalValue 1 it goes to the next Sunday, 4 days ahead.
                                    SD = BaseDate.AddDays(7 * .IntervalValue - CInt(BaseDate.DayOfWeek)) ''DateTime.DayOfWeek: Indicates the day of the week. The return value is one of the DayOfWeek values that indicates the day of the week, where Sunday is 0, Monday is 1, and so on
                                Case CLS_eSchedulesConfig_Info.eIntervalType.NextDays
                                    ' Shifts by exactly IntervalValue days, so 0 gives BaseDate
                                    ' itself, the same as Day.
                                    SD = BaseDate.AddDays(.IntervalValue)
                            End Select
                    End Select
                End With

                ' The floor is applied before Exclude, so an excluded start is never earlier than
                ' 1900-01-02.
                If SD < EP Then SD = EP
                ' Exclude drops the computed day itself and starts the window on the following
                ' day.
                If StartDateInfo.Exclude Then SD = SD.AddDays(1)
                Return SD
            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar el establecer Fecha de Inicio de Servicio." & vbCrLf & "{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Mirror of GetStartDate for the last day of the window, using AptEndDate where the start
        ''' uses StartDate; GetAppointments passes the computed start date as BaseDate.
        ''' </summary>
        Public Function GetEndDate(BaseDate As DateTime, EndDateInfo As CLS_eSchedulesConfig_Info.CLS_EndDate_Info) As Date
            Try
                Dim EP As New DateTime(1900, 1, 1)
                Dim ED As Date = EP
                Dim TMP As Date
                With EndDateInfo
                    Select Case .Type
                        Case CLS_eSchedulesConfig_Info.eDateType.HelpTable
                            Try
                                ED = GetDate(.BookName, .FieldName, .DocumentNumber)
                            Catch ex As Exception
                                Throw New Exception(String.Format("No se pudo obtener la fecha final desde {0}.{1}{2}", .BookName, .FieldName, ex.Message))
                            End Try
                        Case CLS_eSchedulesConfig_Info.eDateType.StaticDate
                            ED = .AptEndDate
                        Case CLS_eSchedulesConfig_Info.eDateType.Interval
                            Select Case .IntervalType
                                Case CLS_eSchedulesConfig_Info.eIntervalType.Day
                                    ED = BaseDate
                                Case CLS_eSchedulesConfig_Info.eIntervalType.Fixed
                                    ED = .AptEndDate
                                Case CLS_eSchedulesConfig_Info.eIntervalType.Year
                                    TMP = New Date(BaseDate.Year, 1, 1)
                                    ' The first of BaseDate's year, plus 1 + IntervalValue years,
                                    ' minus one day, gives 31 December of the year IntervalValue
                                    ' years ahead; 0 gives the end of BaseDate's own year.
                                    TMP = TMP.AddYears(1 + .IntervalValue)
                                    ED = TMP.AddDays(-1)
                                Case CLS_eSchedulesConfig_Info.eIntervalType.Month
                                    TMP = New Date(BaseDate.Year, BaseDate.Month, 1)
                                    ' Stepping to the first of the following month and back one
                                    ' day lands on the real last day, whether the month has 28,
                                    ' 29, 30 or 31 days.
                                    TMP = TMP.AddMonths(1 + .IntervalValue)
                                    ED = TMP.AddDays(-1)
                                Case CLS_eSchedulesConfig_Info.eIntervalType.Week
                                    ' Adding 6 after going back to Sunday lands on Saturday of the
                                    ' target week, so a Week rule with the same IntervalValue in
                                    ' both start and end spans Sunday to Saturday.
                                    ED = BaseDate.AddDays(7 * .IntervalValue - CInt(BaseDate.DayOfWeek) + 6) ''DateTime.DayOfWeek: Indicates the day of the week. The return value is one of the DayOfWeek values that indicates the day of the week, where Sunday is 0, Monday is 1, and so on
                                Case CLS_eSchedulesConfig_Info.eIntervalType.NextDays
                                    ' Ends the window IntervalValue days after BaseDate; since
                                    ' BaseDate is the computed start in GetAppointments, this
                                    ' counts from the start, not from today.
                                    ED = BaseDate.AddDays(.IntervalValue)
                            End Select
                    End Select
                End With

                ' Exclude is applied before the floor here, the reverse of GetStartDate, so an
                ' excluded end can still sit at 1900-01-01 but never below it.
                If EndDateInfo.Exclude Then ED = ED.AddDays(-1)
                If ED < EP Then ED = EP
                Return ED
            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar el establecer Fecha de Fin de Servicio." & vbCrLf & "{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns Num03, the column holding StartDateInfo.Type, as Id, together with the Nom03
        ''' column as Name, for the single configuration row with this Id.
        ''' </summary>
        Public Function GetDate_Types(Id As Integer) As DataTable
            Try
                Dim DT As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim HTN = DT.GetHeaderTableName(BookName)
                If String.IsNullOrWhiteSpace(HTN) Then Throw New Exception(String.Format("El libro '{0}' no se encuentra definido en Formatos o no posee tabla física asignada.", BookName))
                Return SqlHelper.ExecuteDatatable(String.Format("Select [Num03] as Id,[Nom03] as Name From [{0}] Where Id={1}", HTN, Id), ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener Tipos de Fechas" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Copies the rows into a clone of the schema in which Decimal columns are retyped to
        ''' Double; each imported value is stored under the new column type. Retyping happens only
        ''' when there are rows, so an empty result keeps its original Decimal columns.
        ''' </summary>
        Private Function GetCleanDataTable(dTable As DataTable) As DataTable
            Try
                Dim DT As DataTable = dTable.Clone
                If dTable IsNot Nothing AndAlso dTable.Rows.Count > 0 Then
                    ' A column's DataType can be changed here because the cloned table does not
                    ' hold any rows yet.
                    For Each iDatatypeColumn In DT.Columns
                        If CType(iDatatypeColumn, Data.DataColumn).DataType = GetType(Decimal) Then
                            CType(iDatatypeColumn, Data.DataColumn).DataType = GetType(Double)
                        End If
                    Next
                    ' Rows are imported one by one in their original order, and the returned table
                    ' holds these copies rather than the source rows.
                    For i = 0 To dTable.Rows.Count - 1
                        DT.ImportRow(dTable.Rows(i))
                    Next
                End If
                Return DT

            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar obtener Datos" & vbCrLf & "{0}", ex.Message))
            End Try
        End Function

    End Class

End Namespace
