Namespace EntityObjects
    Public Class CLS_gMaestraInfo
        ''' <summary>
        ''' Column names of the gMaestra book.
        ''' </summary>
        Public Class FieldNames
            Public ReadOnly Property VersionAud_Sucursal As String = "VersionAud_Sucursal"
        End Class
    End Class
End Namespace
