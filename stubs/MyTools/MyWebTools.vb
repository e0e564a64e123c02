' Stand-in for the maker's MyWebTools library, which cannot be had: only the members the control calls.

Namespace MyWebTools

    Public Module ObjCtrlTool
        ''' <summary> Shows the text in the control with that ID under parent. </summary>
        Public Sub SetCtrlVal(ByVal parent As Control, ByVal id As String, ByVal text As String)
            CType(parent.FindControl(id), ITextControl).Text = text
        End Sub

        ''' <summary> Enables or disables the control with that ID under parent. </summary>
        Public Sub SetControlEnabled(ByVal parent As Control, ByVal id As String, ByVal enabled As Boolean)
            CType(parent.FindControl(id), WebControl).Enabled = enabled
        End Sub
    End Module

    Public Module GridViewTool
        ''' <summary> A grid with no rows still shows its header. </summary>
        Public Sub EmptyGridShowHeader(ByVal grid As GridView)
            grid.ShowHeaderWhenEmpty = True
            If grid.Rows.Count = 0 Then grid.DataBind()
        End Sub

        ''' <summary> Puts each bound row's column values into that grid row's controls named prefix + column name. </summary>
        Public Sub SetDataToGridCtrl(ByVal grid As GridView, ByVal table As DataTable, ByVal prefix As String)
            For Each gridRow As GridViewRow In grid.Rows
                Dim dataRow As DataRowView = table.DefaultView(gridRow.DataItemIndex)
                For Each col As DataColumn In table.Columns
                    Dim ctl As Control = gridRow.FindControl(prefix & col.ColumnName)
                    If ctl IsNot Nothing Then CtrlText(ctl) = dataRow(col.ColumnName).ToString
                Next
            Next
        End Sub

        ''' <summary> The text of a grid input: a HiddenField's value, else the control's text. </summary>
        Friend Property CtrlText(ByVal ctl As Control) As String
            Get
                If TypeOf ctl Is HiddenField Then Return CType(ctl, HiddenField).Value
                Return CType(ctl, ITextControl).Text
            End Get
            Set(ByVal value As String)
                If TypeOf ctl Is HiddenField Then
                    CType(ctl, HiddenField).Value = value
                Else
                    CType(ctl, ITextControl).Text = value
                End If
            End Set
        End Property
    End Module

End Namespace
