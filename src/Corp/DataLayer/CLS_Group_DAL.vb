Imports LORVAVEX.PROCNASA.Classes

Namespace Corp.DataLayer
	Public Class CLS_Group_DAL

		''' <summary>
		''' Looks up the group by Codigo with single quotes doubled; any failure is rethrown as a
		''' new Exception carrying only the original message.
		''' </summary>
		Public Shared Function GetGroupByCode(Code As String) As CLS_GROUP
			Try
				Dim group As CLS_GROUP = LORVAVEX.PROCNASA.Classes.CLS_GROUP.GetGroupDbMinetra(String.Format("SELECT * FROM ADM_GRUPOS WHERE Codigo='{0}'", Replace(Code, "'", "''")))
				Return group
			Catch ex As Exception
				Throw New Exception(String.Format("The group with the code could not be found: {0}", ex.Message))
			End Try
		End Function

	End Class
End Namespace
