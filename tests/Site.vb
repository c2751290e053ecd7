Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>Drives the running site as a browser does, and reads PolstDB.</summary>
Public Module Site
    ''' <summary>
    ''' Page paths passed to Get and Post are relative and resolve against this base address, taken
    ''' from SITE_URL or else the local default.
    ''' </summary>
    Private ReadOnly Client As New HttpClient With {.BaseAddress = New Uri(If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/"))}

    ''' <summary>
    ''' Appends the first 8 hex digits of a new GUID, so each call almost surely gives a different
    ''' name.
    ''' </summary>
    Public Function Unique(name As String) As String
        Return name & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    Public Function [Get](page As String) As String
        ' Blocks until the body arrives; a non-success status makes this throw.
        Return Client.GetStringAsync(page).Result
    End Function

    ''' <summary>Posts the form of doc back: its fields as they are, changed by values (an ID, or a field's full name; Nothing leaves a field out), with the event target and argument.</summary>
    Public Function Post(page As String, doc As String, target As String, argument As String, ParamArray values As String()) As String
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(doc, "<input([^>]*)>")
            Dim name = Attribute(input.Value, "name"), type = If(Attribute(input.Value, "type"), "text")
            ' Like a browser, this skips unnamed fields, submit buttons and unchecked checkboxes;
            ' a missing type counts as text.
            If name Is Nothing OrElse type = "submit" OrElse (type = "checkbox" AndAlso Not input.Value.Contains("checked")) Then Continue For
            form(name) = If(type = "checkbox", "on", If(Attribute(input.Value, "value"), ""))
        Next
        ' Only matches selects whose name is the first attribute; the selected option, or else the
        ' first option, gives the value.
        For Each list As Match In Regex.Matches(doc, "<select name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim selected = Regex.Match(list.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not selected.Success Then selected = Regex.Match(list.Groups(2).Value, "<option value=""([^""]*)""")
            form(list.Groups(1).Value) = Net.WebUtility.HtmlDecode(selected.Groups(1).Value)
        Next
        ' These overwrite whatever the page's hidden event fields held.
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        For i = 0 To values.Length - 1 Step 2
            ' The key is matched as the part after a "$" in the first such name in the page, so
            ' "txtName" finds "ctl00$Main$txtName".
            Dim name = Regex.Match(doc, "name=""([^""]*\$" & values(i) & ")""").Groups(1).Value
            If name = "" Then name = values(i)
            If values(i + 1) Is Nothing Then form.Remove(name) Else form(name) = values(i + 1)
        Next
        ' The body is returned whatever the status.
        Using response = Client.PostAsync(page, New FormUrlEncodedContent(form)).Result
            Return response.Content.ReadAsStringAsync().Result
        End Using
    End Function

    Private Function Attribute(tag As String, name As String) As String
        ' The attribute must follow a space and be double-quoted; a missing one gives Nothing.
        Dim value = Regex.Match(tag, " " & name & "=""([^""]*)""")
        Return If(value.Success, Net.WebUtility.HtmlDecode(value.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The index of the shown row whose first cell is name, for its Edit link.</summary>
    Public Function RowIndex(doc As String, name As String) As String
        ' The name is encoded as the page renders it, and the first Edit index after that cell
        ' wins; no match gives "".
        Return Regex.Match(doc, "<td>" & Regex.Escape(Net.WebUtility.HtmlEncode(name)) & "</td>.*?'Edit\$(\d+)'", RegexOptions.Singleline).Groups(1).Value
    End Function

    Public Function Query(sql As String, ParamArray values As Object()) As String
        Using connection As New NpgsqlConnection(If(Environment.GetEnvironmentVariable("POLST_DB"), "Host=127.0.0.1;Database=polstdb;Username=polst;Password=polst"))
            connection.Open()
            Using command As New NpgsqlCommand(sql, connection)
                For Each value In values
                    ' Unnamed parameters bind by position, as $1, $2 in order.
                    command.Parameters.Add(New NpgsqlParameter With {.Value = value})
                Next
                ' Returns the first column of the first row; no row or a null gives "".
                Return Convert.ToString(command.ExecuteScalar())
            End Using
        End Using
    End Function
End Module
