Imports System.Data.SqlClient
Imports PropertyPirate
Imports TestThePirate
Imports Xunit

''' <summary>
''' Runs against the SQL Server stand-in and the sample database, started as the README says.
''' </summary>
Public Class DataSourceTests
    Const Sample As String = "Server=127.0.0.1,1433;Database=PirateSample;User ID=pirate;Password=pirate"

    Private Shared Function ContactIds(ByVal rows() As PropertyInfoList) As IEnumerable(Of Object)
        ' Each row's first field is ContactID, so this yields the ids in row order for comparison.
        Return rows.Select(Function(row) row(0).propData)
    End Function

    <Fact>
    Public Sub GetheaderDefinitionsGivesNamesAndTypesWithoutData()
        Dim header = Assert.Single(dataSource.GetheaderDefinitions("GetContacts", Sample))
        Assert.Equal({"ContactID", "FirstName", "LastName", "City", "CompanyID", "Active", "Birthdate", "Notes", "Balance"}, header.Select(Function(field) field.name))
        Assert.Equal({GetType(Integer), GetType(String), GetType(String), GetType(String), GetType(Integer), GetType(Boolean), GetType(Date), GetType(String), GetType(Double)}, header.Select(Function(field) field.TypeCode))
        ' A header has no row behind it, so every field's value is Nothing.
        Assert.All(header, Sub(field) Assert.Null(field.propData))
    End Sub

    <Fact>
    Public Sub ReadsOneRowTheTopRowsAndAllRows()
        Assert.Equal({1}, ContactIds(dataSource.GetSingleRow("GetContacts", Sample)))
        Assert.Equal({1, 2}, ContactIds(dataSource.GetTopXRows(2, "GetContacts", Sample)))
        Dim all = dataSource.GetAllRows("GetContacts", Sample)
        Assert.Equal({1, 2, 3, 4, 5}, ContactIds(all))
        ' Skip(1) drops ContactID; the remaining eight values are compared with the first sample
        ' row, including the Boolean, the date and the double.
        Assert.Equal({"Anne", "Bonny", "Kinsale", 10, True, #1987-03-08#, "Sailed with Calico Jack", 1250.5}, all(0).Skip(1).Select(Function(field) field.propData))
        ' Skip(2).Take(5) picks LastName through Birthdate of the fourth row; a database NULL
        ' shows as "DBNull" in pDataType, because TypeName names the DBNull value.
        Assert.Equal({"String", "DBNull", "Integer", "DBNull", "DBNull"}, all(3).Skip(2).Take(5).Select(Function(field) field.pDataType))
    End Sub

    <Fact>
    Public Sub PassesVarCharIntAndDateTimeParameters()
        Dim inLondon = New List(Of SqlParameter) From {dataSource.SqlParameters.Parameter_Varchar("@pCity", "London")}
        Assert.Equal({2, 5}, ContactIds(dataSource.GetAllRows("GetContactsByCity", Sample, inLondon)))
        Dim third = New List(Of SqlParameter) From {dataSource.SqlParameters.Parameter_Integer("@pContactID", 3)}
        Assert.Equal("Teach", Assert.Single(dataSource.GetAllRows("GetContact", Sample, third))(2).propData)
        Dim older = New List(Of SqlParameter) From {dataSource.SqlParameters.Parameter_DateTime("@pBornBefore", #1985-06-01#)}
        Assert.Equal({2, 3, 5}, ContactIds(dataSource.GetAllRows("GetContactsBornBefore", Sample, older)))
    End Sub

    <Fact>
    Public Sub AFailureGivesOneListThatNamesTheException()
        Dim failures = dataSource.GetAllRows("NoSuchProcedure", Sample)
        ' On failure the outer array and the inner list each hold one item, whose type is the
        ' exception's type and whose name carries the message.
        Dim failure = Assert.Single(Assert.Single(failures))
        Assert.Equal(GetType(SqlException), failure.TypeCode)
        Assert.Contains("NoSuchProcedure", failure.name)
        ' bindDataRows still makes one record from the failure row, leaving its fields unset and
        ' writing the failure into PropertyPirateLogs.
        Dim record = Assert.Single(contactDetails.bindDataRows(failures))
        Assert.Null(record.LastName)
        Assert.Equal(" =:" & failure.name, record.PropertyPirateLogs)
    End Sub

    <Fact>
    Public Sub BindDataRowsFillsRecordsAndSkipsNullFields()
        Dim contacts = contactDetails.bindDataRows(dataSource.GetAllRows("GetContacts", Sample))
        Assert.Equal({"Bonny", "Read", "Teach", "OMalley", "Morgan"}, contacts.Select(Function(contact) contact.LastName))
        Assert.True(contacts(0).Active)
        Assert.Equal(#1987-03-08#, contacts(0).Birthdate)
        Dim grace = contacts(3)
        Assert.Equal(20, grace.CompanyID)
        ' Fields that are DBNull are skipped, so these properties keep their defaults: Nothing,
        ' False and Date.MinValue.
        Assert.Null(grace.City)
        Assert.False(grace.Active)
        Assert.Equal(Date.MinValue, grace.Birthdate)
        Assert.All(contacts, Sub(contact) Assert.Null(contact.PropertyPirateLogs))
        ' A Nothing row array gives an empty result rather than an exception.
        Assert.Empty(contactDetails.bindDataRows(Nothing))
    End Sub
End Class
