Option Strict On
Option Explicit On

Namespace My.Resources

    Friend Class General

        Private Shared ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.CoreFoundation.General", GetType(General).Assembly)
    End Class
End Namespace
