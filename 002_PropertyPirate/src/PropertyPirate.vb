' Reads and writes the public properties of the running instance by name through reflection, and
' reports each outcome as a small list whose first item is "success" or "error". When an exact
' name match fails, the lookup falls back to a scan that ignores case. A private generator turns
' "name|type" strings into VB source, one backing field and Public Property block per entry; it is
' fed from an object's properties, a sorted key/value list, or a PropertyInfoList. The dataSource
' class runs a stored procedure into a DataTable and turns its columns, and optionally its row
' values, into one PropertyInfoList per row, with SqlParameters building the input parameters.
Imports System.Reflection


Public Class PropertyPirate

    ''' <summary>
    ''' Returns False only when lookup or assignment reports "error". Passing Nothing as value takes
    ''' the getter path, so an existing, readable property gives True without being changed.
    ''' </summary>
    Public Function PropertyValueSET(ByVal name As String, ByVal value As Object) As Boolean
        If GET_SET_PropertyValue(name, value)(0) = "error" Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Function PropertyValueSET_EX(ByVal name As String, ByVal value As Object) As List(Of Object)
        Return GET_SET_PropertyValue(name, value)
    End Function
    Public Function PropertyValueGET_EX(ByVal name As String) As List(Of Object)
        Return GET_SET_PropertyValue(name)
    End Function
    ''' <summary>
    ''' A property that holds Nothing and a failed lookup both return Nothing, so callers cannot
    ''' tell the two apart from this result.
    ''' </summary>
    Public Function PropertyValueGET(ByVal name As String) As String
        Try
            Dim result As List(Of Object) = GET_SET_PropertyValue(name)
            If result(0) = "error" Then Return Nothing
            Return result(2)?.ToString()
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Result layout: success gives status, the declared property name, the value (or a value-type
    ''' note when setting) and a type note. Lookup and getter errors give status, the name passed
    ''' in, the message and the exception type. A setter error gives seven items, with the declared
    ''' name placed before the passed name. Callers read index 0, and index 2 for the value.
    ''' </summary>
    Private Function GET_SET_PropertyValue(ByVal name As String, Optional ByVal value As Object = Nothing) As List(Of Object)
        Dim prop_final_name = "", t As Type = Nothing, myProps As PropertyInfo = Nothing
        Dim prop_value As Object = Nothing
        Dim retListObject As New List(Of Object)
        Dim valueType As Type = Nothing
        Try
            ' GetType returns the runtime type, so properties of derived classes are found too.
            ' GetProperty is case-sensitive, so "age" misses "Age"; findproperty then retries
            ' ignoring case and hands back the declared spelling.
            myProps = [GetType]().GetProperty(name)
            If myProps IsNot Nothing Then
                prop_final_name = name
            Else
                prop_final_name = findproperty(name, myProps)
            End If
            If myProps Is Nothing Or prop_final_name = "" Then
                retListObject.Add("error")
                retListObject.Add(name)
                retListObject.Add(name & " as a property name was not found.")
                retListObject.Add(name.GetType)
                Return retListObject
            End If
        Catch ex As Exception
            ' Discards any partly built entries so that "error" lands at index 0, where the public
            ' wrappers look for it.
            If retListObject.Count > 0 Then
                retListObject = New List(Of Object)

            End If
            retListObject.Add("error")
            retListObject.Add(name)
            retListObject.Add(ex.Message)
            retListObject.Add(ex.GetType.ToString)
            Return retListObject
        End Try
        ' Nothing always selects reading, so a property cannot be set to Nothing through this
        ' method.
        If value Is Nothing Then 'getter 
            Try
                t = myProps.PropertyType
                prop_value = myProps.GetValue(Me, Nothing)
                retListObject.Add("success")
                retListObject.Add(prop_final_name)
                retListObject.Add(prop_value)
                retListObject.Add(t.ToString)
                Return retListObject
            Catch ex As Exception
                If retListObject.Count > 0 Then
                    retListObject = New List(Of Object)

                End If
                retListObject.Add("error")
                retListObject.Add(name)
                retListObject.Add(ex.Message)
                retListObject.Add(ex.GetType.ToString)
                Return retListObject
            End Try
        Else ' setter

            Try
                t = myProps.PropertyType
                ' value is known to be non-Nothing on this branch, so its type is recorded before
                ' the assignment and can appear in the error report if SetValue throws.
                valueType = value.GetType
                ' A value that cannot be assigned to the property type, or a read-only property,
                ' throws here and is reported with both type names in the catch below.
                myProps.SetValue(Me, value)
                retListObject.Add("success")
                retListObject.Add(prop_final_name)
                retListObject.Add("your object type: " & valueType.ToString)
                retListObject.Add("the poperty type:" & t.ToString)
                Return retListObject
            Catch ex As Exception
                retListObject.Add("error")
                retListObject.Add(prop_final_name)
                retListObject.Add(name)
                retListObject.Add(ex.Message)
                retListObject.Add(ex.GetType.ToString)
                retListObject.Add("your object type: " & valueType.ToString)
                retListObject.Add("the poperty type:" & t.ToString)
                Return retListObject
            End Try

        End If

    End Function
    ''' <summary>
    ''' The ByRef argument receives the first property, in GetProperties order, whose LCase name
    ''' matches. When nothing matches, when the type has no public properties, or when an exception
    ''' occurs, it is set to Nothing and "" is returned, which the caller treats as not found.
    ''' </summary>
    Private Function findproperty(ByVal name As String, ByRef myProps As PropertyInfo) As String
        Dim MyProperties() As PropertyInfo = [GetType]().GetProperties()
        Dim findname As String = ""
        Try
            If MyProperties.Length > 0 Then

                For i = 0 To MyProperties.Length - 1
                    If LCase(MyProperties(i).Name) = LCase(name) Then
                        myProps = MyProperties(i)
                        findname = MyProperties(i).Name
                        Return findname
                    End If
                Next
                myProps = Nothing
                Return findname
            Else
                myProps = Nothing
                Return findname
            End If

        Catch ex As Exception
            myProps = Nothing
            Return findname
        End Try
    End Function

    ''' <summary>
    ''' Every entry must be "name|type". An entry without "|" makes Split(...)(1) throw, and an
    ''' ERROR comment block is written in its place. Example: "Age|System.Int32" yields a marker
    ''' comment, "Private _Age As Int32" and a Property whose Get returns _Age and whose Set assigns
    ''' it.
    ''' </summary>
    Private Function CodeGenerator(ByRef pString() As String) As String
        Dim code As New Text.StringBuilder
        Dim propname As String = ""
        Dim proptype As String = ""
        Dim crlf = Environment.NewLine
        Dim errorcount = 0
        Dim propertycount = 0
        code.AppendFormat("'' Auto-generated code by PropertyPirate(2014)  {0}", vbCrLf, "", "")
        ' The count shown is the array length, so it includes entries that later fail.
        code.AppendFormat("'' Found  {1}  properties. {0}", vbCrLf, pString.Length, "")
        For i = 0 To pString.Length - 1
            Try

                propname = pString(i).Split("|")(0)
                ' Replace removes every case-sensitive "System." occurrence, not only a leading
                ' one. The lowercase "system.Error" in sentinel entries is therefore left as it
                ' is.
                proptype = pString(i).Split("|")(1).Replace("System.", "")
                ' Only the placeholders that appear in each format string are used; any extra
                ' arguments are ignored.
                code.AppendFormat("{2}{3}'||-----{3}{0}{3}------||" & vbCrLf, propname.ToUpper, proptype, crlf, "", vbTab)
                code.AppendFormat("Private _{0} As {1}" & vbCrLf, propname, proptype, crlf, vbTab)
                code.AppendFormat("Public Property {0} As {1}{2}", propname, proptype, crlf, "", vbTab)
                code.AppendFormat("{3}Get{2}", propname, proptype, crlf, vbTab)
                code.AppendFormat("{3}Return _{0}{2}", propname, proptype, crlf, vbTab)
                code.AppendFormat("{3}End Get{2}", propname, proptype, crlf, vbTab)
                code.AppendFormat("{3}Set(ByVal value As {1}){2}", propname, proptype, crlf, vbTab)
                code.AppendFormat("{3}_{0}=value{2}", propname, proptype, crlf, vbTab)
                code.AppendFormat("{3}End Set{2}" & vbCrLf, propname, proptype, crlf, vbTab)
                code.AppendFormat("End Property{2}" & vbCrLf, propname, proptype, crlf, vbTab)
                code.AppendFormat("{2}" & vbCrLf, propname, proptype, crlf, "", vbTab)
            Catch ex As Exception
                errorcount += 1
                code.Append("''ERROR: property : " & propname & vbCrLf & _
                          "''could not be generated because:" & vbCrLf & "''" & _
                          ex.Message & vbCrLf & vbCrLf & vbCrLf)
            End Try
            ' Counted even when the entry failed, which is why the totals line subtracts
            ' errorcount.
            propertycount += 1
        Next
        code.AppendFormat("'||-----created: {1} properties.{0}" & _
                        "'||----- Errors encountered :{2} {0}", vbCrLf, propertycount - errorcount, errorcount, vbTab)
        Return code.ToString
    End Function
    ''' <summary>
    ''' Gets all the properties of the object currently in function.  
    ''' </summary>
    ''' <returns>The names of the properties</returns>
    Public Function getAllProperties() As String()
        ' With no properties, or on an exception, a single-element sentinel array is returned
        ' instead of names, so callers always get at least one element.
        Try
            Dim MyProperties() As PropertyInfo = [GetType]().GetProperties()
            If MyProperties.Length > 0 Then
                Dim retarr(MyProperties.Length - 1) As String

                For i = 0 To MyProperties.Length - 1
                    retarr(i) = MyProperties(i).Name
                Next
                Return retarr
            End If
            Dim r(0) As String : r(0) = "noproperties|system.Error"
            Return r
        Catch ex As Exception
            Dim r(0) As String : r(0) = "ERROR|" & ex.Message
            Return r
        End Try
    End Function

    ''' <summary>
    ''' Gets all the properties of the object passed in. 
    ''' </summary>
    ''' <returns>Returns the names of the properties</returns>
    Public Function getAllProperties(Of T)(ByVal foreigner As T) As String()
        ' A Nothing argument makes GetType throw inside the Try, and the result is the "ERROR|"
        ' sentinel.
        Try
            Dim MyProperties() As PropertyInfo = foreigner.GetType().GetProperties()
            If MyProperties.Length > 0 Then
                Dim retarr(MyProperties.Length - 1) As String

                For i = 0 To MyProperties.Length - 1
                    retarr(i) = MyProperties(i).Name
                Next
                Return retarr
            End If
            Dim r(0) As String : r(0) = "noproperties|system.Error"
            Return r
        Catch ex As Exception
            Dim r(0) As String : r(0) = "ERROR|" & ex.Message
            Return r
        End Try
    End Function
    ''' <summary>
    ''' Sentinel entries are passed on to CodeGenerator unchanged. An object without properties
    ''' therefore produces code for a property named noproperties, typed as system.Error.
    ''' </summary>
    Public Function GeneratePropertyCode(Of T)(ByVal obj As T) As String
        Dim classProperties() As String = Nothing
        Try
            Dim MyProperties() As PropertyInfo = obj.GetType().GetProperties()
            If MyProperties.Length > 0 Then
                ReDim classProperties(MyProperties.Length - 1)
                For i = 0 To MyProperties.Length - 1
                    classProperties(i) = MyProperties(i).Name & "|" & MyProperties(i).PropertyType.ToString()
                Next
            Else
                ReDim classProperties(0)
                classProperties(0) = "noproperties|system.Error"
            End If
        Catch ex As Exception
            ReDim classProperties(0)
            classProperties(0) = "ERROR|" & ex.Message
        End Try

        Return CodeGenerator(classProperties)


    End Function
    ''' <summary>
    ''' Keys and Values share sorted order, so Values(i) pairs with Keys(i). An empty list returns
    ''' "". A Nothing value makes GetType throw, and the exception is rethrown to the caller.
    ''' </summary>
    Public Function GeneratePropertyCode(ByVal obj As SortedList(Of String, Object)) As String
        Try
            Dim classProperties() As String = Nothing
            If obj.Keys.Count > 0 Then
                ReDim classProperties(obj.Keys.Count - 1)

                For i = 0 To classProperties.Length - 1
                    classProperties(i) = obj.Keys(i) & "|" & obj.Values(i).GetType.ToString
                Next

                Return CodeGenerator(classProperties)
            End If
        Catch ex As Exception
            Throw ex

        End Try
        Return ""
    End Function
    ''' <summary>
    ''' The type part comes from each item's TypeCode. An empty list gives ReDim(-1), a zero-length
    ''' array, so only the header and totals are produced. A Nothing list fails on Count and is
    ''' rethrown.
    ''' </summary>
    Public Function GeneratePropertyCode(ByVal obj As PropertyInfoList) As String
        Try

            Dim classProperties() As String = Nothing

            ReDim classProperties(obj.Count - 1)
            Dim i = 0
            For Each pi As propertyInfoItem In obj
                classProperties(i) = pi.name & "|" & pi.TypeCode.ToString
                i += 1
            Next
            Return CodeGenerator(classProperties)
        Catch ex As Exception
            Throw ex

        End Try
    End Function


End Class

Public Class dataSource
    ''' <summary>
    ''' All four wrappers pass their arguments to propertyInfoListFactory and differ only in whether
    ''' values are read and in the row cap.
    ''' </summary>
    Public Shared Function GetheaderDefinitions(ByRef StoredProcedure As String, ByRef connStr As String, Optional ByRef parameters As List(Of SqlClient.SqlParameter) = Nothing) As PropertyInfoList()
        Return propertyInfoListFactory(False, 1, StoredProcedure, connStr, parameters)
    End Function
    Public Shared Function GetSingleRow(ByRef StoredProcedure As String, ByRef connStr As String, Optional ByRef parameters As List(Of SqlClient.SqlParameter) = Nothing) As PropertyInfoList()
        Return propertyInfoListFactory(True, 1, StoredProcedure, connStr, parameters)
    End Function
    Public Shared Function GetTopXRows(ByVal MaxRows As Integer, ByRef StoredProcedure As String, ByRef connStr As String, Optional ByRef parameters As List(Of SqlClient.SqlParameter) = Nothing) As PropertyInfoList()
        Return propertyInfoListFactory(True, MaxRows, StoredProcedure, connStr, parameters)
    End Function
    Public Shared Function GetAllRows(ByRef StoredProcedure As String, ByRef connStr As String, Optional ByRef parameters As List(Of SqlClient.SqlParameter) = Nothing) As PropertyInfoList()
        ' Rows beyond the 100000th are not returned.
        Return propertyInfoListFactory(True, 100000, StoredProcedure, connStr, parameters)
    End Function
    ''' <summary>
    ''' Returns one PropertyInfoList per row read, each holding one item per column with the column
    ''' name, its DataType and, when IncludeData is set, the cell value. A result set with no rows
    ''' yields an empty array, even when only headers are requested. Failures, including connection
    ''' errors, come back as one list holding a single item named with the exception message and
    ''' typed with the exception type, so callers must inspect the content rather than catch an
    ''' exception.
    ''' </summary>
    Public Shared Function propertyInfoListFactory(ByVal IncludeData As Boolean, ByVal MaximumRowsReturned As Integer,
                                                   ByRef StoredProcedure As String, ByRef connStr As String,
                                                   Optional ByRef parameters As List(Of SqlClient.SqlParameter) = Nothing) As PropertyInfoList()
        Dim properties() As propertyInfoItem = Nothing
        Dim returns As List(Of PropertyInfoList) = New List(Of PropertyInfoList)
        ' When headers alone are wanted, the cap is forced to 1 so that only the first row's
        ' column layout is produced.
        If Not IncludeData Then MaximumRowsReturned = 1
        Try
            Using dt = SqlConnector.getDataTable(parameters, StoredProcedure, connStr)
                Dim cols = dt.Columns.Count - 1
                Dim rowsCount = dt.Rows.Count - 1
                If Not (dt.Rows.Count >= 0 And dt.Columns.Count >= 0) Then Return returns.ToArray
                For r = 0 To rowsCount
                    ' ReDim without Preserve allocates a new array on each row, so no two rows are
                    ' handed the same array.
                    ReDim properties(cols)
                    For c = 0 To cols
                        If IncludeData = False Then
                            properties(c) = New propertyInfoItem(dt.Columns(c).ColumnName, dt.Columns(c).DataType, Nothing)
                        Else
                            properties(c) = New propertyInfoItem(dt.Columns(c).ColumnName, dt.Columns(c).DataType, dt.Rows(r)(c))
                        End If
                    Next
                    returns.Add(New PropertyInfoList(properties))
                    ' r + 1 is the number of rows added so far. With MaximumRowsReturned 3, the
                    ' loop exits after r = 2; a cap of 0 or less still returns one row, because
                    ' the check comes after adding.
                    If r + 1 >= MaximumRowsReturned Then Exit For
                Next
                Try
                    dt.Clear()
                Catch ex As Exception

                End Try
                dt.Dispose()
            End Using

        Catch ex As Exception
            returns.Add(New PropertyInfoList(New propertyInfoItem() {New propertyInfoItem(ex.Message, ex.GetType, Nothing)}))
        End Try

        Return returns.ToArray
    End Function

    Public Class SqlConnector
        ''' <summary>
        ''' Runs StoredProcedure as a stored procedure on a new connection and loads every returned
        ''' row into a new DataTable. CommandBehavior.CloseConnection closes the connection once the
        ''' reader is disposed. Each SqlParameter can belong to only one command's parameter
        ''' collection, so the list passed in should be built for this call.
        ''' </summary>
        Public Shared Function getDataTable(ByVal parameters As List(Of SqlClient.SqlParameter), ByVal StoredProcedure As String, ByVal connStr As String) As DataTable
            Dim dt As DataTable = Nothing
            Try
                dt = New DataTable
                Using conn As New SqlClient.SqlConnection()
                    conn.ConnectionString = connStr
                    Using cmd = New SqlClient.SqlCommand
                        cmd.CommandText = StoredProcedure
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.Connection = conn
                        If parameters IsNot Nothing Then
                            For Each p In parameters
                                cmd.Parameters.Add(p)
                            Next
                        End If
                        cmd.Connection.Open()
                        Using r = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                            dt.Load(r)
                        End Using
                        cmd.Dispose()
                    End Using
                    conn.Dispose()
                End Using
            Catch ex As Exception
                Throw ex
            End Try

            Return dt
        End Function

    End Class
    Public Class SqlParameters
        ''' <summary>
        ''' Size is taken from the value's length, so "abc" gives Size 3. A Nothing pValue throws on
        ''' Length before the parameter is returned.
        ''' </summary>
        Public Shared Function Parameter_Varchar(ByVal pName As String, ByVal pValue As String) As SqlClient.SqlParameter
            Dim ret As New SqlClient.SqlParameter
            ret.ParameterName = pName
            ret.SqlDbType = SqlDbType.VarChar
            ret.Size = pValue.Length
            ret.Direction = Data.ParameterDirection.Input
            ret.Value = pValue
            Return ret
        End Function

        ''' <summary>
        ''' Int is fixed-width, so unlike the varchar builder no Size is set.
        ''' </summary>
        Public Shared Function Parameter_Integer(ByVal pName As String, ByVal pValue As Integer) As SqlClient.SqlParameter
            Dim ret As New SqlClient.SqlParameter
            ret.ParameterName = pName
            ret.SqlDbType = SqlDbType.Int
            ret.Direction = Data.ParameterDirection.Input
            ret.Value = pValue
            Return ret
        End Function
        ''' <summary>
        ''' Like the integer builder, this sets only the name, SQL type, input direction and value.
        ''' </summary>
        Public Shared Function Parameter_DateTime(ByVal pName As String, ByVal pValue As DateTime) As SqlClient.SqlParameter
            Dim ret As New SqlClient.SqlParameter
            ret.ParameterName = pName
            ret.SqlDbType = SqlDbType.DateTime
            ret.Direction = Data.ParameterDirection.Input
            ret.Value = pValue
            Return ret
        End Function

    End Class
End Class
