' Sets up this module's structures inside one database transaction, and provides helpers that add
' menu entries and ribbon pages, groups and items only when no matching one is found.
' ExecuteAssemblyBookStructure opens connections and a transaction, publishes them through the
' shared SqlHelper.CHKConnections field and reads the branch audit version. It then runs the base
' structure routine and a fixed sequence of verification steps under a wait form, writes the
' version back and commits; an exception rolls back and is rethrown with its message. Menu helpers
' look up an existing entry by option name in a caller-supplied list. Ribbon helpers look one up
' by program code, description and item type in a caller-supplied DataTable, and stamp what they
' build with m_AssemblyName.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports System.Text
Imports LORVAVEX.MINETRA.Satelites.GuardataValnolix.Core.Data
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA.I18N.BL
Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.I18N.BL


Namespace BusinessLayer

    Public Class CLS_Guardata
        Inherits CLS_AssemblyStructure

#Region "Atributos"


        ''' <summary>
        ''' Program code written into every ribbon element built here and into rows repaired by
        ''' RibbonFixProgramCode. RibbonFindElementId filters on it, so changing the value makes
        ''' earlier rows stop matching, and the helpers then insert new copies.
        ''' </summary>
        Public Const m_AssemblyName As String = "GuardataValnolix"
        Const m_AssemblyDescription As String = ""
        Const m_DefaultGuardataExe As String = "GuardataValnolix.exe"

#End Region
#Region "Default Structures"

#Region "Defaults"

        ''' <summary>
        ''' Returns 1 whenever no exception escapes. That includes the case where every checker
        ''' property is Nothing, in which nothing is verified or committed. Failures surface only as
        ''' exceptions, never as a 0 return.
        ''' </summary>
        Public Overrides Function ExecuteAssemblyBookStructure() As Integer
            Dim CHK As New PROCNASA.Clases.CLS_CHKConnections

            Dim Ret As Integer = 0
            Try

                CHK.StartConnectionsAndTransactions()
                ' Reads every public property of the checker by reflection. If all of them are
                ' Nothing, the connections are treated as not opened and the whole block is
                ' skipped.
                Dim IsEmptyChk As Boolean = CHK.GetType().GetProperties().All(Function(p) p.GetValue(CHK) Is Nothing)
                If Not IsEmptyChk Then
                    ' The shared helper field is set before the version is read. The catch block rolls
                    ' back only when this field is set.
                    PROCNASA.DataAccess.SqlHelper.CHKConnections = CHK
                    Dim MBL As New LORVAVEX.MINETRA.Satelites.GuardataValnolix.Core.BusinessLayer.CLS_gMaestraBAL
                    ' Read before any structure work and written back unchanged by
                    ' UpdateVersionAud_Suc just before the commit.
                    Dim sucursal_Version As String = MBL.getVersionAud_Sucursal()

                    ' The base-class structure routine runs before the wait form appears and
                    ' before any of this module's own steps.
                    MyBase.ExecuteAssemblyBookStructure()

                    '2. SplashScreen al comenzar la instalación. GuardataCore.4.0.0.2
                    DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(New Form, GetType(CoreFoundation.WaitForm1), True, True, False)
                    ' Default is tested for Nothing before every use, here and in the Finally
                    ' block. The form is shown again only when it is not already visible.
                    If DevExpress.XtraSplashScreen.SplashScreenManager.Default IsNot Nothing Then
                        If Not DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then
                            DevExpress.XtraSplashScreen.SplashScreenManager.Default.ShowWaitForm()
                        End If

                        DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Guardata: Verificando estructuras...")
                    End If

                    ' These steps run in this order inside the open transaction. An exception from
                    ' any of them skips the version write and the commit and goes to the rollback.
                    FillDefaultDataSource()
                    VerifyDefaultReports()
                    VerifySubsetConfigurations()
                    VerifyDefaultIntegrador()

                    VerifyDefaultStoredProcedures()
                    VerifyDefaultFunctions()


                    VerifyGuardataMenu()
                    VerifyGuardataRibbon()

                    InstallBackgroundImage()
                    InsertDefaultRegisters()
                    ' Reached only after every step above has returned without an exception.
                    MBL.UpdateVersionAud_Suc(sucursal_Version)

                    CHK.CloseWithCommit()

                End If
                Ret = 1

            Catch ex As Exception
                ' Tests the shared field rather than the local checker to decide on a rollback.
                ' The new exception carries only the message text.
                If PROCNASA.DataAccess.SqlHelper.CHKConnections IsNot Nothing Then CHK.CloseWithRollBack()
                Throw New Exception(ex.Message)

            Finally
                ' Runs on success and on failure, so the wait form is closed even while an
                ' exception is propagating.
                If DevExpress.XtraSplashScreen.SplashScreenManager.Default IsNot Nothing Then
                    If DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then
                        DevExpress.XtraSplashScreen.SplashScreenManager.Default.CloseWaitForm()
                    End If
                End If

            End Try
            Return Ret
        End Function

        ''' <summary>
        ''' Always returns a new, empty list.
        ''' </summary>
        Public Overrides Function GetDefaultBookStruct() As System.Collections.Generic.List(Of CoreFoundation.eBook.BusinessLayer.CLS_BookStructure)
            Dim RetList As New List(Of CoreFoundation.eBook.BusinessLayer.CLS_BookStructure)


            Return RetList
        End Function

#End Region

        Public Overrides Function GetAssemblyDescription() As String
            Return m_AssemblyDescription
        End Function

        Public Overrides Function GetAssemblyIcon() As System.Drawing.Image

        End Function

        Public Overrides Function GetAssemblyName() As String
            Return m_AssemblyName
        End Function

        Public Overrides Function GetAssemblyUrl() As String
            Return String.Empty
        End Function

        Private Sub FillDefaultDataSource()

        End Sub

        Private Sub VerifyDefaultReports()


        End Sub

        Private Sub VerifySubsetConfigurations()
            Try

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Private Sub VerifyDefaultIntegrador()

        End Sub

        Private Sub VerifyDefaultStoredProcedures()
            Try

            Catch ex As Exception
                Throw New Exception(String.Format("VerifyDefaultStoredProcedures: {0}", ex.Message))
            End Try
        End Sub

        Private Sub VerifyDefaultFunctions()

        End Sub

        Private Sub VerifyGuardataMenu()
            Try

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

        Private Sub VerifyGuardataRibbon()

            Try


            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Sets a null or blank ProgramCode to m_AssemblyName for children of ParentId, both in the
        ''' caller's table and in dbRibbonConfiguration, so later lookups by program code find them.
        ''' Returns the ExecuteNonQuery row count. When no in-memory row matches, it returns 0 and
        ''' sends no update to the database.
        ''' </summary>
        Public Function RibbonFixProgramCode(ParentId As Integer, ByRef dtRibbonConfig As DataTable) As Integer
            Try
                ' IsNull maps DBNull to an empty string in the filter. For example, with ParentId
                ' 5 this selects rows whose ParentId is 5 and whose ProgramCode is either null or
                ' ''.
                Dim RowToUpdate As DataRow() = dtRibbonConfig.Select(String.Format("isnull(ProgramCode,'') = '' and ParentId = {0}", ParentId))
                If RowToUpdate IsNot Nothing AndAlso RowToUpdate.Length > 0 Then
                    For Each dr As DataRow In RowToUpdate
                        dr("ProgramCode") = m_AssemblyName
                    Next

                    ' Uses the same condition as the in-memory filter, so the table and the
                    ' database receive the same change.
                    Dim sqlUpd As String = String.Format("update dbRibbonConfiguration set ProgramCode = '{0}' where isnull(ProgramCode,'') = '' and ParentId = '{1}'",
                                                         m_AssemblyName, ParentId)

                    Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sqlUpd, LORVAVEX.PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)

                End If
            Catch ex As Exception
                Throw New Exception(String.Format("RibbonFixProgramCode: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Looks up MenuConfig.OptionName first. A positive Id means the item exists and is
        ''' returned without calling MenuBAL, so a repeated run adds no duplicate.
        ''' </summary>
        Public Function CreateMenuItem(MenuBAL As CLS_MENU, Menus As List(Of CLS_MenuInfo),
                                        MenuConfig As CLS_MenuInfo,
                                        OptionConfig As CLS_MenuOptionInfo) As Integer

            Dim MenuId As Integer = MenuFindOptionId(MenuConfig.OptionName, Menus)

            If MenuId > 0 Then
                Return MenuId
            End If

            Return MenuBAL.CreateMenuItem(MenuConfig, OptionConfig)

        End Function

        ''' <summary>
        ''' Same check, but Caption is compared against each entry's OptionName before MenuBAL
        ''' creates the item under ParentId.
        ''' </summary>
        Public Function CreateMenuItem(MenuBAL As CLS_MENU, Menus As List(Of CLS_MenuInfo),
                                            ParentId As Integer, Caption As String, Description As String, ProgramCode As String) As Integer

            Dim MenuId As Integer = MenuFindOptionId(Caption, Menus)
            If MenuId > 0 Then Return MenuId

            Return MenuBAL.CreateMenuItem(ParentId, Caption, Description, ProgramCode)

        End Function

        ''' <summary>
        ''' Caption is matched against OptionName. On a miss, the option is created with
        ''' String.Empty passed as the last argument.
        ''' </summary>
        Public Function CreateMenuOption(MenuBAL As CLS_MENU, Menus As List(Of CLS_MenuInfo),
                                    ParentId As Integer, Caption As String, Description As String,
                                    OptionType As String, OptionId As Integer, Icon() As Byte,
                                    UrlDocumentation As String, ProgramCode As String) As Integer

            Dim MenuId As Integer = MenuFindOptionId(Caption, Menus)

            If MenuId > 0 Then Return MenuId

            Return MenuBAL.CreateMenuOption(ParentId, Caption, Description, OptionType,
                                            OptionId, Icon, UrlDocumentation, ProgramCode, String.Empty)

        End Function

        ''' <summary>
        ''' Same find-or-create rule, for options defined by an assembly path and parameters instead
        ''' of an option id.
        ''' </summary>
        Public Function CreateMenuOption(MenuBAL As CLS_MENU, Menus As List(Of CLS_MenuInfo),
                                            ParentId As Integer, Caption As String, Description As String,
                                            OptionType As String, AssemblyPath As String, Parameters As String,
                                            Icon() As Byte, UrlDocumentacion As String, ProgramCode As String) As Integer

            Dim MenuId As Integer = MenuFindOptionId(Caption, Menus)

            If MenuId > 0 Then Return MenuId

            Return MenuBAL.CreateMenuOption(ParentId, Caption, Description, OptionType, AssemblyPath, Parameters, Icon, UrlDocumentacion, ProgramCode, String.Empty)

        End Function

        ''' <summary>
        ''' Returns the Id of the first entry whose OptionName equals the given name. Returns 0 when
        ''' Menus is Nothing or nothing matches. Callers treat only values above 0 as found, so an
        ''' entry with Id 0 counts as missing.
        ''' </summary>
        Public Function MenuFindOptionId(OptionName As String, Menus As List(Of CLS_MenuInfo)) As Integer
            If Menus IsNot Nothing Then
                Dim Config As CLS_MenuInfo = Menus.Find(Function(x) x.OptionName = OptionName)
                If Config IsNot Nothing Then Return Config.Id
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Pages sit at the top level with ParentId 0. dtRibbonConfig is only read, so a page
        ''' inserted here is found by a later call only after the caller reloads the table.
        ''' </summary>
        Private Function RibbonAddPage(PageName As String, RibbonConfigurationBAL As CLS_RibbonConfiguration, dtRibbonConfig As DataTable) As Integer
            Dim Page As New CLS_RibbonConfigurationInfo

            With Page
                .Descripcion = PageName
                .ParentId = 0
                .Order = 0
                .ItemType = LORVAVEX.MINETRA.CoreFoundation.Estuder.eRibbonItemType.Page
                .ProgramCode = CLS_Guardata.m_AssemblyName
            End With

            Dim PageId As Integer = RibbonFindElementId(dtRibbonConfig, Page)

            If PageId > 0 Then Return PageId
            Return RibbonConfigurationBAL.InsertParent(Page)

        End Function

        ''' <summary>
        ''' Returns the existing group's Id when the same name, type and program code is in
        ''' dtRibbonConfig; otherwise returns the Id from InsertParent. The new group is attached to
        ''' PageId.
        ''' </summary>
        Private Function RibbonAddGroup(GroupName As String, PageId As Integer, RibbonConfigurationBAL As CLS_RibbonConfiguration, dtRibbonConfig As DataTable) As Integer
            Dim Group As New CLS_RibbonConfigurationInfo

            With Group
                .Descripcion = GroupName
                .ParentId = PageId
                .Order = 0
                .ItemType = LORVAVEX.MINETRA.CoreFoundation.Estuder.eRibbonItemType.Group
                .ProgramCode = CLS_Guardata.m_AssemblyName
            End With


            Dim GroupId As Integer = RibbonFindElementId(dtRibbonConfig, Group)
            If GroupId > 0 Then Return GroupId

            Return RibbonConfigurationBAL.InsertParent(Group)

        End Function

        ''' <summary>
        ''' Resolves each option name to its menu option id and description through GetOptionMenu.
        ''' Each one is then added as an Item under GroupId unless RibbonFindElementId already finds
        ''' an item with that description.
        ''' </summary>
        Private Sub RibbonAddItems(MenuOption As List(Of String), GroupId As Integer, RibbonConfigurationBAL As CLS_RibbonConfiguration, dtRibbonConfig As DataTable)
            Dim dtOptionMenu As DataTable = RibbonConfigurationBAL.GetOptionMenu

            For Each option_i As String In MenuOption

                ' Every option name must exist in the menu options table. An empty Select result
                ' makes the index throw, which stops the loop. Column 0 is read as the option id
                ' and column 1 as its description.
                Dim row As DataRow = dtOptionMenu.Select(String.Format("Opcion = '{0}'", option_i))(0)
                Dim MenuOptionId As Integer = row(0)
                Dim Descripcion As String = row(1)

                Dim RibbonItem As New CLS_RibbonConfigurationInfo

                With RibbonItem
                    .MenuOptionId = MenuOptionId
                    .Descripcion = Descripcion
                    .ItemType = LORVAVEX.MINETRA.CoreFoundation.Estuder.eRibbonItemType.Item
                    .Order = 0
                    .ParentId = GroupId
                    .ProgramCode = CLS_Guardata.m_AssemblyName
                End With


                ' Zero or a negative value means not found. The value returned by InsertChild is
                ' not used.
                Dim iRibbonItemId As Integer = RibbonFindElementId(dtRibbonConfig, RibbonItem)
                If iRibbonItemId <= 0 Then
                    RibbonConfigurationBAL.InsertChild(RibbonItem)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Returns the Id of the first row matching ProgramCode, Description and ItemType, or 0
        ''' when the table is Nothing, empty or has no match. ParentId is not part of the filter, so
        ''' an element with the same description under a different parent counts as already present.
        ''' </summary>
        Public Function RibbonFindElementId(dtRibbonConfig As DataTable, RibbonConfigurationInfo As CLS_RibbonConfigurationInfo) As Integer

            If dtRibbonConfig IsNot Nothing AndAlso dtRibbonConfig.Rows.Count > 0 Then
                Dim RowResult() As DataRow = dtRibbonConfig.Select(String.Format("ProgramCode = '{0}' and Description = '{1}' and ItemType = '{2}'",
                                                                             RibbonConfigurationInfo.ProgramCode,
                                                                             RibbonConfigurationInfo.Descripcion,
                                                                             RibbonConfigurationInfo.ItemType))
                If RowResult IsNot Nothing AndAlso RowResult.Length > 0 Then
                    Return RowResult(0)("Id")
                End If

            End If

            Return 0

        End Function

        ''' <summary>
        ''' Rewrites launch parameters of dbDBFILE01 rows whose ProgramCode is 'Guardata', with both
        ''' updates sent as one batch. Each update touches only rows still holding the old value, so
        ''' running it again changes nothing.
        ''' </summary>
        Private Sub RepairMenu()
            Try

                Dim sql As New StringBuilder

                sql.AppendLine("update dbDBFILE01 set PARAM01='&USR &PASS GAC', ARCHIVO01='Guardata.exe' where ProgramCode ='Guardata' AND TIPO01=1 AND PARAM01='&USR &PASS AA'")
                sql.AppendLine("update dbDBFILE01 set PARAM01='&USR &PASS GAW' where PARAM01='&USR &PASS GAW 0' and ProgramCode='Guardata'")

                PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sql.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)

            Catch ex As Exception
                Throw New Exception(String.Format("RepairMenu: {0}", ex.Message))
            End Try
        End Sub


        ''' <summary>
        ''' Writes the embedded FondoGuardata resource as a JPEG only when the file is missing, so
        ''' an existing file is kept as it is. The file is then registered through
        ''' CLS_ClientConfiguration. The path comes from Environment.CurrentDirectory, so it follows
        ''' the process working directory. The function returns True or throws with the path in the
        ''' message.
        ''' </summary>
        Private Function InstallBackgroundImage() As Boolean

            Dim FileName As String = "FondoGuardata.jpg"
            Dim FilePath As String = Path.Combine(Environment.CurrentDirectory, FileName)

            Try
                If Not File.Exists(FilePath) Then
                    Dim imageByteArray() As Byte = PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.FondoGuardata, Drawing.Imaging.ImageFormat.Jpeg)
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(FilePath, imageByteArray)
                End If

                Dim BL As New CLS_ClientConfiguration
                BL.InstallBackgroundImage(FilePath)

                Return True

            Catch ex As Exception
                Throw New Exception(String.Format("Error al intentar instalar [{0}]: {1}", FilePath, ex.Message))
            End Try
        End Function

        Public Sub InsertDefaultRegisters()
            Try

            Catch ex As Exception
                Throw New Exception(String.Format("InsertDefaultRegisters: {0}", ex.Message))
            End Try
        End Sub

#End Region


    End Class

End Namespace
