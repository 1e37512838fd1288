''' <summary>
''' The fields of one stored-procedure row, or of its header, in column order.
''' </summary>
Public Class PropertyInfoList
    Inherits List(Of propertyInfoItem)

    Public Sub New(ByVal items() As propertyInfoItem)
        MyBase.New(items)
    End Sub
End Class

''' <summary>
''' One column: its name, its type and the row's value; or, for a failure, the exception's message
''' and type.
''' </summary>
Public Class propertyInfoItem
    Public ReadOnly Property name As String
    Public ReadOnly Property TypeCode As Type
    Public ReadOnly Property propData As Object
    ''' <summary>The value's type name: "DBNull" for a database NULL, "Nothing" for no value.</summary>
    Public ReadOnly Property pDataType As String
    Public ReadOnly Property hasErrors As Boolean
    Public ReadOnly Property ErrorType As Exception

    Public Sub New(ByVal name As String, ByVal type As Type, ByVal data As Object)
        Me.name = name
        TypeCode = type
        propData = data
        pDataType = TypeName(data)
        hasErrors = GetType(Exception).IsAssignableFrom(type)
        If hasErrors Then ErrorType = New Exception(name)
    End Sub
End Class
