' Stand-in for the maker's MyAutoDataCollection library, which cannot be had: only the member the control calls.

Namespace MyAutoDataCollection.CollectByAttributes

    Public Module MultipleData
        ''' <summary>
        ''' For each grid row whose box delId is not ticked, adds a table row with every column read back
        ''' from the control named ctl_ + column name; a blank entry becomes DBNull.
        ''' </summary>
        Public Sub CollectData(ByVal grid As GridView, ByVal table As DataTable, ByVal delId As String)
            For Each gridRow As GridViewRow In grid.Rows
                Dim del As CheckBox = CType(gridRow.FindControl(delId), CheckBox)
                If del IsNot Nothing AndAlso del.Checked Then Continue For
                Dim row As DataRow = table.NewRow()
                For Each col As DataColumn In table.Columns
                    Dim ctl As Control = gridRow.FindControl("ctl_" & col.ColumnName)
                    If ctl Is Nothing Then Continue For
                    Dim text As String = MyWebTools.GridViewTool.CtrlText(ctl).Trim
                    row(col) = If(text = "", DBNull.Value, CObj(text))
                Next
                table.Rows.Add(row)
            Next
        End Sub
    End Module

End Namespace
