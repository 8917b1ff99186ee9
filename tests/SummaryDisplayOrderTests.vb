' Uses the page over HTTP as a browser does, against the site that run.sh started.
Public Class SummaryDisplayOrderTests

    Private Const Page As String = "http://localhost:8081/src/SummaryDisplayOrder.aspx"
    ''' <summary>
    ''' The cookie container keeps the session cookie that signing in sets. xUnit builds a new
    ''' instance for each test, so each test signs in with its own cookies and starts from a page
    ''' with no rows listed.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Private html As String
    ' The form's fields as a browser posts them: no buttons, and a checkbox only while it is checked.
    Private fields As Dictionary(Of String, String)

    ' Opening the page sends the browser to the sign-in stand-in, which returns to the page.
    Public Sub New()
        ' HttpClientHandler follows redirects by default, so the request URI of the final response
        ' is the sign-in page the GET was sent to.
        Dim signIn As Uri = client.GetAsync(Page).Result.RequestMessage.RequestUri
        Load(client.PostAsync(signIn, New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"user", "tester"}})).Result)
    End Sub

    Private Sub Load(ByVal response As HttpResponseMessage)
        html = response.Content.ReadAsStringAsync().Result
        fields = New Dictionary(Of String, String)
        ' Load rebuilds fields from each new response, so edits made before a post are replaced by
        ' whatever the page renders back.
        For Each tag As Match In Regex.Matches(html, "<input[^>]*>")
            Dim type As String = Attribute(tag.Value, "type")
            If type = "checkbox" Then
                ' An unchecked box gets no entry, as a browser omits it, and Column then reports
                ' it as "off".
                If tag.Value.Contains("checked") Then fields(Attribute(tag.Value, "name")) = "on"
            ElseIf type <> "button" Then
                fields(Attribute(tag.Value, "name")) = Attribute(tag.Value, "value")
            End If
        Next
    End Sub

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' When the attribute is absent, Groups(1) of the failed match is empty, so the field's
        ' value is an empty string.
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\b" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    Private Sub Post(ByVal target As String, ByVal department As String)
        ' ASP.NET raises the postback event of the control named in __EVENTTARGET. Load drops
        ' button inputs, so this is how btnShow and btSave are clicked.
        fields("__EVENTTARGET") = target
        fields("cmbType") = "Visit Summary"
        fields("cmbDepartment") = department
        Load(client.PostAsync(Page, New FormUrlEncodedContent(fields)).Result)
    End Sub

    ' The field name prefix of each listed row, in the order shown.
    Private Function Rows() As List(Of String)
        Dim prefixes As New List(Of String)
        ' Each match yields a prefix such as "rptOrder$ctl00$", which Column joins to a control
        ' name.
        For Each m As Match In Regex.Matches(html, "name=""(rptOrder\$ctl\d+\$)txtorder""")
            prefixes.Add(m.Groups(1).Value)
        Next
        Return prefixes
    End Function

    Private Function Column(ByVal field As String) As String()
        ' Checked boxes give "on" and missing keys "off"; text and hidden fields give their posted
        ' value.
        Return Rows().ConvertAll(Function(row) If(fields.ContainsKey(row & field), fields(row & field), "off")).ToArray()
    End Function

    <Fact>
    Public Sub OpensWithTheSummaryTypesAndTheActiveDepartments()
        Assert.Contains("<option value=""Visit Summary"">Visit Summary</option>", html)
        Assert.Contains("<option value=""CARD"">Cardiology</option>", html)
        Assert.Contains("<option value=""ORTH"">Orthopaedics</option>", html)
        Assert.DoesNotContain("Old Ward", html)
        Assert.Empty(Rows())
    End Sub

    <Fact>
    Public Sub ShowListsTheDepartmentsItemsInSortOrder()
        Post("btnShow", "ORTH")
        Assert.Equal({"Vital Signs", "Diagnosis", "Prescription"}, Column("hdnTransactionName"))
        Assert.Equal({"1", "2", "3"}, Column("txtorder"))
        ' Serial number 0 on every row means the department has no saved settings, so these rows
        ' carry defaults.
        Assert.Equal({"0", "0", "0"}, Column("hdnSlno"))
    End Sub

    <Fact>
    Public Sub SaveStoresTheEditsForTheDepartmentAlone()
        Post("btnShow", "CARD")
        Dim listed As List(Of String) = Rows()
        fields(listed(0) & "txtorder") = "3"
        fields(listed(0) & "txtWeightage") = "7"
        fields.Remove(listed(0) & "chkPrintStatus")
        fields(listed(2) & "txtorder") = "1"
        fields.Remove(listed(2) & "chkDispStatus")
        ' The rows are saved under the department that listed them, whatever the dropdown says now.
        Post("btSave", "ORTH")
        Assert.Contains("ShowSuccess();", html)
        ' Saving again before Show updates the rows just stored.
        fields(listed(1) & "txtWeightage") = "2"
        Post("btSave", "CARD")
        Assert.Contains("ShowSuccess();", html)

        Post("btnShow", "CARD")
        ' The rows are listed by their new orders 1, 2 and 3. The old third row now comes first
        ' and the old first row last, so the edited flags and weightages appear in reverse.
        Assert.Equal({"Prescription", "Diagnosis", "Vital Signs"}, Column("hdnTransactionName"))
        Assert.Equal({"off", "on", "on"}, Column("chkDispStatus"))
        Assert.Equal({"on", "on", "off"}, Column("chkPrintStatus"))
        Assert.Equal({"", "2", "7"}, Column("txtWeightage"))
        Dim serials As String() = Column("hdnSlno")
        ' After the two saves, every row has a serial number.
        Assert.DoesNotContain("0", serials)

        ' A saved row is updated under its serial number.
        fields(Rows()(0) & "txtWeightage") = "5"
        Post("btSave", "CARD")
        Post("btnShow", "CARD")
        ' The serial numbers are unchanged, which shows the third save updated the stored rows
        ' instead of inserting new ones.
        Assert.Equal(serials, Column("hdnSlno"))
        Assert.Equal({"5", "2", "7"}, Column("txtWeightage"))

        Post("btnShow", "ORTH")
        ' ORTH still shows defaults, so the CARD saves touched no other department.
        Assert.Equal({"0", "0", "0"}, Column("hdnSlno"))
        Assert.Equal({"", "", ""}, Column("txtWeightage"))
    End Sub

    <Fact>
    Public Sub SaveRefusesAnEmptyListAndRepeatedSortOrders()
        ' Nothing is listed yet, so the save receives an empty list.
        Post("btSave", "CARD")
        Assert.Contains("ShowError('Warning','No data to save');", html)

        Post("btnShow", "CARD")
        Dim orders As String() = Column("txtorder")
        fields(Rows()(1) & "txtorder") = orders(0)
        fields(Rows()(2) & "txtWeightage") = "9"
        Post("btSave", "CARD")
        Assert.Contains("ShowError('Warning','Sort order duplicate');", html)

        Post("btnShow", "CARD")
        Assert.Equal(orders, Column("txtorder"))
        Assert.DoesNotContain("9", Column("txtWeightage"))
    End Sub

End Class
