Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.CoreFoundation.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AddAttributesTable() As String
            Get
                Return ResourceManager.GetString("AddAttributesTable")
            End Get
        End Property

        Friend ReadOnly Property CreateEbookDatabase() As String
            Get
                Return ResourceManager.GetString("CreateEbookDatabase")
            End Get
        End Property

        Friend ReadOnly Property CreatePassDatabase() As String
            Get
                Return ResourceManager.GetString("CreatePassDatabase")
            End Get
        End Property

        Friend ReadOnly Property CreateRalriRabase() As String
            Get
                Return ResourceManager.GetString("CreateRalriRabase")
            End Get
        End Property

        Friend ReadOnly Property CreateSPSplit() As String
            Get
                Return ResourceManager.GetString("CreateSPSplit")
            End Get
        End Property

        Friend ReadOnly Property CreateWelraviaDatabase() As String
            Get
                Return ResourceManager.GetString("CreateWelraviaDatabase")
            End Get
        End Property

        Friend ReadOnly Property Rel_sp_save_relational_create() As String
            Get
                Return ResourceManager.GetString("Rel_sp_save_relational_create")
            End Get
        End Property

        Friend ReadOnly Property Rel_sp_update_relational_create() As String
            Get
                Return ResourceManager.GetString("Rel_sp_update_relational_create")
            End Get
        End Property

        Friend ReadOnly Property UpdateEbookProcedure() As String
            Get
                Return ResourceManager.GetString("UpdateEbookProcedure")
            End Get
        End Property

        Friend ReadOnly Property UpdateEbookTable() As String
            Get
                Return ResourceManager.GetString("UpdateEbookTable")
            End Get
        End Property

        Friend ReadOnly Property UpdateEbookUIConfigTable() As String
            Get
                Return ResourceManager.GetString("UpdateEbookUIConfigTable")
            End Get
        End Property

        Friend ReadOnly Property UpdatePasswordTable() As String
            Get
                Return ResourceManager.GetString("UpdatePasswordTable")
            End Get
        End Property

        Friend ReadOnly Property UpdateTransferenciaTable() As String
            Get
                Return ResourceManager.GetString("UpdateTransferenciaTable")
            End Get
        End Property

        Friend ReadOnly Property UpdateVerifyDB() As String
            Get
                Return ResourceManager.GetString("UpdateVerifyDB")
            End Get
        End Property

        Friend ReadOnly Property UpdateWelraviaForm() As String
            Get
                Return ResourceManager.GetString("UpdateWelraviaForm")
            End Get
        End Property

        Friend ReadOnly Property UpgradeEbookDatabase() As String
            Get
                Return ResourceManager.GetString("UpgradeEbookDatabase")
            End Get
        End Property

        Friend ReadOnly Property UpgradePassDatabase() As String
            Get
                Return ResourceManager.GetString("UpgradePassDatabase")
            End Get
        End Property

        Friend ReadOnly Property UpgradeRalriRabase() As String
            Get
                Return ResourceManager.GetString("UpgradeRalriRabase")
            End Get
        End Property

        Friend ReadOnly Property UpgradeWelraviaReportDatabase() As String
            Get
                Return ResourceManager.GetString("UpgradeWelraviaReportDatabase")
            End Get
        End Property

        Friend ReadOnly Property logoprinksmall() As Global.System.Drawing.Bitmap
            Get
                Return New Global.System.Drawing.Bitmap(New Global.System.IO.MemoryStream(Global.System.Convert.FromBase64String(ResourceManager.GetString("logoprinksmall"))))
            End Get
        End Property

        Friend ReadOnly Property MinetraPiolaDataGetInfoCompania() As String
            Get
                Return ResourceManager.GetString("MinetraPiolaDataGetInfoCompania")
            End Get
        End Property

        Friend ReadOnly Property MinetraPiolaDataGetDocumentNumber() As String
            Get
                Return ResourceManager.GetString("MinetraPiolaDataGetDocumentNumber")
            End Get
        End Property

        Friend ReadOnly Property MinetraPiolaDataErrorOnGet() As String
            Get
                Return ResourceManager.GetString("MinetraPiolaDataErrorOnGet")
            End Get
        End Property

        Friend ReadOnly Property CreateRecalculaNiveles() As String
            Get
                Return ResourceManager.GetString("CreateRecalculaNiveles")
            End Get
        End Property

        Friend ReadOnly Property AltaCuentasClientes() As String
            Get
                Return ResourceManager.GetString("AltaCuentasClientes")
            End Get
        End Property

        Friend ReadOnly Property SelectViewTable() As String
            Get
                Return ResourceManager.GetString("SelectViewTable")
            End Get
        End Property

        Friend ReadOnly Property SelectCountViewTable() As String
            Get
                Return ResourceManager.GetString("SelectCountViewTable")
            End Get
        End Property

        Friend ReadOnly Property CreateOrAlterViewTable() As String
            Get
                Return ResourceManager.GetString("CreateOrAlterViewTable")
            End Get
        End Property
    End Module
End Namespace
