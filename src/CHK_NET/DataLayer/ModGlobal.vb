' Exposes text resources, named as database create and upgrade scripts, relational procedure
' scripts and a split-function script, as public module fields. Each is read from My.Resources
' when the module is first used and is shared by all callers, so assigning one changes it for
' everyone.
Imports LORVAVEX.PROCNASA.DataAccess.agreements
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.DataLayer
Namespace CHK_NET.DataLayer
Public Module ModGlobal

    Public eBookCreateDatabaseScript As String = My.Resources.CreateEbookDatabase

    Public PassCreateDatabaseScript As String = My.Resources.CreatePassDatabase

    Public WelraviaCreateDatabaseScript As String = My.Resources.CreateWelraviaDatabase

    Public eBookUpgradeScript As String = My.Resources.UpgradeEbookDatabase

    Public PassUpgradeScript As String = My.Resources.UpgradePassDatabase

    Public WelraviaUpgradeScript As String = My.Resources.UpgradeWelraviaReportDatabase

    Public SPUpdateRelationalCreateScript As String = My.Resources.Rel_sp_update_relational_create

    Public SPSaveRelationalCreateScript As String = My.Resources.Rel_sp_save_relational_create

    Public SplitFunctionCreateScript As String = My.Resources.CreateSPSplit

    ''' <summary>
    ''' These two fields take the resources CreateRalriRabase and UpgradeRalriRabase, whose names
    ''' differ from the field names.
    ''' </summary>
    Public MinetraCreateDatabaseScript As String = My.Resources.CreateRalriRabase
    Public MinetraUpgradeScript As String = My.Resources.UpgradeRalriRabase

End Module
End Namespace
