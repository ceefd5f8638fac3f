' Maps events on task-list items to and from rows of the TRAMITES_TRD.TL_TASKLIST_LOG table.
' Insert writes the current field values as a new row. The two-argument constructor fills the
' fields from the first row that matches a list id and an event date. findBy builds a filter from
' whichever properties of a sample object differ from a freshly built instance. All three put the
' values straight into SQL text, strings through sqlEscape and dates through sqlDate, and run it
' on CONFIG.WelraviaConnectionString.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA

Namespace Welravia.DataLayer
	Public Class CLS_TASKLIST_LOG
#Region "Declaraciones"
		Private m_TaskList_id As Integer
		Private m_TaskList_Name As String = String.Empty
		Private m_Item_Id As Integer
		Private m_Item_Desc As String = String.Empty
		Private m_Item_Order As Integer
		Private m_Event_Type As Integer
		''' <summary>
		''' Starts as today's date at midnight, and findBy takes a date equal to that default as
		''' "not set".
		''' </summary>
		Private m_Event_Date As Date = Today
		Private m_Event_Desc As String = String.Empty
		Private m_Event_Result As Integer
		''' <summary>
		''' Read from gUsuario.Iniciales each time an instance is built, so new entries carry it
		''' unless overwritten, and findBy ignores a filter equal to it.
		''' </summary>
		Private m_Event_User As String = gUsuario.Iniciales
#End Region
#Region "Constructores"
		Public Sub New()
			MyBase.New()
		End Sub
		''' <summary>
		''' Fields come from the database when a row matches; otherwise every field keeps its
		''' default, and the arguments themselves are not stored.
		''' </summary>
		Public Sub New(TaskList_Id As Integer, Event_Date As Date)
			MyBase.New()

			Me.Load(TaskList_Id, Event_Date)
		End Sub

#End Region
#Region "Propiedades"
		Public Property TaskList_id As Integer
			Get
				Return m_TaskList_id
			End Get
			Set(Value As Integer)
				m_TaskList_id = Value
			End Set
		End Property
		Public Property TaskList_Name As String
			Get
				Return m_TaskList_Name
			End Get
			Set(Value As String)
				m_TaskList_Name = Value
			End Set
		End Property
		Public Property Item_Id As Integer
			Get
				Return m_Item_Id
			End Get
			Set(Value As Integer)
				m_Item_Id = Value
			End Set
		End Property
		Public Property Item_Desc As String
			Get
				Return m_Item_Desc
			End Get
			Set(Value As String)
				m_Item_Desc = Value
			End Set
		End Property
		Public Property Item_Order As Integer
			Get
				Return m_Item_Order
			End Get
			Set(Value As Integer)
				m_Item_Order = Value
			End Set
		End Property
		Public Property Event_Type As Integer
			Get
				Return m_Event_Type
			End Get
			Set(Value As Integer)
				m_Event_Type = Value
			End Set
		End Property
		Public Property Event_Date As DateTime
			Get
				Return m_Event_Date
			End Get
			Set(Value As DateTime)
				m_Event_Date = Value
			End Set
		End Property
		Public Property Event_Desc As String
			Get
				Return m_Event_Desc
			End Get
			Set(Value As String)
				m_Event_Desc = Value
			End Set
		End Property
		Public Property Event_Result As Integer
			Get
				Return m_Event_Result
			End Get
			Set(Value As Integer)
				m_Event_Result = Value
			End Set
		End Property
		Public Property Event_User As String
			Get
				Return m_Event_User
			End Get
			Set(Value As String)
				m_Event_User = Value
			End Set
		End Property
#End Region
#Region "Metodos"
		''' <summary>
		''' The ten columns are listed in the same order as the values that follow, so adding a
		''' column means editing both lists in step.
		''' </summary>
		Public Function Insert() As Integer
			Try

				Insert = ExecuteScalar("INSERT INTO TRAMITES_TRD.TL_TASKLIST_LOG " &
				 "(TaskList_id,TaskList_Name,Item_Id,Item_Desc,Item_Order,Event_Type,Event_Date,Event_Desc,Event_Result,Event_User) " &
									  "VALUES (" & CStr(m_TaskList_id) & ",'" & sqlEscape(m_TaskList_Name) & "'," & CStr(m_Item_Id) & ",'" & sqlEscape(m_Item_Desc) & "'," & CStr(m_Item_Order) & "," & CStr(Me.m_Event_Type) & ",'" & sqlDate(m_Event_Date) & "','" & sqlEscape(m_Event_Desc) & "'," & CStr(m_Event_Result) & ",'" & sqlEscape(m_Event_User) & "')", CONFIG.WelraviaConnectionString)

			Catch e As Exception
				Console.WriteLine("Insert: {0}:{1}", e.TargetSite.Name, e.Message)
				' Callers can tell a failure by -1; any other result is whatever ExecuteScalar
				' returns for the statement.
				Insert = -1
			End Try
		End Function
		''' <summary>
		''' The event is matched on its list and on the date text that sqlDate produces. Only the first
		''' matching row is read.
		''' </summary>
		Private Sub Load(TaskList_Id As Integer, Event_Date As Date)
			Try
				Dim dt As DataTable = ExecuteDatatable("SELECT * FROM TRAMITES_TRD.TL_TASKLIST_LOG " &
					 "WHERE TaskList_Id=" & CStr(TaskList_Id) & " AND Event_Date='" & sqlDate(Event_Date) & "'", CONFIG.WelraviaConnectionString)

				' With no matching row, or when the query throws and the catch below swallows it,
				' the object is left exactly as the field initialisers made it.
				If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

					' Numeric and date columns are copied only when not null, so a null column
					' leaves the field's default, for example 0 or today.
					If Not IsDBNull(dt.Rows(0).Item("TaskList_id")) Then
						m_TaskList_id = dt.Rows(0).Item("TaskList_id")
					End If
					' A null text column becomes an empty string, because DBNull.ToString returns
					' String.Empty, and any padding is trimmed.
					m_TaskList_Name = dt.Rows(0).Item("TaskList_Name").ToString.Trim
					If Not IsDBNull(dt.Rows(0).Item("Item_Id")) Then
						m_Item_Id = dt.Rows(0).Item("Item_Id")
					End If
					m_Item_Desc = dt.Rows(0).Item("Item_Desc").ToString.Trim
					If Not IsDBNull(dt.Rows(0).Item("Item_Order")) Then
						m_Item_Order = dt.Rows(0).Item("Item_Order")
					End If
					If Not IsDBNull(dt.Rows(0).Item("Event_Type")) Then
						m_Event_Type = dt.Rows(0).Item("Event_Type")
					End If
					If Not IsDBNull(dt.Rows(0).Item("Event_Date")) Then
						m_Event_Date = dt.Rows(0).Item("Event_Date")
					End If
					m_Event_Desc = dt.Rows(0).Item("Event_Desc").ToString.Trim
					If Not IsDBNull(dt.Rows(0).Item("Event_Result")) Then
						m_Event_Result = dt.Rows(0).Item("Event_Result")
					End If
					m_Event_User = dt.Rows(0).Item("Event_User").ToString.Trim
				End If
			Catch e As Exception
				Console.WriteLine("Load: {0}:{1}", e.TargetSite.Name, e.Message)
			End Try
		End Sub
		''' <summary>
		''' Produces a 24-character ISO-style text in the invariant culture, so a time of 9:05 a.m.
		''' ends in "T09:05:00.000" whatever the machine's regional settings are.
		''' </summary>
		Private Shared Function sqlDate(d As Date) As String
			Return d.ToString("yyyy-MM-dd'T'HH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture)
		End Function
		''' <summary>
		''' Works as a query by example: each property of the sample that differs from a new
		''' instance adds an equality condition, and all conditions are joined with AND.
		''' </summary>
		Public Shared Function findBy(TaskListLog As CLS_TASKLIST_LOG) As CLS_TASKLIST_LOG()
			Dim listaTaskLog As CLS_TASKLIST_LOG() = Nothing

			Try
				If TaskListLog IsNot Nothing Then
					Dim sql As String = String.Empty
					' The reference instance holds the defaults: 0 for numbers, empty text,
					' today's date and the current user's initials. So a filter on Event_Result =
					' 0, on today's midnight date, or on the current user is silently dropped.
					Dim defaultTaskList_Log As New CLS_TASKLIST_LOG

					' Dates are compared exactly, so a sample date of today at 10:00 differs from
					' the midnight default and is filtered on with its full time.
					If TaskListLog.Event_Date <> defaultTaskList_Log.Event_Date Then
						If sql.Trim = String.Empty Then
							sql &= "Event_Date='" & sqlDate(TaskListLog.Event_Date) & "'"
						Else
							sql &= " AND Event_Date='" & sqlDate(TaskListLog.Event_Date) & "'"
						End If
					End If
					' Text counts as set only when it differs after trimming and ignoring case.
					' The condition itself uses the untrimmed value as given.
					If TaskListLog.Event_Desc.Trim.ToUpper <> defaultTaskList_Log.Event_Desc.Trim.ToUpper Then
						If sql.Trim = String.Empty Then
							sql &= "Event_Desc='" & sqlEscape(TaskListLog.Event_Desc) & "'"
						Else
							sql &= " AND Event_Desc='" & sqlEscape(TaskListLog.Event_Desc) & "'"
						End If
					End If
					If TaskListLog.Event_Result <> defaultTaskList_Log.Event_Result Then
						If sql.Trim = String.Empty Then
							sql &= "Event_Result=" & CStr(TaskListLog.Event_Result)
						Else
							sql &= " AND Event_Result=" & CStr(TaskListLog.Event_Result)
						End If
					End If
					If TaskListLog.Event_Type <> defaultTaskList_Log.Event_Type Then
						If sql.Trim = String.Empty Then
							sql &= "Event_Type=" & CStr(TaskListLog.Event_Type)
						Else
							sql &= " AND Event_Type=" & CStr(TaskListLog.Event_Type)
						End If
					End If
					If TaskListLog.Event_User.Trim.ToUpper <> defaultTaskList_Log.Event_User.Trim.ToUpper Then
						If sql.Trim = String.Empty Then
							sql &= "Event_User='" & sqlEscape(TaskListLog.Event_User) & "'"
						Else
							sql &= " AND Event_User='" & sqlEscape(TaskListLog.Event_User) & "'"
						End If
					End If
					If TaskListLog.Item_Desc.Trim.ToUpper <> defaultTaskList_Log.Item_Desc.Trim.ToUpper Then
						If sql.Trim = String.Empty Then
							sql &= "Item_Desc='" & sqlEscape(TaskListLog.Item_Desc) & "'"
						Else
							sql &= " AND Item_Desc='" & sqlEscape(TaskListLog.Item_Desc) & "'"
						End If
					End If
					If TaskListLog.Item_Id <> defaultTaskList_Log.Item_Id Then
						If sql.Trim = String.Empty Then
							sql &= "Item_Id=" & CStr(TaskListLog.Item_Id)
						Else
							sql &= " AND Item_Id=" & CStr(TaskListLog.Item_Id)
						End If
					End If
					If TaskListLog.Item_Order <> defaultTaskList_Log.Item_Order Then
						If sql.Trim = String.Empty Then
							sql &= "Item_Order=" & CStr(TaskListLog.Item_Order)
						Else
							sql &= " AND Item_Order=" & CStr(TaskListLog.Item_Order)
						End If
					End If
					If TaskListLog.TaskList_id <> defaultTaskList_Log.TaskList_id Then
						If sql.Trim = String.Empty Then
							sql &= "TaskList_id=" & CStr(TaskListLog.TaskList_id)
						Else
							sql &= " AND TaskList_id=" & CStr(TaskListLog.TaskList_id)
						End If
					End If
					If TaskListLog.TaskList_Name.Trim.ToUpper <> defaultTaskList_Log.TaskList_Name.Trim.ToUpper Then
						If sql.Trim = String.Empty Then
							sql &= "TaskList_Name='" & sqlEscape(TaskListLog.TaskList_Name) & "'"
						Else
							sql &= " AND TaskList_Name='" & sqlEscape(TaskListLog.TaskList_Name) & "'"
						End If
					End If
					' With no condition at all, the query has no WHERE clause and returns every
					' row in the table.
					If sql.Trim <> String.Empty Then
						sql = " WHERE " & sql
					End If
					' Rows come back newest event first. The array below keeps that order.
					Dim dt As DataTable = ExecuteDatatable("SELECT * FROM TRAMITES_TRD.TL_TASKLIST_LOG " & sql & " ORDER BY Event_Date DESC", CONFIG.WelraviaConnectionString)

					If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
						Dim task_log_tmp As CLS_TASKLIST_LOG() = New CLS_TASKLIST_LOG() {}

						For Each dr As DataRow In dt.Rows
							' Grows the array by one slot per row: from length 0, ReDim to upper
							' bound 0 gives length 1, so the new element sits at Length - 1.
							ReDim Preserve task_log_tmp(task_log_tmp.Length)
							task_log_tmp(task_log_tmp.Length - 1) = New CLS_TASKLIST_LOG
							With task_log_tmp(task_log_tmp.Length - 1)
								If Not IsDBNull(dr.Item("TaskList_id")) Then
									.TaskList_id = dr.Item("TaskList_id")
								End If
								.TaskList_Name = dr.Item("TaskList_Name").ToString.Trim
								If Not IsDBNull(dr.Item("Item_Id")) Then
									.Item_Id = dr.Item("Item_Id")
								End If
								.Item_Desc = dr.Item("Item_Desc").ToString.Trim
								If Not IsDBNull(dr.Item("Item_Order")) Then
									.Item_Order = dr.Item("Item_Order")
								End If
								If Not IsDBNull(dr.Item("Event_Type")) Then
									.Event_Type = dr.Item("Event_Type")
								End If
								If Not IsDBNull(dr.Item("Event_Date")) Then
									.Event_Date = dr.Item("Event_Date")
								End If
								.Event_Desc = dr.Item("Event_Desc").ToString.Trim
								If Not IsDBNull(dr.Item("Event_Result")) Then
									.Event_Result = dr.Item("Event_Result")
								End If
								.Event_User = dr.Item("Event_User").ToString.Trim
							End With
						Next
						listaTaskLog = task_log_tmp
					End If
				Else
					' A Nothing argument only writes this message; no query runs and the result
					' stays Nothing.
					Console.WriteLine("No se encontró algún registro")
				End If
			Catch e As Exception
				Console.WriteLine("FindBy: {0}:{1}", e.TargetSite.Name, e.Message)
				Throw
			End Try

			' Returns Nothing when the argument is Nothing or when no row matches; an exception
			' is rethrown after being logged. It is never an empty array.
			Return listaTaskLog
		End Function
#End Region
	End Class
End Namespace
