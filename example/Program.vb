' Shows PropertyPirate: properties by name, their names, generated property code and, with a
' connection string as the argument, a stored procedure's header and rows.
' Usage: PirateExample ["connection string"]
Imports PropertyPirate

Module Program
    Public Class Ship
        Inherits PropertyPirate.PropertyPirate
        Public Property Name As String
        Public Property Guns As Integer
        Public Property Launched As Date
    End Class

    Sub Main(ByVal args() As String)
        Dim ship As New Ship
        ' Looking up by name returns a Boolean, so the printed line ends in True or False.
        Console.WriteLine("SET Name: " & ship.PropertyValueSET("Name", "Queen Anne's Revenge"))
        ' Lookup falls back to a match in any case, so "guns" still sets Guns.
        Console.WriteLine("SET guns (another case): " & ship.PropertyValueSET("guns", 40))
        Console.WriteLine("SET Launched: " & ship.PropertyValueSET("Launched", #1710-01-01#))
        ' No property is named Flag, so this prints False and nothing is set.
        Console.WriteLine("SET Flag (unknown): " & ship.PropertyValueSET("Flag", "black"))
        Console.WriteLine("GET Name: " & ship.PropertyValueGET("Name"))
        Console.WriteLine("GET GUNS: " & ship.PropertyValueGET("GUNS"))
        ' GET gives Nothing for an unknown name, so If supplies the text to print.
        Console.WriteLine("GET Flag: " & If(ship.PropertyValueGET("Flag"), "Nothing"))
        Console.WriteLine("GET_EX Flag: " & String.Join(" | ", ship.PropertyValueGET_EX("Flag")))
        Console.WriteLine("getAllProperties: " & String.Join(", ", ship.getAllProperties()))
        Console.WriteLine(ship.GeneratePropertyCode(ship))
        ' Without a connection string the demonstration ends here, before any database call.
        If args.Length = 0 Then Return

        Dim header = dataSource.GetheaderDefinitions("GetContacts", args(0))
        ' The header is one list whose fields carry names and types but no data, which is enough
        ' to generate property code.
        Console.WriteLine(ship.GeneratePropertyCode(header(0)))
        For Each row In dataSource.GetAllRows("GetContacts", args(0))
            ' Convert.ToString gives an empty string for both Nothing and DBNull.
            Console.WriteLine(String.Join(", ", row.Select(Function(field) field.name & "=" & Convert.ToString(field.propData))))
        Next
    End Sub
End Module
