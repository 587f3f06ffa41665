' Stand-in for the OSGeo.MapGuide web API and the MapGuide server it talks to: the feature service.
' A feature class of the MG_CONFIG file is a table of the PostgreSQL stand-in (Npgsql); its
' properties are columns. Filters in MapGuide/FDO text ("No_Jalan = 'E1'", "NAME LIKE '%x%' AND
' (CATEGORY='1' OR CATEGORY='2')") become SQL with every literal a parameter.
Imports System.Configuration
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports Npgsql

Namespace OSGeo.MapGuide

    Public Class MgFeaturePropertyType
        Public Const DataProperty As Integer = 100
    End Class

    Public Class MgPropertyDefinition
        Friend Name, Column, DataType As String
        Friend Identity As Boolean

        Public Function GetName() As String
            Return Name
        End Function

        ''' <summary>
        ''' Always DataProperty in this stub, even for a geometry column; the MapGuide feature
        ''' service gives GeometricProperty and the other kinds where the class has them.
        ''' </summary>
        Public Function GetPropertyType() As Integer
            Return MgFeaturePropertyType.DataProperty
        End Function
    End Class

    Public Class MgPropertyDefinitionCollection
        Friend Items As List(Of MgPropertyDefinition)

        Public Function GetCount() As Integer
            Return Items.Count
        End Function

        Public Function GetItem(ByVal index As Integer) As MgPropertyDefinition
            Return Items(index)
        End Function
    End Class

    Public Class MgClassDefinition
        Friend Table, Connection As String
        Friend Props As New List(Of MgPropertyDefinition)

        Public Function GetIdentityProperties() As MgPropertyDefinitionCollection
            Return New MgPropertyDefinitionCollection With {.Items = Props.FindAll(Function(p) p.Identity)}
        End Function

        Public Function GetProperties() As MgPropertyDefinitionCollection
            Return New MgPropertyDefinitionCollection With {.Items = Props}
        End Function
    End Class

    Public Class MgFeatureQueryOptions
        Friend Filter As String

        Public Sub SetFilter(ByVal filterText As String)
            Filter = filterText
        End Sub
    End Class

    Public Class MgFeatureReader
        Friend ClassDef As MgClassDefinition
        Private _rows As DataRowCollection
        Private _index As Integer = -1

        Friend Sub New(ByVal cls As MgClassDefinition, ByVal rows As DataRowCollection)
            ClassDef = cls
            _rows = rows
        End Sub

        Public Function ReadNext() As Boolean
            _index += 1
            Return _index < _rows.Count
        End Function

        Friend Function Value(ByVal propertyName As String) As Object
            Dim v As Object = _rows(_index)(propertyName)
            If IsDBNull(v) Then Throw New InvalidOperationException("Property " & propertyName & " is null")
            Return v
        End Function

        ''' <summary>
        ''' These getters convert whatever the column holds, whereas MapGuide's reader throws when
        ''' the property's type does not match the getter.
        ''' </summary>
        Public Function GetInt64(ByVal propertyName As String) As Long
            Return Convert.ToInt64(Value(propertyName))
        End Function

        Public Function GetInt32(ByVal propertyName As String) As Integer
            Return Convert.ToInt32(Value(propertyName))
        End Function

        Public Function GetString(ByVal propertyName As String) As String
            Return Convert.ToString(Value(propertyName), Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Empty here because the rows are already in memory; MapGuide's Close frees the reader on
        ''' the server.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class MgFeatureService
        Inherits MgService

        ''' <summary>The class "schema:name" of a feature source in the config (names compared without case).</summary>
        Friend Shared Function FindClass(ByVal featureSourceId As String, ByVal className As String) As MgClassDefinition
            Dim fs As XElement = MapGuideApi.Cfg().Elements("FeatureSource").FirstOrDefault(Function(f) f.@id = featureSourceId)
            Dim c As XElement = If(fs Is Nothing, Nothing, fs.Elements("Class").FirstOrDefault(Function(x) String.Equals(x.@name, className, StringComparison.OrdinalIgnoreCase)))
            If c Is Nothing Then Throw New KeyNotFoundException("No class " & className & " in " & featureSourceId)
            Dim cls As New MgClassDefinition With {.Table = c.@table, .Connection = fs.@connection}
            For Each p As XElement In c.Elements("Property")
                cls.Props.Add(New MgPropertyDefinition With {.Name = p.@name, .Column = p.@column, .DataType = If(p.@type, "String"), .Identity = p.@identity = "true"})
            Next
            Return cls
        End Function

        Public Function GetClassDefinition(ByVal resource As MgResourceIdentifier, ByVal schemaName As String, ByVal className As String) As MgClassDefinition
            Return FindClass(resource.ToString(), schemaName & ":" & className)
        End Function

        Public Function SelectFeatures(ByVal resource As MgResourceIdentifier, ByVal className As String, ByVal options As MgFeatureQueryOptions) As MgFeatureReader
            Dim cls As MgClassDefinition = FindClass(resource.ToString(), className)
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings(cls.Connection).ConnectionString), cmd As NpgsqlCommand = conn.CreateCommand()
                cmd.CommandText = "SELECT " & String.Join(", ", cls.Props.Select(Function(p) p.Column & " AS """ & p.Name & """")) & " FROM " & cls.Table
                If Not String.IsNullOrWhiteSpace(options.Filter) Then cmd.CommandText &= " WHERE " & ToSql(options.Filter, cls, cmd)
                conn.Open()
                Dim t As New DataTable()
                Using r As NpgsqlDataReader = cmd.ExecuteReader()
                    t.Load(r)
                End Using
                Return New MgFeatureReader(cls, t.Rows)
            End Using
        End Function

        ''' <summary>
        ''' Only property names, string and number literals, comparison operators, parentheses,
        ''' commas and the keywords AND, OR, NOT, LIKE, IN, IS and NULL pass; the spatial conditions
        ''' and functions that FDO filters allow end in an ArgumentException here.
        ''' </summary>
        Private Shared ReadOnly Token As New Regex("\G\s*(?:(?<s>'(?:[^']|'')*')|(?<n>-?\d+(?:\.\d+)?)|(?<w>[A-Za-z_]\w*|""[^""]+"")|(?<o><>|!=|<=|>=|=|<|>|\(|\)|,))")
        Private Shared ReadOnly Keywords As String() = {"AND", "OR", "NOT", "LIKE", "IN", "IS", "NULL"}

        ''' <summary>Filter text to SQL: properties become their columns, literals parameters; anything else is refused.</summary>
        Private Shared Function ToSql(ByVal filter As String, ByVal cls As MgClassDefinition, ByVal cmd As NpgsqlCommand) As String
            Dim sql As New Text.StringBuilder()
            Dim m As Match = Token.Match(filter)
            Dim pos As Integer = 0
            While m.Success AndAlso m.Length > 0
                pos = m.Index + m.Length
                If m.Groups("s").Success OrElse m.Groups("n").Success Then
                    Dim p As String = "@p" & cmd.Parameters.Count
                    If m.Groups("s").Success Then
                        cmd.Parameters.AddWithValue(p, m.Groups("s").Value.Substring(1, m.Groups("s").Length - 2).Replace("''", "'"))
                    Else
                        cmd.Parameters.AddWithValue(p, Decimal.Parse(m.Groups("n").Value, Globalization.CultureInfo.InvariantCulture))
                    End If
                    sql.Append(" " & p)
                ElseIf m.Groups("w").Success Then
                    Dim w As String = m.Groups("w").Value.Trim(""""c)
                    If Keywords.Contains(w.ToUpperInvariant()) Then
                        sql.Append(" " & w.ToUpperInvariant())
                    Else
                        Dim prop As MgPropertyDefinition = cls.Props.Find(Function(x) String.Equals(x.Name, w, StringComparison.OrdinalIgnoreCase))
                        If prop Is Nothing Then Throw New ArgumentException("Unknown property " & w & " in filter: " & filter)
                        sql.Append(" " & prop.Column)
                    End If
                Else
                    sql.Append(" " & If(m.Value.Trim() = "!=", "<>", m.Value.Trim()))
                End If
                m = m.NextMatch()
            End While
            If filter.Substring(pos).Trim() <> "" Then Throw New ArgumentException("Invalid filter: " & filter)
            Return sql.ToString()
        End Function
    End Class

End Namespace
