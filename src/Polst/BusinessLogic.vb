Imports System.Configuration
Imports System.IO
Imports System.Net.Configuration
Imports System.Net.Mail
Imports System.Reflection
Imports System.Web
Imports System.Web.Configuration
Imports Npgsql
Imports Polst.Model

Namespace Polst.BusinessLogic

    ''' <summary>Reads and writes PolstDB, whose columns carry the names of the model's properties.</summary>
    Friend Module Db

        ''' <summary>
        ''' Each call opens a new connection from the PolstDB connection string, and every caller
        ''' disposes it through Using, so none stays open past one command. A missing PolstDB entry
        ''' makes the ConnectionStrings lookup return Nothing and this line throw.
        ''' </summary>
        Private Function Open() As NpgsqlConnection
            Dim connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PolstDB").ConnectionString)
            connection.Open()
            Return connection
        End Function

        ''' <summary>The rows that sql selects; where id is given, it is the value of the parameter @Id.</summary>
        Friend Function Load(Of T As New)(sql As String, Optional id As Integer? = Nothing) As List(Of T)
            ' An empty result gives an empty list, never Nothing.
            Dim list As New List(Of T)
            Using connection = Open(), command As New NpgsqlCommand(sql, connection)
                ' Binds @Id only when an id is passed, so sql that uses @Id must be called with
                ' one.
                If id.HasValue Then command.Parameters.AddWithValue("Id", id.Value)
                Using reader = command.ExecuteReader()
                    ' Each selected column is paired with the property of T of the same name,
                    ' matched ignoring case. A lower-case column name such as countyid, which
                    ' PostgreSQL gives for unquoted identifiers, still finds CountyId. Every
                    ' column that can hold a non-NULL value needs such a property. Its value must
                    ' already have the property's type, since SetValue converts nothing.
                    Dim properties = Enumerable.Range(0, reader.FieldCount).Select(Function(i) GetType(T).GetProperty(reader.GetName(i), BindingFlags.IgnoreCase Or BindingFlags.Public Or BindingFlags.Instance)).ToArray()
                    While reader.Read()
                        Dim item As New T
                        For i = 0 To reader.FieldCount - 1
                            ' A NULL column is skipped, so the property keeps what New T gave it:
                            ' Nothing for Integer? and Date?, 0 for Integer, False for Boolean.
                            If Not reader.IsDBNull(i) Then properties(i).SetValue(item, reader.GetValue(i))
                        Next
                        list.Add(item)
                    End While
                End Using
            End Using
            Return list
        End Function

        ''' <summary>Inserts the item into table when it has no Id yet, else updates the row with its Id.</summary>
        Friend Sub Upsert(table As String, item As Object)
            ' Every public property of the item becomes a parameter named after it, so the
            ' property names must match the table's columns. The row is chosen by Id, read
            ' late-bound, so the item needs an Id property convertible to Integer.
            Dim properties = item.GetType().GetProperties()
            Dim names = properties.Where(Function(p) p.Name <> "Id").Select(Function(p) p.Name).ToList()
            Dim sql As String
            ' Id 0 marks an unsaved record. A PCP with Id 0 gives INSERT INTO PCP (Name, Active)
            ' VALUES (@Name, @Active), which leaves the Id to the database. With Id 5 it gives
            ' UPDATE PCP SET Name = @Name, Active = @Active WHERE Id = @Id. The new Id is not read
            ' back, so the item still holds 0 after an insert.
            If CInt(item.Id) = 0 Then
                sql = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", table, String.Join(", ", names), String.Join(", ", names.Select(Function(n) "@" & n)))
            Else
                sql = String.Format("UPDATE {0} SET {1} WHERE Id = @Id", table, String.Join(", ", names.Select(Function(n) n & " = @" & n)))
            End If
            Using connection = Open(), command As New NpgsqlCommand(sql, connection)
                For Each p In properties
                    ' Nothing becomes DBNull, so unset nullable properties are written as NULL.
                    ' The Id parameter is added for inserts too, though their text does not use
                    ' it.
                    command.Parameters.AddWithValue(p.Name, If(p.GetValue(item), DBNull.Value))
                Next
                command.ExecuteNonQuery()
            End Using
        End Sub

    End Module

    ''' <summary>Lists and saves the records of the table named after T, in the order they were added.</summary>
    Public Class ListProvider(Of T As New)
        Public Function GetAll() As List(Of T)
            ' The table name is T's class name, so each model class needs a table of the same
            ' name.
            Return Db.Load(Of T)("SELECT * FROM " & GetType(T).Name & " ORDER BY Id")
        End Function

        Public Sub Upsert(item As T)
            Db.Upsert(GetType(T).Name, item)
        End Sub

        Protected Function GetById(id As Integer) As T
            ' Gives Nothing when no row has the id; more than one row with it makes
            ' SingleOrDefault throw.
            Return Db.Load(Of T)("SELECT * FROM " & GetType(T).Name & " WHERE Id = @Id", id).SingleOrDefault()
        End Function
    End Class

    Public Class HospitalProvider
        Inherits ListProvider(Of Hospital)

        Public Function GetHospitals() As List(Of Hospital)
            Return GetAll()
        End Function

        Public Function GetHospital(id As Integer) As Hospital
            Return GetById(id)
        End Function

        Public Sub UpsertHospital(item As Hospital)
            Upsert(item)
        End Sub
    End Class

    Public Class MedicUnitProvider
        Inherits ListProvider(Of MedicUnit)

        Public Function GetMedicUnits() As List(Of MedicUnit)
            Return GetAll()
        End Function

        Public Function GetMedicUnit(id As Integer) As MedicUnit
            Return GetById(id)
        End Function

        Public Sub UpsertMedicUnit(item As MedicUnit)
            Upsert(item)
        End Sub
    End Class

    Public Class ProposedSenderProvider
        Inherits ListProvider(Of ProposedSender)

        Public Function GetProposedSenders() As List(Of ProposedSender)
            Return GetAll()
        End Function

        Public Sub UpsertProposedSender(item As ProposedSender)
            Upsert(item)
        End Sub
    End Class

    Public Class SigningPhysProvider
        Inherits ListProvider(Of SigningPhys)

        Public Function GetSigningPhyss() As List(Of SigningPhys)
            Return GetAll()
        End Function

        Public Sub UpsertSigningPhys(item As SigningPhys)
            Upsert(item)
        End Sub
    End Class

    ''' <summary>
    ''' Adds nothing: these lists are read with GetAll and saved with Upsert. They have no
    ''' single-record lookup, since GetById is protected.
    ''' </summary>
    Public Class PCPProvider
        Inherits ListProvider(Of PCP)
    End Class

    Public Class NotFoundReasonProvider
        Inherits ListProvider(Of NotFoundReason)
    End Class

    Public Class RequestReasonProvider
        Inherits ListProvider(Of RequestReason)
    End Class

    Public Class SignatureRelationshipProvider
        Inherits ListProvider(Of SignatureRelationship)
    End Class

    ''' <summary>
    ''' The PolstDB list cache: the lookup lists that the pages' drop-downs bind to, kept in the
    ''' ASP.NET cache until ClearPolstDBListCache.
    ''' </summary>
    Public Class CacheProvider
        ''' <summary>
        ''' Must name every table passed to Cached, or ClearPolstDBListCache leaves that list in the
        ''' cache.
        ''' </summary>
        Private Shared ReadOnly Lists As String() = {"State", "County", "Cert"}

        Public Function GetStates() As List(Of State)
            Return Cached(Of State)("State")
        End Function

        Public Function GetCounties() As List(Of County)
            Return Cached(Of County)("County")
        End Function

        Public Function GetCerts() As List(Of Cert)
            Return Cached(Of Cert)("Cert")
        End Function

        Private Shared Function Cached(Of T As New)(table As String) As List(Of T)
            ' The cache key is PolstDB. plus the table name. Every caller gets the same list
            ' instance until it is removed, so a caller that changes the list changes it for all.
            Dim list = TryCast(HttpRuntime.Cache("PolstDB." & table), List(Of T))
            If list Is Nothing Then
                ' Only Id and Name are selected, sorted by name, so T needs no other properties.
                list = Db.Load(Of T)("SELECT Id, Name FROM " & table & " ORDER BY Name")
                ' Inserted with no expiry, so the list stays until ClearPolstDBListCache runs or
                ' the ASP.NET cache evicts it. Two requests that miss at once both query, and the
                ' later Insert replaces the earlier list.
                HttpRuntime.Cache.Insert("PolstDB." & table, list)
            End If
            Return list
        End Function

        Public Sub ClearPolstDBListCache()
            For Each table In Lists
                HttpRuntime.Cache.Remove("PolstDB." & table)
            Next
        End Sub
    End Class

    ''' <summary>E-mails an error report under web.config's mail settings.</summary>
    Public Class ErrorHandler
        Public Sub SendErrorEmail(ex As Exception)
            ' Mono's SmtpClient does not read mailSettings itself, so they are applied here.
            Dim settings = CType(WebConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection)
            Dim body = ex.Message & vbCrLf & ex.StackTrace
            ' With an HTTP context the request URL goes first, then the message and stack trace.
            If HttpContext.Current IsNot Nothing Then body = HttpContext.Current.Request.Url.ToString() & vbCrLf & body
            ' The sender is the From of mailSettings/smtp and the recipient is the ErrorEmailTo
            ' app setting. If either is missing, the MailMessage constructor throws.
            Using message As New MailMessage(settings.From, ConfigurationManager.AppSettings("ErrorEmailTo"), "POLST lists error", body),
                  client As New SmtpClient With {.DeliveryMethod = settings.DeliveryMethod}
                ' Network delivery copies only host and port from the section. Any other method
                ' writes the message into the pickup directory, taken relative to the application
                ' root unless the configured path is already absolute.
                If settings.DeliveryMethod = SmtpDeliveryMethod.Network Then
                    client.Host = settings.Network.Host
                    client.Port = settings.Network.Port
                Else
                    client.PickupDirectoryLocation = Path.Combine(HttpRuntime.AppDomainAppPath, settings.SpecifiedPickupDirectory.PickupDirectoryLocation)
                End If
                client.Send(message)
            End Using
        End Sub
    End Class

End Namespace
