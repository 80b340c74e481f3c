' Manages reason texts sorted into reason groups. The page lists them as one HTML table per group,
' adds new entries, edits an entry when the query string has action=1, and soft-deletes one when
' it has action=2. Page_Load opens the shared connection on every request, and ASP.NET runs it
' before the button click handlers, which rely on that connection. Page_Unload closes it.
' GetReasonData and GetReasonGroup feed both the edit form and the rendered list.
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports System.Text

Public Class ReasonText
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' This instance is replaced by EstablishConnection in Page_Load, so every handler and query
    ''' helper uses the connection opened for the current request.
    ''' </summary>
    Dim objCnn As New MySqlConnection
    Dim objDB As New CDBUtil

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' This runs on every request, postbacks included, because btnSave, btnUpdate and the
        ' helpers all query through objCnn.
        objCnn = objDB.EstablishConnection()
        ' The error text is cleared on each request, so a validation message shows only for the
        ' postback that raised it.
        errMsg.Text = ""

        ' Query-string actions and the initial binding run only on the first GET. Postbacks leave
        ' the rendering to the click handlers.
        If Not Page.IsPostBack Then

            ' An id of 0 or less drops the id filter, so the first listed reason loads; an unknown
            ' or deleted id yields no row and goes back to the list.
            If Request.QueryString("action") = 1 Then
                ' Edit mode shows Update and Cancel and hides Save, so the same form either
                ' inserts a row or updates one.
                btnUpdate.Visible = True
                btnCancel.Visible = True
                btnSave.Visible = False

                Dim dt As DataTable = GetReasonData(CInt(Request.QueryString("id")))
                ' Response.Redirect ends the response, so the row accesses below never run on an
                ' empty result.
                If dt.Rows.Count = 0 Then Response.Redirect("ReasonText.aspx")
                If Not IsDBNull(dt.Rows(0).Item("ReasonText")) Then
                    txtReasonText.Text = dt.Rows(0).Item("ReasonText")
                End If

                txtOrdering.Text = dt.Rows(0).Item("Ordering")
                ' The value is set before ShowGroup binds the items further down. DropDownList
                ' holds it pending and applies it when DataBind runs.
                ddlReasonGroup.SelectedValue = dt.Rows(0).Item("ReasonGroupID")

            End If

            If Request.QueryString("action") = 2 Then
                Dim deleteId As Integer = 0
                Integer.TryParse(Request.QueryString("id"), deleteId)
                ' This is a soft delete: the row stays in the table, and GetReasonData hides it
                ' through Deleted=0. A non-numeric id leaves deleteId at 0.
                objDB.sqlExecute("Update reasontext Set Deleted=1 Where ReasonId=" & deleteId, objCnn)
                ' Redirecting drops action=2 from the URL, so a browser refresh does not repeat
                ' the update.
                Response.Redirect("ReasonText.aspx")
            End If

            ShowGroup()
            ShowData()
        End If
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim sSQL As String
        Dim dtMaxId As DataTable
        Dim maxId As Integer = 0
        sSQL = ""
        Dim ordering As Integer = 1
        If txtReasonText.Text = "" Then
            errMsg.Text = "Invalid reason text."
            Exit Sub
        End If
        ' The next id is the highest existing ReasonId plus one, or 1 when the table is empty. For
        ' example, a maximum of 7 gives 8. Soft-deleted rows still count, so their ids are not
        ' handed out again.
        dtMaxId = objDB.List("select case when max(ReasonId) is null then 1 else  max(ReasonId)+1 end as maxid from reasontext", objCnn)
        maxId = dtMaxId.Rows(0).Item("maxid")

        ' IsNumeric accepts decimals, and CInt rounds them to even: "2.5" becomes 2 and "3.5"
        ' becomes 4. Non-numeric text such as "abc" falls back to 1.
        If IsNumeric(txtOrdering.Text) Then
            ordering = CInt(txtOrdering.Text)
        Else
            ordering = 1
        End If

        Dim groupId As Integer = 0
        ' GroupId stays 0 when the dropdown has no selection, which happens when ShowGroup found
        ' no groups to bind.
        Integer.TryParse(ddlReasonGroup.SelectedValue, groupId)

        ' Single quotes are stripped before escaping, so "Don't" is stored as "Dont".
        sSQL = "Insert Into reasontext(ReasonId,ReasonGroupID,ReasonText,Ordering)Values(" & _
        maxId & "," & groupId & ",'" & MySqlHelper.EscapeString(txtReasonText.Text.Replace("'", "")) & "'," & ordering & ");"

        
        objDB.sqlExecute(sSQL, objCnn)
        ' The list is rebuilt so the new row shows at once. The form fields keep what was typed.
        ShowData()
    End Sub

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Redirecting without the query string leaves edit mode and returns the page to plain list
        ' mode.
        Response.Redirect("ReasonText.aspx")
    End Sub

    Protected Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim sSQL As String = ""
        Dim ordering As Integer = 1

        If txtReasonText.Text = "" Then
            errMsg.Text = "Invalid reason text."
            Exit Sub
        End If

        If IsNumeric(txtOrdering.Text) Then
            ordering = CInt(txtOrdering.Text)
        Else
            ordering = 1
        End If

        Dim groupId As Integer = 0
        Integer.TryParse(ddlReasonGroup.SelectedValue, groupId)
        Dim reasonId As Integer = 0
        ' The id comes from the query string, which the postback keeps because the form posts back
        ' to the same URL.
        Integer.TryParse(Request.QueryString("id"), reasonId)

        sSQL = "Update reasontext Set ReasonGroupId=" & groupId & ", ReasonText='" & _
        MySqlHelper.EscapeString(txtReasonText.Text.Replace("'", "")) & "',Ordering=" & ordering & " Where ReasonId=" & reasonId
        objDB.sqlExecute(sSQL, objCnn)
        Response.Redirect("ReasonText.aspx")

    End Sub

    Public Function GetReasonData(ByVal reasonId As Integer) As DataTable

        ' The inner join leaves out any reason whose ReasonGroupID has no matching group. Rows
        ' come sorted by group and then by Ordering, and ShowData depends on that order within
        ' each group.
        Dim strSQL As String = "Select g.ReasonGroupID,g.ReasonGroupName,st.* From reasontextgroup g, reasontext st Where g.ReasonGroupID=st.ReasonGroupID And Deleted=0 "
        If reasonId > 0 Then
            strSQL = strSQL & " And st.ReasonId=" & reasonId
        End If
        strSQL = strSQL & " Order by g.ReasonGroupID,st.Ordering"
        Return objDB.List(strSQL, objCnn)
    End Function

    Public Function GetReasonGroup() As DataTable
        Return objDB.List("select * from reasontextgroup", objCnn)

    End Function
    ''' <summary>
    ''' When no groups exist, the dropdown is left unbound and empty.
    ''' </summary>
    Public Sub ShowGroup()
        Dim dt As DataTable = GetReasonGroup()
        If dt.Rows.Count > 0 Then
            ddlReasonGroup.DataTextField = "ReasonGroupName"
            ddlReasonGroup.DataValueField = "ReasonGroupID"
            ddlReasonGroup.DataSource = dt
            ddlReasonGroup.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Builds one nested table per group that has at least one reason. Groups with no reasons
    ''' produce no output.
    ''' </summary>
    Public Sub ShowData()
        Dim sb As New StringBuilder

        Dim dtGroup As DataTable
        Dim dtData As DataTable
        Dim drs As DataRow()

        Dim strFilter As String

        dtGroup = GetReasonGroup()
        dtData = GetReasonData(-1)

        If dtGroup.Rows.Count > 0 Then

            For ig As Integer = 0 To dtGroup.Rows.Count - 1
                strFilter = "ReasonGroupID=" & dtGroup.Rows(ig).Item("ReasonGroupID")

                'Call the Select method of the DataTable object to return 
                'an array of DataRow objects.
                drs = dtData.Select(strFilter)
                ' GetUpperBound(0) is -1 for an empty array, so groups with no matching rows are
                ' skipped.
                If drs.GetUpperBound(0) >= 0 Then
                    sb.Append("<table style=""width:80%;"">")
                    sb.Append("<tr>")
                    sb.Append("<th style=""text-align:left;"">&nbsp;<b>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dtGroup.Rows(ig).Item("ReasonGroupName"))) & "</b></th>")
                    sb.Append("</tr>")
                    sb.Append("<tr>")
                    sb.Append("<td>")

                    sb.Append("<table class=""blue"">")
                    sb.Append("<th style=""width:5%;"">#</th>")
                    sb.Append("<th  style=""text-align:left;"">&nbsp;Detail</th>")
                    sb.Append("<th style=""width:5%;"">Ordering</th>")
                    sb.Append("<th style=""width:5%;"">Edit</th>")
                    sb.Append("<th style=""width:5%;"">Del</th>")

                    For i As Integer = 0 To drs.Length - 1

                        sb.Append("<tr>")
                        ' The number shown is the row's position within its group, not its
                        ' ReasonId.
                        sb.Append("<td style=""text-align:center;"">" & i + 1 & ".</td>")
                        sb.Append("<td style=""text-align:left;"">&nbsp;" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(drs(i).Item("ReasonText"))) & "</td>")
                        sb.Append("<td style=""text-align:center;"">" & drs(i).Item("Ordering") & "</td>")
                        sb.Append("<td style=""text-align:center;""><a title=""Edit""  href=""../Preferences/ReasonText.aspx?action=1&id=" & drs(i).Item("ReasonID") & """><img src=""../images/BackOffice/edit.png""></a></td>")

                        ' The text is JavaScript-string encoded first and then attribute encoded,
                        ' so it stays inside the quotes of confirm('...') within the onclick
                        ' attribute.
                        sb.Append("<td style=""text-align:center;""><a title=""Delete"" onClick=""javascript:return confirm('Do you want to remove " & System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(drs(i).Item("ReasonText")))) & "?')"" href=""../Preferences/ReasonText.aspx?action=2&id=" & drs(i).Item("ReasonID") & """><img src=""../images/BackOffice/delete.png""></a></td>")
                        sb.Append("</tr>")
                    Next

                    sb.Append("</table>")
                    sb.Append("</td>")
                    sb.Append("</tr>")
                    sb.Append("</table>")
                End If
                
            Next

        End If
        ' The output is assigned even when empty, which replaces any earlier list.
        OutStringData.Text = sb.ToString
    End Sub

End Class
