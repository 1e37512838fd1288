Imports PropertyPirate
Imports TestThePirate
Imports Xunit

Public Class PropertyPirateTests
    <Fact>
    Public Sub GetsAndSetsByExactNameThenByAnyCase()
        Dim contact As New contactDetails
        Assert.True(contact.PropertyValueSET("FirstName", "Anne"))
        Assert.Equal("Anne", contact.PropertyValueGET("FirstName"))
        ' SET_EX returns an array whose first element is "success" or "error".
        Assert.True(contact.PropertyValueSET_EX("lastNAME", "Bonny")(0) = "success")
        Assert.Equal("Bonny", contact.LastName)
        ' GET_EX answers with the status, the property's actual name and its value, so the name
        ' comes back as LastName whatever case was asked for.
        Assert.Equal(New Object() {"success", "LastName", "Bonny"}, contact.PropertyValueGET_EX("LASTNAME").Take(3))
    End Sub

    <Fact>
    Public Sub GetGivesTheTextOfAPropertyThatIsNotAString()
        Dim contact As New contactDetails With {.ContactID = 41, .Active = True}
        ' GET gives text, so an Integer comes back as "41" and a Boolean as "True"; an unset
        ' String stays Nothing.
        Assert.Equal("41", contact.PropertyValueGET("ContactID"))
        Assert.Equal("True", contact.PropertyValueGET("active"))
        Assert.Null(contact.PropertyValueGET("Notes"))
    End Sub

    <Fact>
    Public Sub AnUnknownNameFails()
        Dim contact As New contactDetails
        ' An unknown name makes GET return Nothing and SET return False, and both _EX forms put
        ' "error" first.
        Assert.Null(contact.PropertyValueGET("Nickname"))
        Assert.Equal("error", contact.PropertyValueGET_EX("Nickname")(0))
        Assert.False(contact.PropertyValueSET("Nickname", "Annie"))
        Assert.Equal("error", contact.PropertyValueSET_EX("Nickname", "Annie")(0))
    End Sub

    <Fact>
    Public Sub AValueOfTheWrongTypeIsNotSet()
        Dim contact As New contactDetails With {.ContactID = 7}
        ' A value that cannot be converted is refused, and the property keeps its old value, 7.
        Assert.False(contact.PropertyValueSET("ContactID", "seven"))
        Assert.Equal("error", contact.PropertyValueSET_EX("ContactID", "seven")(0))
        Assert.Equal(7, contact.ContactID)
    End Sub

    <Fact>
    Public Sub ListsThePropertyNamesOfItselfAndOfAnotherObject()
        Dim contact As New contactDetails
        ' The count covers every listed property of contactDetails, PropertyPirateLogs among them.
        Assert.Equal(34, contact.getAllProperties().Length)
        Assert.Contains("PropertyPirateLogs", contact.getAllProperties())
        ' Given another object, the names listed are that object's, not the caller's.
        Dim others = contact.getAllProperties(New myForm)
        Assert.Contains("Opacity", others)
        Assert.DoesNotContain("FirstName", others)
        ' An object with no public properties gives one marker entry, and Nothing gives an entry
        ' beginning "ERROR|".
        Assert.Equal({"noproperties|system.Error"}, contact.getAllProperties(New Object))
        Assert.StartsWith("ERROR|", contact.getAllProperties(Of Object)(Nothing)(0))
    End Sub

    <Fact>
    Public Sub GeneratesPropertyCodeFromAnObject()
        Dim code = New PropertyPirate.PropertyPirate().GeneratePropertyCode(New contactDetails)
        ' The generated text opens with a count line and closes with a created line, both giving
        ' 34, the same count as getAllProperties.
        Assert.Contains("'' Found  34  properties.", code)
        ' Each property comes as a private backing field followed by the property, typed by its
        ' CLR name, so Integer shows as Int32.
        Assert.Contains("Private _ContactID As Int32" & vbCrLf & "Public Property ContactID As Int32", code)
        Assert.Contains(vbTab & "Set(ByVal value As DateTime)", code)
        Assert.Contains("'||-----created: 34 properties.", code)
    End Sub

    <Fact>
    Public Sub GeneratesPropertyCodeFromASortedListInKeyOrder()
        Dim pirate As New PropertyPirate.PropertyPirate
        ' Keys come out in sorted order, so Alpha precedes Zeta though Zeta was added first.
        Dim code = pirate.GeneratePropertyCode(New SortedList(Of String, Object) From {{"Zeta", 1}, {"Alpha", "a"}})
        Assert.True(code.IndexOf("Public Property Alpha As String") < code.IndexOf("Public Property Zeta As Int32"))
        ' An empty list gives an empty string, with no count or created lines.
        Assert.Equal("", pirate.GeneratePropertyCode(New SortedList(Of String, Object)))
        ' A Nothing value in a SortedList throws, unlike a PropertyInfoList item with Nothing
        ' data, which is typed by its stored Type.
        Assert.Throws(Of NullReferenceException)(Function() pirate.GeneratePropertyCode(New SortedList(Of String, Object) From {{"Empty", Nothing}}))
    End Sub

    <Fact>
    Public Sub GeneratesPropertyCodeFromAPropertyInfoList()
        ' Born is typed DateTime from the item's stored type even though its value is Nothing.
        Dim fields As New PropertyInfoList({New propertyInfoItem("Age", GetType(Integer), 41), New propertyInfoItem("Born", GetType(Date), Nothing)})
        Dim code = New PropertyPirate.PropertyPirate().GeneratePropertyCode(fields)
        Assert.Contains("Public Property Age As Int32", code)
        Assert.Contains("Public Property Born As DateTime", code)
        Assert.Contains("'||-----created: 2 properties.", code)
    End Sub
End Class
