''' <summary> The example page: it hosts UCActPayDtlTrl and does the host's part for it. </summary>
Public Class _Default
    Inherits Page

    Protected TBAcmNo, TBAcpTrlNo As TextBox
    Protected WithEvents BtnAdd, BtnEdit, BtnSave, BtnDelete, BtnCancel As Button
    Protected LblMsg As Label
    Protected WithEvents UC As UCActPayDtlTrl

    ''' <summary> The control keeps no state: before it loads, every request hands it the year, activity, payment, line number and mode. </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        SessionManager.Default_Year = Date.Today.Year ' as a login page would
        UC.SetDefYear = SessionManager.Default_Year
        UC.SetDefAcmNo = ToMyInteger(TBAcmNo.Text)
        UC.SetDefPayNo = 1
        UC.SetDefAcpTrlNo = ToMyInteger(TBAcpTrlNo.Text)
        UC.SetWorkStatus = CStr(ViewState("Mode"))
    End Sub

    Private Sub UC_GetAcpTrlNo(ByRef parAcmYear As Integer, ByRef parAcmNo As Integer, ByRef parAcpTrlNo As Integer) Handles UC.GetAcpTrlNo
        parAcpTrlNo = ToMyInteger(TBAcpTrlNo.Text)
    End Sub

    Private Sub BtnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAdd.Click
        UC.SetWorkStatus = "add"
        UC.AddData()
        KeepMode()
    End Sub

    Private Sub BtnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnEdit.Click
        UC.SetWorkStatus = "edit"
        UC.EditData()
        KeepMode()
    End Sub

    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSave.Click
        Try
            UC.SaveData()
        Catch ex As Exception
            LblMsg.Text = ex.Message
        End Try
        KeepMode()
    End Sub

    Private Sub BtnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDelete.Click
        UC.SetWorkStatus = "delete"
        UC.DeleteData()
        KeepMode()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCancel.Click
        UC.SetWorkStatus = "cancel"
        UC.CancelData()
        KeepMode()
    End Sub

    ''' <summary> Keeps the mode the control reports back for the next request. </summary>
    Private Sub KeepMode()
        ViewState("Mode") = UC.SetWorkStatus
    End Sub
End Class
