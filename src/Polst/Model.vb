Namespace Polst.Model

    ''' <summary>
    ''' Property names are the Hospital table's column names. Db.Load fills them by column name,
    ''' ignoring case, and Db.Upsert writes every property into the column of its name. Id 0 marks a
    ''' record not yet saved.
    ''' </summary>
    Public Class Hospital
        Public Property Id As Integer
        Public Property Name As String
        Public Property Address As String
        Public Property City As String
        ''' <summary>
        ''' Holds a State's two-letter Id, hence String.
        ''' </summary>
        Public Property StateId As String
        ''' <summary>
        ''' Nullable, so an unset county is stored as NULL and a NULL column loads as Nothing.
        ''' </summary>
        Public Property CountyId As Integer?
        Public Property Zip As String
        Public Property Phone As String
        Public Property Fax As String
        ''' <summary>
        ''' A NULL column loads as False.
        ''' </summary>
        Public Property Active As Boolean
    End Class

    Public Class MedicUnit
        Public Property Id As Integer
        Public Property Name As String
        Public Property Address As String
        Public Property City As String
        Public Property StateId As String
        Public Property CountyId As Integer?
        Public Property Zip As String
        Public Property Phone As String
        Public Property Active As Boolean
    End Class

    Public Class ProposedSender
        Public Property Id As Integer
        Public Property Name As String
        Public Property Address1 As String
        Public Property Address2 As String
        Public Property Phone As String
        Public Property Ext As String
        Public Property Fax As String
        Public Property City As String
        ''' <summary>
        ''' Spelled StateID here; loading still finds the column because names are matched ignoring
        ''' case.
        ''' </summary>
        Public Property StateID As String
        Public Property Zip As String
        Public Property Active As Boolean
    End Class

    ''' <summary>A verified signer.</summary>
    Public Class SigningPhys
        Public Property Id As Integer
        Public Property Name As String
        ''' <summary>
        ''' Not nullable: a NULL column loads as 0, and an unset value is written as 0.
        ''' </summary>
        Public Property CertID As Integer
        Public Property Verified As Boolean
        Public Property Active As Boolean
        Public Property Licenses As String
        ''' <summary>
        ''' Nothing is stored as NULL, and a NULL column loads as Nothing.
        ''' </summary>
        Public Property LicenseExpireDate As Date?
    End Class

    ''' <summary>A primary care provider.</summary>
    Public Class PCP
        Public Property Id As Integer
        Public Property Name As String
        Public Property Active As Boolean
    End Class

    Public Class NotFoundReason
        Public Property Id As Integer
        Public Property Name As String
        Public Property Active As Boolean
    End Class

    Public Class RequestReason
        Public Property Id As Integer
        Public Property Name As String
        Public Property Active As Boolean
    End Class

    Public Class SignatureRelationship
        Public Property Id As Integer
        Public Property Name As String
        Public Property Active As Boolean
    End Class

    ''' <summary>A state, keyed by its two-letter code.</summary>
    Public Class State
        ''' <summary>
        ''' A two-letter code, so it is a String, unlike the Integer Ids of the other models.
        ''' </summary>
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class County
        Public Property Id As Integer
        Public Property Name As String
    End Class

    ''' <summary>A certificate type of a signer.</summary>
    Public Class Cert
        Public Property Id As Integer
        Public Property Name As String
    End Class

End Namespace
