Option Strict On
Option Explicit On

Namespace My.Resources

    Friend Class Message

        Private Shared ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.CoreFoundation.Message", GetType(Message).Assembly)
    End Class
End Namespace
