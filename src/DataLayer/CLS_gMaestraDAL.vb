' Data-layer class for the gMaestra book that extends the Guardata core gMaestraDAL. It exposes
' the book name, one field-name set and a connection string taken from the system configuration
' when that setting is present.
Imports LORVAVEX.MINETRA.Satelites.GuardataValnolix.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace DataLayer
    Public Class CLS_gMaestraDAL
        Inherits Satelites.Guardata.Core.DataLayer.CLS_gMaestraDAL
        Public Const m_BookName As String = "gMaestra"
        Private HeaderTableName As String = String.Empty
        Private m_fieldName As New CLS_gMaestraInfo.FieldNames
        Private m_ConnectionString As String

        Public Overridable Overloads ReadOnly Property BookName() As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' When CONFIG.SystemConnectionString is null, empty or whitespace, ConnectionString stays
        ''' Nothing until it is assigned.
        ''' </summary>
        Public Sub New()
            If Not String.IsNullOrWhiteSpace(CONFIG.SystemConnectionString) Then
                ConnectionString = CONFIG.SystemConnectionString
            End If
        End Sub
        Public Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
            Set(value As String)
                m_ConnectionString = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the same FieldNames instance that was created with this object.
        ''' </summary>
        Public Overridable Overloads ReadOnly Property FieldName() As CLS_gMaestraInfo.FieldNames
            Get
                Return m_fieldName
            End Get
        End Property
    End Class

End Namespace
