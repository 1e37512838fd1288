' Turns arrays of PropertyPirate field lists into contactDetails records. bindDataRows passes each
' list to bindOneRecord, which hands each field's name and data to the inherited PropertyValueSET
' and keeps error text in the record's PropertyPirateLogs.
Imports PropertyPirate

Public Class contactDetails
    Inherits PropertyPirate.PropertyPirate

    ''' <summary>
    ''' Starts as Nothing; VB's &amp; treats Nothing as an empty string, so the first " =:" append
    ''' still yields text.
    ''' </summary>
    Public Property PropertyPirateLogs As String

    ''' <summary>
    ''' Builds one contact from a field list, skips DBNull fields and logs errored ones. Failures are
    ''' appended to PropertyPirateLogs instead of thrown, so a partly filled record is still
    ''' returned.
    ''' </summary>
    Private Shared Function bindOneRecord(ByRef plist As PropertyPirate.PropertyInfoList) As contactDetails
        Dim newRecord As New contactDetails
        Dim fcount As Integer = 0
        Try
            For Each rec In plist
                ' A DBNull field is never passed on, so its property keeps its type's default.
                If Not rec.pDataType = "DBNull" Then
                    ' A failed set is logged only when the field also reports hasErrors; otherwise
                    ' it is skipped silently.
                    If newRecord.PropertyValueSET(rec.name, rec.propData) Then
                        fcount = fcount + 1
                    ElseIf rec.hasErrors Then
                        newRecord.PropertyPirateLogs &= " =:" & rec.ErrorType.Message
                    End If
                End If
            Next
        Catch ex As Exception
            If Not newRecord Is Nothing Then
                newRecord.PropertyPirateLogs &= " =:" & ex.Message
            End If

        End Try
        Return newRecord

    End Function
    ''' <summary>
    ''' Output order matches the input array. If an exception escapes, the records bound so far are
    ''' returned; a Nothing array throws on Length and yields an empty list.
    ''' </summary>
    Public Shared Function bindDataRows(ByRef plist() As PropertyPirate.PropertyInfoList) As List(Of contactDetails)
        Dim mylist As New List(Of contactDetails)
        Try
            For i = 0 To plist.Length - 1
                mylist.Add(bindOneRecord(plist(i)))
            Next
        Catch ex As Exception

        End Try

        Return mylist
    End Function

    'Properties Defined for DataBinding Class
    Public Property Company As String
    Public Property ContactType As String
    Public Property Job_Title As String
    Public Property Dear As String
    Public Property FirstName As String
    Public Property LastName As String
    Public Property Address As String
    Public Property City As String
    Public Property StateOrProvince As String
    Public Property PostalCode As String
    ''' <summary>
    ''' For skipped DBNull fields, Integer, Boolean and Date properties read as 0, False and Date's
    ''' default, while String properties stay Nothing.
    ''' </summary>
    Public Property ContactID As Integer
    Public Property CompanyID As Integer
    Public Property ContactTypeID As Integer
    Public Property WorkPhone As String
    Public Property WorkExtension As String
    Public Property HomePhone As String
    Public Property MobilePhone As String
    Public Property FaxNumber As String
    Public Property EmailName As String
    Public Property KeyMeasuresReport As Boolean
    Public Property MonthlyCall As Boolean
    Public Property Active As Boolean
    Public Property Birthdate As Date
    Public Property ReferredBy As String
    Public Property Notes As String
    Public Property MaritalStatus As String
    Public Property SpouseName As String
    Public Property SpousesInterests As String
    Public Property ChildrenNames As String
    Public Property Hometown As String
    Public Property ContactsInterests As String
    Public Property Ranking As String
    Public Property License As String

End Class
