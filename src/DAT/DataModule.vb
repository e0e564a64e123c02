' Builds Int-typed SqlParameters for the key columns of table actPayTrl, each named to match its
' placeholder in the query text.
Namespace DataModule

    Public Class actPayTrl
        ''' <summary> The parameters that queries on table actPayTrl's keys name in their WHERE text. </summary>
        Public Class TableDBParameter
            Public Shared Function acmNo(ByVal value As Integer) As SqlParameter
                ' Each call returns a new parameter, because one SqlParameter cannot sit in two
                ' commands' parameter collections at once.
                Return New SqlParameter("@parAcmNo", SqlDbType.Int) With {.Value = value}
            End Function

            Public Shared Function acpPayYear(ByVal value As Integer) As SqlParameter
                Return New SqlParameter("@parAcpPayYear", SqlDbType.Int) With {.Value = value}
            End Function

            Public Shared Function acpPayNo(ByVal value As Integer) As SqlParameter
                Return New SqlParameter("@parAcpPayNo", SqlDbType.Int) With {.Value = value}
            End Function
        End Class
    End Class

End Namespace
