' Code-behind for a page that edits, per department and summary type, which summary entries are
' displayed or printed, plus their sort order and weightage. Page_Load fills the department and
' type dropdowns and shows an empty repeater. The Show button calls LoadSettings, which fetches
' the rows and records the department and type in ViewState. The Save button calls Save, which
' reads the repeater's row controls back into a list, rejects duplicate sort orders and passes the
' list to SettingsBLL. Both operations report results through client script registered by
' RunScript.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Public Class EMR_SummaryDisplayOrder
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''updateProgress1 control.
    '''</summary>
    Protected WithEvents updateProgress1 As Global.System.Web.UI.UpdateProgress

    '''<summary>
    '''cmbType control.
    '''</summary>
    Protected WithEvents cmbType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmbDepartment control.
    '''</summary>
    Protected WithEvents cmbDepartment As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnShow control.
    '''</summary>
    Protected WithEvents btnShow As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''rptOrder control.
    '''</summary>
    Protected WithEvents rptOrder As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''updPanel1 control.
    '''</summary>
    Protected WithEvents updPanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''btSave control.
    '''</summary>
    Protected WithEvents btSave As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' A single helper instance, shared by the session check and by every catch block's logging.
    ''' </summary>
    Dim _genFun As GenFunction = New GenFunction

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Runs on every request, postbacks included, before any data is loaded.
            _genFun.CheckSession()
            If Not IsPostBack Then
                ' On the first request the dropdowns are not bound yet, so the condition in
                ' LoadSettings fails and the repeater is bound to an empty table.
                LoadSettings()

                Dim _Doc As DoctorBLL

                Dim dtSummaryType, dtDepartment As New DataTable()

                Dim objSetBll As New SettingsBLL()

                _Doc = New DoctorBLL

                dtDepartment = _Doc.EMR_GetDepartment("", "Y") ' Get All dept..


                If (dtDepartment.Rows.Count > 0) Then

                    cmbDepartment.DataSource = dtDepartment
                    cmbDepartment.DataTextField = "DPC_DESC"
                    cmbDepartment.DataValueField = "DP_CODE"
                    cmbDepartment.DataBind()

                End If

                dtSummaryType = objSetBll.GetSummaryOrderType()

                If (dtSummaryType.Rows.Count > 0) Then

                    cmbType.DataSource = dtSummaryType
                    ' No DataValueField is set, so each item's value equals its SDC_TYPE text;
                    ' this is why LoadSettings can pass cmbType.Text as the type.
                    cmbType.DataTextField = "SDC_TYPE"

                    cmbType.DataBind()

                End If

                ' Clear removes the rows and Reset also drops the columns. The repeater therefore
                ' starts with no items until Show is clicked, and Save then reports there is
                ' nothing to save.
                dtSummaryType.Clear()
                dtSummaryType.Reset()
                rptOrder.DataSource = dtSummaryType
                rptOrder.DataBind()

            End If

        Catch ex As Exception
            ' Errors here are logged with the method name and request URL, but nothing is shown to
            ' the user.
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub


    Public Sub LoadSettings()
        Try
            Dim dt As New DataTable()
            Dim objSetBll As New SettingsBLL()
            ' A type value of "0" or an empty department is treated as no selection, and an empty
            ' table is bound, which clears the repeater.
            If (cmbType.Text <> "0") And (cmbDepartment.SelectedValue <> "") Then
                dt = objSetBll.GetTreatmentSummaryOrder(cmbType.Text, "", cmbDepartment.SelectedValue)
                ' The department and type that produced these rows are remembered across postbacks
                ' so Save can attach them to every row.
                ViewState("DpCode") = cmbDepartment.SelectedValue
                ViewState("TranStype") = cmbType.SelectedValue
                ' Select with an empty filter returns every row as a DataRow array ordered by the
                ' SortOrder column; the repeater binds to that array.
                rptOrder.DataSource = dt.Select("", "SortOrder")
                rptOrder.DataBind()
            Else
                rptOrder.DataSource = dt
                rptOrder.DataBind()
            End If

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub


    Protected Sub btnShow_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnShow.ServerClick
        LoadSettings()

    End Sub

    Public Sub Save()
        Try

            Dim lstSummaryOrderDisplaydto As New List(Of SummaryOrderDisplaydto)

            Dim objSetBll As New SettingsBLL()

            Dim objSummaryOrder As SummaryOrderDisplaydto

            ' Covers both the initial empty page and a selection that returned no rows.
            If rptOrder.Items.Count = 0 Then
                RunScript("ShowError('Warning','No data to save');")
                cmbType.Focus()
                Return
            End If

            With rptOrder

                For i As Integer = 0 To rptOrder.Items.Count - 1
                    objSummaryOrder = New SummaryOrderDisplaydto
                    ' Val reads the leading number of the text and ignores the rest, so a blank or
                    ' non-numeric field becomes 0 instead of raising an error.
                    objSummaryOrder.slno = CInt(Val(CType(.Items.Item(i).FindControl("hdnSlno"), HtmlInputHidden).Value))
                    objSummaryOrder.DisplayStatus = IIf(CType(.Items.Item(i).FindControl("chkDispStatus"), HtmlInputCheckBox).Checked = True, "Y", "N")
                    objSummaryOrder.PrintStatus = IIf(CType(.Items.Item(i).FindControl("chkPrintStatus"), HtmlInputCheckBox).Checked = True, "Y", "N")
                    ' The text is normalised through Val: "05" is stored as "5" and "abc" as "0".
                    objSummaryOrder.SortOrder = CStr(Val(CType(.Items.Item(i).FindControl("txtorder"), HtmlInputText).Value))
                    objSummaryOrder.UniqueID = CType(.Items.Item(i).FindControl("txtUniqueID"), HtmlInputText).Value
                    ' CInt rounds halves to the nearest even number, so a weightage of "2.5" is
                    ' saved as 2 and "3.5" as 4.
                    objSummaryOrder.Weightage = CInt(Val(CType(.Items.Item(i).FindControl("txtWeightage"), HtmlInputText).Value))
                    ' Department and type are those that loaded the rows, not the dropdowns at
                    ' save time.
                    objSummaryOrder.DpCode = CStr(ViewState("DpCode"))
                    objSummaryOrder.TransactionName = CType(.Items.Item(i).FindControl("hdnTransactionName"), HtmlInputHidden).Value
                    objSummaryOrder.MenuName = CType(.Items.Item(i).FindControl("hdnMenuName"), HtmlInputHidden).Value
                    objSummaryOrder.EdnType = CType(.Items.Item(i).FindControl("hdnEdnType"), HtmlInputHidden).Value
                    objSummaryOrder.TranStype = CStr(ViewState("TranStype"))


                    ' Every row's order is compared numerically with every other row's. Two blank
                    ' boxes, or "2" and "2.0", count as equal. The first clash stops the save, so
                    ' no rows are written.
                    For j As Integer = 0 To rptOrder.Items.Count - 1
                        If (i <> j) And (Val(CType(rptOrder.Items.Item(j).FindControl("txtorder"), HtmlInputText).Value) = Val(CType(.Items.Item(i).FindControl("txtorder"), HtmlInputText).Value)) Then
                            RunScript("ShowError('Warning','Sort order duplicate');")
                            CType(.Items.Item(j).FindControl("txtorder"), HtmlInputText).Focus()
                            Return
                        End If
                    Next

                    lstSummaryOrderDisplaydto.Add(objSummaryOrder)
                Next

            End With


            ' The whole list goes to the business layer in one call, and its Boolean result
            ' chooses the message.
            If (objSetBll.SaveSummaryOrder(lstSummaryOrderDisplaydto) = True) Then
                RunScript("ShowSuccess();")

            Else
                RunScript("ShowError('Error','Settings cannot be saved.');")

            End If


        Catch ex As Exception
            ' Any exception during reading or saving shows the same failure message as a false
            ' return, and is then logged.
            RunScript("ShowError('Error','Settings cannot be saved.');")
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            ' Optionally defers the script until jQuery reports the document ready. Every caller
            ' in this class uses the default, so no wrapping is applied.
            Script = "$(document).ready(function() {   " + Script + "});"
        End If
        ' RegisterClientScriptBlock skips a block whose type and key are already registered. A
        ' timestamp plus a random number gives each call its own key, so several messages in one
        ' request all run.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500)), Script, True)
    End Sub


    Protected Sub btSave_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btSave.ServerClick
        Save()

    End Sub

End Class
