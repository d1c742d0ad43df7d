''' <summary>
''' Reads a DataSet (or one DataTable) from JSON, looking at every row of a table before its
''' columns are typed, so that a null or a missing value in the first row does not decide the
''' type of a column.
''' </summary>
Public Class ReadAheadDataTableConverter
    Inherits Newtonsoft.Json.JsonConverter

    ''' <summary>
    ''' Accepts DataSet, DataTable and any class derived from either.
    ''' </summary>
    Public Overrides Function CanConvert(objectType As Type) As Boolean
        Return GetType(DataSet).IsAssignableFrom(objectType) OrElse GetType(DataTable).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Returning False leaves writing to the serializer's other converters, so WriteJson is not
    ''' reached through normal serialization.
    ''' </summary>
    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Sub WriteJson(writer As Newtonsoft.Json.JsonWriter, value As Object, serializer As Newtonsoft.Json.JsonSerializer)
        Throw New NotSupportedException()
    End Sub

    Public Overrides Function ReadJson(reader As Newtonsoft.Json.JsonReader, objectType As Type, existingValue As Object, serializer As Newtonsoft.Json.JsonSerializer) As Object
        ' Loading the whole token lets LeerTabla walk the rows twice: once to settle column types,
        ' once to fill them.
        Dim Token As Newtonsoft.Json.Linq.JToken = Newtonsoft.Json.Linq.JToken.Load(reader)
        If Token.Type = Newtonsoft.Json.Linq.JTokenType.Null Then Return Nothing
        If GetType(DataTable).IsAssignableFrom(objectType) Then Return LeerTabla("", Token)
        Dim Datos As New DataSet
        ' A DataSet is read from an object whose properties map table names to row arrays, as in
        ' {"HDR":[...],"LINE":[...]}. Any other child type fails the JProperty cast.
        For Each Tabla As Newtonsoft.Json.Linq.JProperty In Token.Children()
            Datos.Tables.Add(LeerTabla(Tabla.Name, Tabla.Value))
        Next
        Return Datos
    End Function

    Private Shared Function LeerTabla(Nombre As String, Filas As Newtonsoft.Json.Linq.JToken) As DataTable
        Dim Tabla As New DataTable(Nombre)
        ' A Nothing entry means every value seen so far in that column was null.
        Dim Tipos As New Dictionary(Of String, Type)
        For Each Fila As Newtonsoft.Json.Linq.JObject In Filas
            For Each Campo As Newtonsoft.Json.Linq.JProperty In Fila.Properties()
                Dim Tipo As Type = TipoDe(Campo.Value)
                ' For one column holding null, 5 and 2.5, the type goes Nothing, then Long, then
                ' Decimal. For 5 then "x" the result is String. A row lacking the field leaves the
                ' type unchanged.
                If Not Tipos.ContainsKey(Campo.Name) OrElse Tipos(Campo.Name) Is Nothing Then
                    Tipos(Campo.Name) = Tipo
                ElseIf Tipo IsNot Nothing AndAlso Tipo IsNot Tipos(Campo.Name) Then
                    ' Whole and decimal numbers in one column are read as decimals; any other mix as text.
                    Tipos(Campo.Name) = If(Tipo Is GetType(Decimal) AndAlso Tipos(Campo.Name) Is GetType(Long), GetType(Decimal), If(Tipo Is GetType(Long) AndAlso Tipos(Campo.Name) Is GetType(Decimal), GetType(Decimal), GetType(String)))
                End If
            Next
        Next
        For Each Columna As KeyValuePair(Of String, Type) In Tipos
            ' A column that held only nulls becomes String.
            Tabla.Columns.Add(Columna.Key, If(Columna.Value, GetType(String)))
        Next
        For Each Fila As Newtonsoft.Json.Linq.JObject In Filas
            Dim Registro As DataRow = Tabla.NewRow()
            For Each Campo As Newtonsoft.Json.Linq.JProperty In Fila.Properties()
                ' Null and absent fields leave the cell DBNull. Other values are converted to the
                ' settled type, so 5 in a Decimal column is stored as the Decimal 5.
                If Campo.Value.Type <> Newtonsoft.Json.Linq.JTokenType.Null Then Registro(Campo.Name) = Campo.Value.ToObject(Tabla.Columns(Campo.Name).DataType)
            Next
            Tabla.Rows.Add(Registro)
        Next
        Return Tabla
    End Function

    Private Shared Function TipoDe(Valor As Newtonsoft.Json.Linq.JToken) As Type
        Select Case Valor.Type
            Case Newtonsoft.Json.Linq.JTokenType.Integer : Return GetType(Long)
            Case Newtonsoft.Json.Linq.JTokenType.Float : Return GetType(Decimal)
            Case Newtonsoft.Json.Linq.JTokenType.Boolean : Return GetType(Boolean)
            ' Date tokens appear only when the reader has parsed date strings. Otherwise dates
            ' arrive as strings and the column becomes String.
            Case Newtonsoft.Json.Linq.JTokenType.Date : Return GetType(DateTime)
            Case Newtonsoft.Json.Linq.JTokenType.Null, Newtonsoft.Json.Linq.JTokenType.Undefined : Return Nothing
            Case Else : Return GetType(String)
        End Select
    End Function

End Class
