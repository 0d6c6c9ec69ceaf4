' Stand-in for the host program's MINETRA CoreFoundation (its module base class, wait form, menu and ribbon
' services, client configuration) and for the base DAL of the sibling Guardata module. Tables: stubs/schema.sql.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace LORVAVEX.MINETRA.CoreFoundation
    Public Class WaitForm1
        Inherits DevExpress.XtraWaitForm.WaitForm
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    Public Class CLS_BookStructure
    End Class

    ''' <summary>What the host knows of a module. The host's own part of the install is not rebuilt here.</summary>
    Public MustInherit Class CLS_AssemblyStructure
        Public Overridable Function ExecuteAssemblyBookStructure() As Integer
            Return 1
        End Function
        Public MustOverride Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
        Public MustOverride Function GetAssemblyDescription() As String
        Public MustOverride Function GetAssemblyIcon() As Image
        Public MustOverride Function GetAssemblyName() As String
        Public MustOverride Function GetAssemblyUrl() As String
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
    Public Class CLS_gMaestraDAL
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder
    Public Enum eRibbonItemType
        Page
        Group
        Item
    End Enum
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
    Public Class CLS_MenuInfo
        Public Property Id As Integer
        Public Property OptionName As String
    End Class

    Public Class CLS_MenuOptionInfo
    End Class

    Public Class CLS_RibbonConfigurationInfo
        Public Property ParentId As Integer
        Public Property Descripcion As String
        Public Property Order As Integer
        Public Property ItemType As eRibbonItemType
        Public Property ProgramCode As String
        Public Property MenuOptionId As Integer
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
    ''' <summary>Entries of the host's menu table dbDBFILE01; each Create adds a row and returns its Id.</summary>
    Public Class CLS_MENU
        Public Function CreateMenuItem(MenuConfig As EntityObjects.CLS_MenuInfo, OptionConfig As EntityObjects.CLS_MenuOptionInfo) As Integer
            Return Insert(0, MenuConfig.OptionName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        End Function

        Public Function CreateMenuItem(ParentId As Integer, Caption As String, Description As String, ProgramCode As String) As Integer
            Return Insert(ParentId, Caption, Description, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, ProgramCode)
        End Function

        Public Function CreateMenuOption(ParentId As Integer, Caption As String, Description As String, OptionType As String, OptionId As Integer,
                                         Icon() As Byte, UrlDocumentation As String, ProgramCode As String, Extra As String) As Integer
            Return Insert(ParentId, Caption, Description, OptionType, Nothing, Nothing, OptionId, Icon, UrlDocumentation, ProgramCode)
        End Function

        Public Function CreateMenuOption(ParentId As Integer, Caption As String, Description As String, OptionType As String, AssemblyPath As String,
                                         Parameters As String, Icon() As Byte, UrlDocumentation As String, ProgramCode As String, Extra As String) As Integer
            Return Insert(ParentId, Caption, Description, OptionType, AssemblyPath, Parameters, Nothing, Icon, UrlDocumentation, ProgramCode)
        End Function

        Private Function Insert(ParamArray values() As Object) As Integer
            Return SqlHelper.ExecuteScalar("insert into dbDBFILE01 (ParentId, OptionName, Description, TIPO01, ARCHIVO01, PARAM01, OptionId, Icon, UrlDocumentation, ProgramCode)" &
                                           " values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9) returning Id", CONFIG.EstuderConnectionString, values)
        End Function
    End Class

    ''' <summary>Rows of the host's ribbon table dbRibbonConfiguration.</summary>
    Public Class CLS_RibbonConfiguration
        Public Function InsertParent(Info As EntityObjects.CLS_RibbonConfigurationInfo) As Integer
            With Info
                Return SqlHelper.ExecuteScalar("insert into dbRibbonConfiguration (ParentId, Description, ItemOrder, ItemType, ProgramCode, MenuOptionId)" &
                                               " values (@p0, @p1, @p2, @p3, @p4, @p5) returning Id",
                                               CONFIG.EstuderConnectionString, .ParentId, .Descripcion, .Order, .ItemType.ToString(), .ProgramCode, .MenuOptionId)
            End With
        End Function

        Public Function InsertChild(Info As EntityObjects.CLS_RibbonConfigurationInfo) As Integer
            Return InsertParent(Info)
        End Function

        Public Function GetOptionMenu() As DataTable
            Return SqlHelper.ExecuteDataTable("select Id, Description, OptionName as Opcion from dbDBFILE01", CONFIG.EstuderConnectionString)
        End Function
    End Class

    Public Class CLS_ClientConfiguration
        Public Sub InstallBackgroundImage(FilePath As String)
            SqlHelper.ExecuteNonQuery("update dbClientConfiguration set BackgroundImage = @p0", CONFIG.EstuderConnectionString, FilePath)
        End Sub
    End Class
End Namespace
