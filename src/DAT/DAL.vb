Namespace DAL

    ''' <summary> Table actPayDtlTrl: the payment-detail lines of an activity's payment. </summary>
    Public Class ActPayDtlTrl
        Private Const Columns As String = "acmYear, acmNo, acmTrlNo, acpPayYear, acpPayNo, acpTrlNo, acdNo, acdMoney"

        ''' <summary>
        ''' The rows whose given key columns match, further filtered by parWhere (" And ..." text using
        ''' parParameters), in parOrder.
        ''' </summary>
        Public Shared Function GetSelectDT(Optional ByVal parAcmYear As Integer? = Nothing, _
                                           Optional ByVal parAcmNo As Integer? = Nothing, _
                                           Optional ByVal parAcmTrlNo As Integer? = Nothing, _
                                           Optional ByVal parAcpPayYear As Integer? = Nothing, _
                                           Optional ByVal parAcpPayNo As Integer? = Nothing, _
                                           Optional ByVal parWhere As String = "", _
                                           Optional ByVal parOrder As String = "acdNo", _
                                           Optional ByVal parParameters As List(Of SqlParameter) = Nothing) As DataTable
            ' The three are passed in as Nothing and filled by reference. The Commit below relies
            ' on CheckConnection handing back a transaction along with a command bound to it.
            Dim objSqlCn As SqlConnection = Nothing
            Dim objSqlCm As SqlCommand = Nothing
            Dim objTrans As SqlTransaction = Nothing
            CheckConnection(objSqlCm, objTrans, objSqlCn)
            Try
                ' "WHERE 1=1" lets every key filter and parWhere start uniformly with " And". When
                ' no key is given, the statement still stands.
                Dim strSql As String = "SELECT " & Columns & " FROM actPayDtlTrl WHERE 1=1"
                ' Only keys that have a value add a condition and a parameter. For example,
                ' GetSelectDT(parAcmNo:=5) yields "... WHERE 1=1 And acmNo=@acmNo ORDER BY acdNo"
                ' with @acmNo = 5.
                Dim keys As New Dictionary(Of String, Integer?) From {{"acmYear", parAcmYear}, {"acmNo", parAcmNo},
                    {"acmTrlNo", parAcmTrlNo}, {"acpPayYear", parAcpPayYear}, {"acpPayNo", parAcpPayNo}}
                For Each key In keys
                    If key.Value.HasValue Then
                        strSql &= " And " & key.Key & "=@" & key.Key
                        objSqlCm.Parameters.AddWithValue("@" & key.Key, key.Value.Value)
                    End If
                Next
                ' Caller parameters sit beside the key parameters in one command, so their names
                ' must differ from @acmYear, @acmNo and the rest. The par-prefixed names built in
                ' DataModule do.
                If parParameters IsNot Nothing Then objSqlCm.Parameters.AddRange(parParameters.ToArray)
                ' parWhere and parOrder go in as raw text, not as parameters. parWhere must begin
                ' with a space and "And", as " And 1=0" does. parOrder must be a valid ORDER BY
                ' list.
                objSqlCm.CommandText = strSql & parWhere & " ORDER BY " & parOrder
                Dim OutDT As New DataTable("actPayDtlTrl")
                Using objAdapter As New SqlDataAdapter(objSqlCm)
                    objAdapter.Fill(OutDT)
                End Using
                ' The read runs inside the transaction and is committed only after Fill succeeds.
                ' If Fill throws, no Commit happens, and the Finally still releases everything.
                objTrans.Commit()
                Return OutDT
            Finally
                CloseCn(objSqlCn, objSqlCm, objTrans)
            End Try
        End Function

        ''' <summary> The table's columns with no rows. </summary>
        Public Shared Function GetEmptyDT() As DataTable
            ' "1=0" matches no row, but Fill still builds the eight columns from the result's
            ' schema. Callers therefore get a correctly shaped table to add rows to.
            Return GetSelectDT(parWhere:=" And 1=0")
        End Function

        ''' <summary> Deletes the lines of one payment, in the caller's transaction. </summary>
        Public Shared Sub DeleteData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmTrlNo As Integer, _
                                     ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, _
                                     ByVal parSqlCm As SqlCommand, ByVal parSqlCn As SqlConnection, ByVal parTrans As SqlTransaction)
            ' The command belongs to the caller and may carry parameters from an earlier
            ' statement. Clearing it avoids stale or duplicate names.
            parSqlCm.Parameters.Clear()
            ' Every line of the payment is deleted whatever its acpTrlNo or acdNo. Deleting
            ' nothing is not an error, and committing or rolling back is left to the caller.
            parSqlCm.CommandText = "DELETE FROM actPayDtlTrl WHERE acmYear=@acmYear And acmNo=@acmNo And acmTrlNo=@acmTrlNo" & _
                                   " And acpPayYear=@acpPayYear And acpPayNo=@acpPayNo"
            parSqlCm.Parameters.AddWithValue("@acmYear", parAcmYear)
            parSqlCm.Parameters.AddWithValue("@acmNo", parAcmNo)
            parSqlCm.Parameters.AddWithValue("@acmTrlNo", parAcmTrlNo)
            parSqlCm.Parameters.AddWithValue("@acpPayYear", parAcpPayYear)
            parSqlCm.Parameters.AddWithValue("@acpPayNo", parAcpPayNo)
            parSqlCm.ExecuteNonQuery()
        End Sub

        ''' <summary> Inserts every row of parDT, in the caller's transaction. </summary>
        Public Shared Sub AutoUpdateDataToDBSrv(ByVal parDT As DataTable, ByVal parDMLType As MyAutoUpdateDBData.EnumClass.SqlDMLType, _
                                                ByVal parSqlCm As SqlCommand, ByVal parSqlCn As SqlConnection, ByVal parTrans As SqlTransaction)
            ' The statement text is set once; only its parameters change from row to row.
            parSqlCm.CommandText = "INSERT INTO actPayDtlTrl (" & Columns & ") VALUES (@" & Columns.Replace(", ", ", @") & ")"
            For Each objRow As DataRow In parDT.Rows
                ' Clearing once per row keeps each row's eight parameters from piling onto the
                ' previous row's.
                parSqlCm.Parameters.Clear()
                ' Splitting on "," leaves leading spaces, hence Trim. Every row of parDT must have
                ' all eight columns, and a DBNull value goes in as NULL.
                For Each strColumn In Columns.Split(","c)
                    parSqlCm.Parameters.AddWithValue("@" & strColumn.Trim, objRow(strColumn.Trim))
                Next
                ' A failing insert, for example a duplicate key, throws out of the loop. Rows
                ' already inserted stay in the caller's transaction for it to roll back.
                parSqlCm.ExecuteNonQuery()
            Next
        End Sub
    End Class

End Namespace
