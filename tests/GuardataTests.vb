Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.GuardataValnolix.Core.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit makes a new instance for each test, so the constructor resets state before each test and
''' Dispose cleans up after it; parallel runs are off because the tests share database rows, the
''' static CONFIG strings and the current directory.
''' </summary>
Public Class GuardataTests
    Implements IDisposable

    Private ReadOnly Guardata As New CLS_Guardata
    Private ReadOnly StartFolder As String = Environment.CurrentDirectory
    Private ReadOnly WorkFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' The install is expected to write its background image under this name in the current
    ''' directory, which the constructor sets to WorkFolder.
    ''' </summary>
    Private ReadOnly ImagePath As String = Path.Combine(WorkFolder, "FondoGuardata.jpg")

    Public Sub New()
        CONFIG.SystemConnectionString = Environment.GetEnvironmentVariable("GUARDATA_DB")
        CONFIG.EstuderConnectionString = CONFIG.SystemConnectionString
        Environment.CurrentDirectory = WorkFolder
        Sql("update gMaestra set VersionAud_Sucursal = 'v7'")
        Sql("update dbClientConfiguration set BackgroundImage = 'none'")
        Sql("delete from dbRibbonConfiguration")
        Sql("delete from dbDBFILE01")
    End Sub

    ''' <summary>
    ''' The current directory is restored first so the folder is no longer the process's working
    ''' directory when it is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = StartFolder
        Directory.Delete(WorkFolder, True)
    End Sub

    Private Shared Function Sql(Text As String, ParamArray Values() As Object) As Object
        Return SqlHelper.ExecuteScalar(Text, CONFIG.SystemConnectionString, Values)
    End Function

    <Fact>
    Public Sub InstallWritesTheImageRecordsItsPathAndKeepsTheBranchVersion()
        Assert.Equal(1, Guardata.ExecuteAssemblyBookStructure())

        ' ReadAllBytes throws if no image was written, and the leading bytes check its content as
        ' well.
        Assert.Equal(New Byte() {&HFF, &HD8, &HFF}, File.ReadAllBytes(ImagePath).Take(3).ToArray())
        Assert.Equal(ImagePath, Sql("select BackgroundImage from dbClientConfiguration"))
        Assert.Equal("v7", Sql("select VersionAud_Sucursal from gMaestra"))
        Assert.False(SplashScreenManager.Default.IsSplashFormVisible)

        ' A second install must leave an existing file untouched and still return 1.
        File.WriteAllText(ImagePath, "existing")
        Assert.Equal(1, Guardata.ExecuteAssemblyBookStructure())
        Assert.Equal("existing", File.ReadAllText(ImagePath))
    End Sub

    <Fact>
    Public Sub InstallWithoutConnectionDoesNothing()
        ' With no connection strings, the install still returns 1 but must write no image.
        CONFIG.SystemConnectionString = Nothing
        CONFIG.EstuderConnectionString = Nothing

        Assert.Equal(1, Guardata.ExecuteAssemblyBookStructure())
        Assert.False(File.Exists(ImagePath))
    End Sub

    <Fact>
    Public Sub FailedInstallRollsBackAndThrowsAPlainException()
        ' A folder at the image path makes writing the file fail during the install.
        Directory.CreateDirectory(ImagePath)

        ' Assert.Throws accepts only the exact type Exception, not a subclass, so the IO failure
        ' must come out as a plain Exception whose message names the path.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() Guardata.ExecuteAssemblyBookStructure())
        Assert.Contains(ImagePath, ex.Message)
        ' The failed install's background update must be rolled back, leaving the 'none' that the
        ' constructor set.
        Assert.Equal("none", Sql("select BackgroundImage from dbClientConfiguration"))
        Assert.False(SplashScreenManager.Default.IsSplashFormVisible)
    End Sub

    <Fact>
    Public Sub IdentityForTheHost()
        Assert.Equal("GuardataValnolix", Guardata.GetAssemblyName())
        Assert.Empty(Guardata.GetDefaultBookStruct())
    End Sub

    <Fact>
    Public Sub RibbonFixProgramCodeStampsOnlyRowsWithoutCodeUnderTheParent()
        ' Parent 5 has a null code, an empty code and 'Other', and parent 6 has a null code; only
        ' the first two qualify, hence 2.
        Sql("insert into dbRibbonConfiguration (ParentId, ProgramCode) values (5, null), (5, ''), (5, 'Other'), (6, null)")
        Dim Table As DataTable = SqlHelper.ExecuteDataTable("select * from dbRibbonConfiguration order by Id", CONFIG.EstuderConnectionString)

        Assert.Equal(2, Guardata.RibbonFixProgramCode(5, Table))
        Dim Codes = Table.Rows.Cast(Of DataRow).Select(Function(r) r("ProgramCode")).ToArray()
        Assert.Equal(New Object() {"GuardataValnolix", "GuardataValnolix", "Other", DBNull.Value}, Codes)
        ' PostgreSQL returns count(*) as bigint, hence the Long literals; the fix must reach the
        ' database, not only Table.
        Assert.Equal(2L, Sql("select count(*) from dbRibbonConfiguration where ProgramCode = 'GuardataValnolix' and ParentId = 5"))
        Assert.Equal(1L, Sql("select count(*) from dbRibbonConfiguration where ProgramCode is null"))

        ' Nothing is left to stamp under parent 5, so the count is 0.
        Assert.Equal(0, Guardata.RibbonFixProgramCode(5, Table))
    End Sub

    <Fact>
    Public Sub MenuEntriesAreCreatedOnlyWhenMissing()
        Dim MenuBAL As New CLS_MENU
        ' Entry 42 is named 'Guardar', so every overload should find it by caption and return 42
        ' without inserting.
        Dim Menus As New List(Of CLS_MenuInfo) From {New CLS_MenuInfo With {.Id = 42, .OptionName = "Guardar"}}

        Assert.Equal(42, Guardata.CreateMenuItem(MenuBAL, Menus, New CLS_MenuInfo With {.OptionName = "Guardar"}, New CLS_MenuOptionInfo))
        Assert.Equal(42, Guardata.CreateMenuItem(MenuBAL, Menus, 0, "Guardar", "", "GuardataValnolix"))
        Assert.Equal(42, Guardata.CreateMenuOption(MenuBAL, Menus, 0, "Guardar", "", "1", 3, Nothing, "", "GuardataValnolix"))
        Assert.Equal(42, Guardata.CreateMenuOption(MenuBAL, Menus, 0, "Guardar", "", "1", "Guardata.exe", "", Nothing, "", "GuardataValnolix"))
        Assert.Equal(0L, Sql("select count(*) from dbDBFILE01"))

        ' A caption missing from the list, or no list at all, makes each overload insert a row and
        ' return its new Id.
        Dim Ids As Integer() = {
            Guardata.CreateMenuItem(MenuBAL, Menus, New CLS_MenuInfo With {.OptionName = "Abrir"}, New CLS_MenuOptionInfo),
            Guardata.CreateMenuItem(MenuBAL, Menus, 0, "Cerrar", "", "GuardataValnolix"),
            Guardata.CreateMenuOption(MenuBAL, Nothing, 0, "Guardar", "", "1", 3, Nothing, "", "GuardataValnolix"),
            Guardata.CreateMenuOption(MenuBAL, Nothing, 0, "Guardar", "", "1", "Guardata.exe", "", Nothing, "", "GuardataValnolix")}
        Dim Captions = Ids.Select(Function(Id) Sql("select OptionName from dbDBFILE01 where Id = @p0", Id)).ToArray()
        Assert.Equal(New Object() {"Abrir", "Cerrar", "Guardar", "Guardar"}, Captions)
    End Sub

    <Fact>
    Public Sub RibbonFindElementIdMatchesCodeDescriptionAndType()
        Dim Table As New DataTable
        Table.Columns.Add("Id", GetType(Integer))
        Table.Columns.Add("ProgramCode")
        Table.Columns.Add("Description")
        Table.Columns.Add("ItemType")
        Table.Rows.Add(1, "GuardataValnolix", "Inicio", "Group")
        Table.Rows.Add(2, "GuardataValnolix", "Inicio", "Page")
        Table.Rows.Add(3, "GuardataValnolix", "Inicio", "Page")
        Dim Page As New CLS_RibbonConfigurationInfo With {.ProgramCode = "GuardataValnolix", .Descripcion = "Inicio", .ItemType = eRibbonItemType.Page}

        ' Row 1 differs only in type, and of rows 2 and 3 the first match wins, so the result is
        ' 2.
        Assert.Equal(2, Guardata.RibbonFindElementId(Table, Page))
        Page.ItemType = eRibbonItemType.Item
        ' No matching type, or no table at all, yields 0.
        Assert.Equal(0, Guardata.RibbonFindElementId(Table, Page))
        Assert.Equal(0, Guardata.RibbonFindElementId(Nothing, Page))
    End Sub
End Class
