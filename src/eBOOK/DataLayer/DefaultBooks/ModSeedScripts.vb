Namespace eBOOK.DataLayer.DefaultBooks

    ''' <summary>
    ''' Pieces of the scripts that seed a default book, in the order Country.VerifyCountryData joins
    ''' them: one transaction inserts the rows ({0}, with a note {1}), commits and stamps the book;
    ''' on an error it rolls back, jumps to the end label and raises the message.
    ''' </summary>
    Public Module ModSeedScripts
        Public Const beginTypeScript As String = "SET XACT_ABORT ON; DECLARE @ErrorMessage NVARCHAR(4000); BEGIN TRY"
        Public Const transactionDeclareBegin2_2008 As String = "BEGIN TRANSACTION; PRINT '{1}'; {0};"
        Public Const transactionCommit As String = "COMMIT TRANSACTION;"
        Public Const transactionSetDncDbVers As String = "UPDATE CONF_CTL_BLOQUE SET BLOQFLM = GETDATE() WHERE BLOQID = {1};"
        Public Const commitTypeScript As String = "END TRY"
        Public Const declareGotoEndLabel As String = "BEGIN CATCH IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION; SET @ErrorMessage = ERROR_MESSAGE(); GOTO EndLabel; END CATCH"
        Public Const endLabel As String = "EndLabel:"
        Public Const sendScrErrMsg As String = "IF @ErrorMessage IS NOT NULL RAISERROR(@ErrorMessage, 16, 1);"
    End Module

End Namespace
