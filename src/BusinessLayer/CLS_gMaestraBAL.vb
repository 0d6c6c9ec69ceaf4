Imports LORVAVEX.MINETRA.Satelites.GuardataValnolix.Core.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer

    Public Class CLS_gMaestraBAL
        Private ReadOnly DAL As New CLS_gMaestraDAL

        ''' <summary>
        ''' The audit version of the branch, as the gMaestra book holds it.
        ''' </summary>
        Public Function getVersionAud_Sucursal() As String
            ' With no row, ExecuteScalar gives Nothing, which Convert.ToString turns into an empty
            ' string rather than throwing.
            Return Convert.ToString(SqlHelper.ExecuteScalar(String.Format("select {0} from {1}", DAL.FieldName.VersionAud_Sucursal, DAL.BookName), DAL.ConnectionString))
        End Function

        Public Sub UpdateVersionAud_Suc(Version As String)
            ' {1} takes the book and {0} the column; with no where clause, the version is written
            ' to every row of the book.
            SqlHelper.ExecuteNonQuery(String.Format("update {1} set {0} = @p0", DAL.FieldName.VersionAud_Sucursal, DAL.BookName), DAL.ConnectionString, Version)
        End Sub

    End Class

End Namespace
