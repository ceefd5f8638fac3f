Option Strict On
Option Explicit On

Namespace My.Resources

    Friend Class General

        Private Shared ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.CoreFoundation.General", GetType(General).Assembly)

        Friend Shared ReadOnly Property ConditionTrue() As String
            Get
                Return ResourceManager.GetString("ConditionTrue")
            End Get
        End Property

        Friend Shared ReadOnly Property FilterChar() As String
            Get
                Return ResourceManager.GetString("FilterChar")
            End Get
        End Property

        Friend Shared ReadOnly Property FilterNumberFormat() As String
            Get
                Return ResourceManager.GetString("FilterNumberFormat")
            End Get
        End Property

        Friend Shared ReadOnly Property FindByQuery() As String
            Get
                Return ResourceManager.GetString("FindByQuery")
            End Get
        End Property

        Friend Shared ReadOnly Property InsertSelect() As String
            Get
                Return ResourceManager.GetString("InsertSelect")
            End Get
        End Property

        Friend Shared ReadOnly Property LoadFailure() As String
            Get
                Return ResourceManager.GetString("LoadFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property NullDataRow() As String
            Get
                Return ResourceManager.GetString("NullDataRow")
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateSelect() As String
            Get
                Return ResourceManager.GetString("UpdateSelect")
            End Get
        End Property
    End Class
End Namespace
