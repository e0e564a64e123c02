' Stand-in for the maker's MyDBTools library, which cannot be had: only the members the control and its data layer call.

Namespace MyDBTools

    Public Class DBBaseTool
        ''' <summary> The SqlParameters handed to a data layer query. </summary>
        Public Class ParameterCollection
            Inherits List(Of SqlParameter)
        End Class
    End Class

    Public Module DBSQLTool
        ''' <summary>
        ''' With no transaction given, opens a connection with the web.config connection string "ObbeNor",
        ''' begins a transaction, makes the command on it and returns True. Given a transaction, makes the
        ''' command on its connection and returns False.
        ''' </summary>
        Public Function CheckConnection(ByRef cm As SqlCommand, ByRef trans As SqlTransaction, ByRef cn As SqlConnection) As Boolean
            Dim opened As Boolean = trans Is Nothing
            If opened Then
                cn = New SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("ObbeNor").ConnectionString)
                cn.Open()
                trans = cn.BeginTransaction()
            Else
                cn = trans.Connection
            End If
            cm = cn.CreateCommand()
            cm.Transaction = trans
            Return opened
        End Function

        ''' <summary> Disposes the command and the transaction and closes the connection. </summary>
        Public Sub CloseCn(ByRef cn As SqlConnection, ByRef cm As SqlCommand, ByRef trans As SqlTransaction)
            If cm IsNot Nothing Then cm.Dispose()
            If trans IsNot Nothing Then trans.Dispose()
            If cn IsNot Nothing Then cn.Close()
        End Sub
    End Module

End Namespace

Namespace MyAutoUpdateDBData

    Public Class EnumClass
        Public Enum SqlDMLType
            Add
        End Enum
    End Class

End Namespace
