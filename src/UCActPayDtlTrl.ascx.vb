' A user control that edits the detail rows of an activity payment in a GridView and writes them
' to the database through the ActPayDtlTrl data layer. The host page steers it with the
' work-status string ("add", "edit", "save", "cancel" or ""), the default values set through the
' Set* properties, and the AddData, EditData, SaveData, DeleteData and CancelData calls. In Load,
' the grid's typed values are collected into objGrid2DT while adding or editing. In PreRender, the
' table is reloaded from the database when not adding or editing, and then bound back to the grid
' with a money subtotal. Saving first collects and checks the rows, then inserts them for "add",
' or deletes and re-inserts them for "edit".
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports MyWebTools.Fun_Web
Imports MyWebTools.ObjCtrlTool
Imports MyWebTools.GridViewTool
Imports MyAutoDataCollection.CollectByAttributes.MultipleData
Imports MyDBTools.DBSQLTool
Imports MyExtensionsTools.ExtenNum
Imports MySessionTools
Imports UI.ObbeNor.UC.My.Resources.Resources



Partial Public Class UCActPayDtlTrl
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' The working table shared by load, row adding, checking and saving; it holds the grid
    ''' contents between the collect and bind steps.
    ''' </summary>
    Public objGrid2DT As DataTable ' 回傳的資料列資訊
    Public strCtrlModFlag As String

    Public intCtrlDefYear As Integer
    Public intCtrlDefMonth As Integer
    Private bolAddOldFlag As Boolean = False

    Public objSqlCn As SqlConnection
    ''' <summary>
    ''' Only "add" and "edit" make the grid editable and stop the reload from the database. This
    ''' field is not kept across postbacks by this class, so the host must set it again on each
    ''' request.
    ''' </summary>
    Private strWorkStatus As String
    Private intCtrlAcmNo As Integer
    Private intCtrlPayNo As Integer
    Private intCtrlPayYear As Integer
    Private intCtrlacpTrlNo As Integer

    Public Property SetWorkStatus() As String
        Get
            Return strWorkStatus
        End Get
        Set(ByVal Value As String)
            strWorkStatus = Value
        End Set
    End Property

    Public WriteOnly Property SetDefYear() As Integer
        Set(ByVal Value As Integer)
            intCtrlDefYear = Value
        End Set
    End Property

    Public WriteOnly Property SetDefAcmNo() As Integer
        Set(ByVal value As Integer)
            intCtrlAcmNo = value
        End Set
    End Property

    Public WriteOnly Property SetDefAcpTrlNo() As Integer
        Set(ByVal value As Integer)
            intCtrlacpTrlNo = value
        End Set
    End Property

    Public WriteOnly Property SetDefPayNo() As Integer
        Set(ByVal value As Integer)
            intCtrlPayNo = value
        End Set
    End Property

    Public WriteOnly Property SetDefPayYear() As Integer
        Set(ByVal value As Integer)
            intCtrlPayYear = value
        End Set
    End Property

    ''' <summary> 取得目前GridView控制項中的資料筆數。 </summary>
    Public ReadOnly Property GetGrid2Cnt() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Property DataSource() As DataTable
        Get
            Return objGrid2DT
        End Get
        Set(ByVal Value As DataTable)
            objGrid2DT = Value
        End Set
    End Property


    ''' <summary> 取得呼叫活動的活動支付資料表資料。 </summary>
    ''' <param name="parAcmNo">活動代號</param>
    Private Function GetActPayTrlDtlDT(ByVal parAcmNo As Integer) As DataTable
        ' The pay number is fixed at 1 and the pay year is the session's default year, so only the
        ' caller's activity number changes between queries.
        Dim strWhere As String = " And acmNo=@parAcmNo" + _
                                 " And acpPayYear=@parAcpPayYear And acpPayNo=@parAcpPayNo"
        Dim sqlParameter As New MyDBTools.DBBaseTool.ParameterCollection
        sqlParameter.Add(DB.ObbeNor.DAT.DataModule.actPayTrl.TableDBParameter.acmNo(parAcmNo))
        sqlParameter.Add(DB.ObbeNor.DAT.DataModule.actPayTrl.TableDBParameter.acpPayYear(SessionManager.Default_Year))
        sqlParameter.Add(DB.ObbeNor.DAT.DataModule.actPayTrl.TableDBParameter.acpPayNo(1))
        Return DB.ObbeNor.DAT.DAL.ActPayDtlTrl.GetSelectDT(SessionManager.Default_Year, _
                                                         , , , , strWhere, , sqlParameter)
    End Function

    '***************************************************************************************
    '***************************************************************************************
    '功能：UserControl的"Page_Load"事件。
    '處理：開啟連結資料表。
    '參數：
    '***************************************************************************************
    '***************************************************************************************
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' On the first request the row buttons start disabled; EditData or AddData turn them on.
        If Not IsPostBack Then
            Me.BtnSaveStatus()
        End If
        If objGrid2DT Is Nothing Then
            ' The table is loaded from the database only when nothing was supplied through
            ' DataSource.
            objGrid2DT = GetActPayTrlDtlDT(intCtrlAcmNo)
        End If
        If strWorkStatus = "add" OrElse strWorkStatus = "edit" Then
            ' While editing, the values typed into the grid replace the loaded table, so a
            ' postback keeps the user's input.
            GetUCDataSource(objGrid2DT)
        End If
    End Sub

    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        ' Outside add and edit, the table is read again from the database, so the grid shows
        ' stored data rather than anything left in memory.
        If strWorkStatus <> "edit" And strWorkStatus <> "add" Then objGrid2DT = GetActPayTrlDtlDT(intCtrlAcmNo)
        SetUCDataSource(objGrid2DT)
    End Sub

    Public Sub AddData()
        TxtClear()
        Me.BtnAddStatus()
        bolAddOldFlag = True
        ' Starts a new entry from a table queried for activity -1 instead of the current activity,
        ' then adds one blank row.
        objGrid2DT = GetActPayTrlDtlDT(-1)
        AddRow(1, False)
    End Sub

    Public Sub EditData()
        Me.BtnAddStatus()
    End Sub

    Public Sub DeleteData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
        ' The command argument is not passed on; only the transaction goes to the delete.
        UpdateDeleteData(parTrans)
        ' Clearing the status makes the next PreRender reload from the database.
        strWorkStatus = ""
    End Sub

    Public Sub SaveData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
        Dim strCheckData As String
        ' The rows must be collected from the grid before the check, or the check and the insert
        ' would work on stale data.
        GetUCDataSource(objGrid2DT)
        strCheckData = CheckAllInputData()
        If strCheckData = "OK" Then
            If strWorkStatus = "add" Then
                ' The status becomes "save" and the buttons are disabled only when the write
                ' returns "Y". A failed write throws instead, so the control stays in its editing
                ' state.
                If UpdateAddData(parTrans) = "Y" Then
                    BtnSaveStatus()
                    strWorkStatus = "save"
                End If
            ElseIf strWorkStatus = "edit" Then
                If UpdateEditData(parTrans) = "Y" Then
                    BtnSaveStatus()
                    strWorkStatus = "save"
                End If
            End If
        Else
            ' A failed check is reported to the caller as an exception whose message is the
            ' check's text.
            Throw New Exception(strCheckData)
        End If
    End Sub

    Public Sub CancelData()
        BtnSaveStatus()
        strWorkStatus = "cancel"
    End Sub

    Public Sub BtnAddStatus()
        BtnAddRow.Enabled = True

        TBRowQty.Enabled = True
    End Sub

    Public Sub BtnSaveStatus()
        BtnAddRow.Enabled = False

        TBRowQty.Enabled = False
    End Sub

    Public Sub TxtClear()
        TBRowQty.Text = "1"
    End Sub


    ''' <summary> 委託事件，取得目前最大項次編號。 </summary>
    Public Event GetAcpTrlNo(ByRef parAcmYear As Integer, ByRef parAcmNo As Integer, ByRef parAcpTrlNo As Integer)

    ''' <param name="parQty">新增資料的筆數</param>
    ''' <param name="parCopyLastData">是否要複製上一筆的資料</param>
    Private Sub AddRow(Optional ByVal parQty As Integer = 1, _
                       Optional ByVal parCopyLastData As Boolean = False)
        Dim intCnt As Integer
        Dim objDVRow As DataRow
        Dim intNewDSno As Integer
        ' Handlers receive the year, activity number and item number by reference and can
        ' overwrite them before the new rows are built from them.
        RaiseEvent GetAcpTrlNo(intCtrlDefYear, intCtrlAcmNo, intCtrlacpTrlNo)
        ' A quantity of zero or less, for example from an empty or non-numeric text box, is
        ' treated as 1.
        If parQty < 1 Then parQty = 1
        intNewDSno = 0
        For intCnt = 1 To parQty
            ' The highest acdNo is found again on each pass, so rows added earlier in the loop
            ' count. With existing acdNo 1..3 and parQty 2, the new rows get 4 and 5; on an empty
            ' table the first row gets 1.
            If objGrid2DT.DefaultView.Count > 0 Then
                objGrid2DT.DefaultView.Sort = " acdNo Desc "
                intNewDSno = ToMyInteger(objGrid2DT.DefaultView(0)("acdNo").ToString)
                objGrid2DT.DefaultView.Sort = " acdNo "
            End If
            If parCopyLastData AndAlso objGrid2DT.DefaultView.Count > 0 Then
                ' The copy is taken from the last row in Rows order, not the sorted view, and then
                ' receives the next acdNo.
                objGrid2DT.ImportRow(objGrid2DT.Rows(objGrid2DT.Rows.Count - 1))
                objGrid2DT.Rows(objGrid2DT.Rows.Count - 1).Item("acdNo") = intNewDSno + 1
            Else
                objDVRow = objGrid2DT.NewRow()
                objDVRow("acmYear") = intCtrlDefYear
                objDVRow("acmNo") = intCtrlAcmNo
                objDVRow("acpPayYear") = intCtrlDefYear
                objDVRow("acpPayNo") = 1
                objDVRow("acpTrlNo") = intCtrlacpTrlNo
                objDVRow("acmTrlNo") = 0
                objDVRow("acdNo") = intNewDSno + 1
                objGrid2DT.Rows.Add(objDVRow)
            End If
        Next
    End Sub

    Public Sub GetUCDataSource(Optional ByRef parEmptyDT As DataTable = Nothing)
        ' The table is passed ByRef, so a caller that passes Nothing gets back the new empty table
        ' the method created.
        If parEmptyDT Is Nothing Then parEmptyDT = Me.GetEmptyDT
        ' Existing rows are removed first, so the result holds only what is on the grid now and no
        ' rows are duplicated.
        parEmptyDT.Clear()

        '*****************************************
        '處理
        '功能：將面版中的資料傳到parEmptyDT中。
        '*****************************************
        CollectData(Me.GV_actPayDtlTrl, parEmptyDT, "ctl_Del")

        ' The collected table also becomes the control's working table, whatever variable was
        ' passed in.
        objGrid2DT = parEmptyDT
    End Sub

    Public Sub SetUCDataSource(ByRef parDT As DataTable)
        If parDT Is Nothing Then parDT = Me.GetEmptyDT
        '*****************************************
        '處理
        '功能：將parDT中的資料顯示到面版中。
        '*****************************************
        GV_actPayDtlTrl.DataSource = parDT
        GV_actPayDtlTrl.DataBind()

        ' After DataBind, the "ctl_"-prefixed controls in each grid row are filled from parDT, and
        ' the header stays visible even when there are no rows.
        SetDataToGridCtrl(GV_actPayDtlTrl, parDT, "ctl_")
        EmptyGridShowHeader(GV_actPayDtlTrl)
        '*****************************************
        '小計
        Dim curTotalMoney As Double
        curTotalMoney = 0
        For Each objRow In parDT.Rows
            ' Val turns an empty or non-numeric value into 0, so blank money cells add nothing.
            ' With "1200" and "" the total is 1200, shown as "1,200"; the "#,0" format drops any
            ' fraction.
            curTotalMoney += Val(objRow("acdMoney") & "")
        Next
        SetCtrlVal(Me, "ctl_TrlTotalMoney", Format(curTotalMoney, "#,0"))
    End Sub

    Protected Sub BtnAddRow_Click(sender As Object, e As EventArgs) Handles BtnAddRow.Click
        If objGrid2DT Is Nothing Then objGrid2DT = Me.GetEmptyDT
        ' Typed values are collected before rows are added, so rebinding does not throw away
        ' unsaved edits.
        GetUCDataSource(objGrid2DT)
        AddRow(ToMyInteger(TBRowQty.Text), CBCopyLastData.Checked)
        SetUCDataSource(objGrid2DT)
    End Sub

    Private Function GetEmptyDT() As DataTable
        Return DB.ObbeNor.DAT.DAL.ActPayDtlTrl.GetEmptyDT
    End Function

    ''' <summary> 設定控制項是否唯讀，並且換行。 </summary>
    Private Sub GV_actPayDtlTrl_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles GV_actPayDtlTrl.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            For Each objGridCell As Control In e.Row.Controls
                For Each objFieldCtrl As Control In objGridCell.Controls
                    If TypeOf (objFieldCtrl) Is TextBox Then
                        ' Text boxes and check boxes in data rows can be edited only while the
                        ' status is "add" or "edit"; header and footer rows are left as they are.
                        CType(objFieldCtrl, TextBox).Enabled = GetCtrlEnabled()
                    End If
                    If TypeOf (objFieldCtrl) Is CheckBox Then
                        CType(objFieldCtrl, CheckBox).Enabled = GetCtrlEnabled()
                    End If
                Next
            Next
            SetControlEnabled(e.Row, "btn_FMisce", GetCtrlEnabled())
        End If
    End Sub

    Private Function GetCtrlEnabled() As Boolean
        If strWorkStatus = "add" OrElse strWorkStatus = "edit" Then
            Return True
        Else
            Return False
        End If
    End Function


    '程式區(表單資料檢查)****************************************************************


    Private Function CheckAllInputData() As String
        Dim strMsgBug As String = ""
        '**********************************************************************************
        '工作說明：
        '判斷資料是否有漏.
        '**********************************************************************************
        If objGrid2DT.Rows.Count > 0 Then
            For Each objRow As DataRow In objGrid2DT.Rows
                ' Every row is stamped with the item number last received, including a number a
                ' GetAcpTrlNo handler may have changed.
                objRow("acpTrlNo") = intCtrlacpTrlNo
            Next
        Else
            ' An empty table counts as a failure, so "OK" is returned only when there is at least
            ' one row.
            strMsgBug &= "資料收集器並沒有收集到資料。"
        End If

        If strMsgBug = "" Then strMsgBug = "OK"
        Return strMsgBug
    End Function


    Private Function UpdateAddData(Optional ByVal parTrans As SqlTransaction = Nothing) As String
        Dim objSqlCn As SqlConnection = Nothing
        Dim objSqlCm As SqlCommand = Nothing
        Dim bolCheckOpenCn As Boolean
        ' When CheckConnection returns True, this method commits or rolls back and closes the
        ' connection itself. When it returns False, those steps are left to whoever supplied the
        ' transaction.
        bolCheckOpenCn = CheckConnection(objSqlCm, parTrans, objSqlCn)
        Try
            DB.ObbeNor.DAT.DAL.ActPayDtlTrl.AutoUpdateDataToDBSrv(objGrid2DT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Add, _
                                                                 objSqlCm, objSqlCn, parTrans)

            If bolCheckOpenCn Then parTrans.Commit()
            Return "Y"
        Catch ex As Exception
            If bolCheckOpenCn Then parTrans.Rollback()
            Throw ex
        Finally
            If bolCheckOpenCn Then
                CloseCn(objSqlCn, objSqlCm, parTrans)
            End If
        End Try
    End Function

    Private Function UpdateDeleteData(Optional ByVal parTrans As SqlTransaction = Nothing) As String
        Dim objSqlCn As SqlConnection = Nothing
        Dim objSqlCm As SqlCommand = Nothing
        Dim bolCheckOpenCn As Boolean
        bolCheckOpenCn = CheckConnection(objSqlCm, parTrans, objSqlCn)
        Try
            '清空原借據資料
            DB.ObbeNor.DAT.DAL.ActPayDtlTrl.DeleteData(intCtrlDefYear, intCtrlAcmNo, 0, IIf(intCtrlPayYear = 0, intCtrlDefYear, intCtrlPayYear), intCtrlPayNo, objSqlCm, objSqlCn, parTrans)

            If bolCheckOpenCn Then parTrans.Commit()
            Return "Y"
        Catch ex As Exception
            If bolCheckOpenCn Then parTrans.Rollback()
            Throw ex
        Finally
            If bolCheckOpenCn Then
                CloseCn(objSqlCn, objSqlCm, parTrans)
            End If
        End Try
    End Function

    Private Function UpdateEditData(Optional ByVal parTrans As SqlTransaction = Nothing) As String
        Dim objSqlCn As SqlConnection = Nothing
        Dim objSqlCm As SqlCommand = Nothing
        Dim bolCheckOpenCn As Boolean
        bolCheckOpenCn = CheckConnection(objSqlCm, parTrans, objSqlCn)
        Try
            ' An edit replaces the stored rows: the old rows are deleted and the current ones
            ' inserted, both under the same transaction argument.
            UpdateDeleteData(parTrans)
            UpdateAddData(parTrans)
            If bolCheckOpenCn Then parTrans.Commit()
            Return "Y"
        Catch ex As Exception
            If bolCheckOpenCn Then parTrans.Rollback()
            Throw ex
        Finally
            If bolCheckOpenCn Then
                CloseCn(objSqlCn, objSqlCm, parTrans)
            End If
        End Try
    End Function

End Class
