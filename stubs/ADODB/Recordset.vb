' Stand-in for the ADODB recordset library: a read-only Recordset over rows in memory, opened from
' a persisted-XML file (Provider=MSPersist) or made by another stand-in with FromRows.
Imports System.Text.RegularExpressions
Imports System.Xml

Public Class Recordset
    Private Const RowsetSchema As String = "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882"
    Private Const RowNamespace As String = "#RowsetSchema"

    Private m_names As New List(Of String)
    Private m_rows As New List(Of Object())
    ''' <summary>The rows that pass the filter, as indexes into m_rows.</summary>
    Private m_visible As New List(Of Integer)
    Private m_position As Integer
    Private m_filter As String = ""
    Private m_open As Boolean

    ''' <summary>A recordset over the given rows, each row holding its values in fieldNames order.</summary>
    Public Shared Function FromRows(ByVal fieldNames As String(), ByVal rows As IEnumerable(Of Object())) As Recordset
        Dim rs As New Recordset
        rs.m_names.AddRange(fieldNames)
        For Each row As Object() In rows
            Dim values(fieldNames.Length - 1) As Object
            For i As Integer = 0 To values.Length - 1
                values(i) = If(i < row.Length AndAlso row(i) IsNot Nothing, row(i), DBNull.Value)
            Next
            rs.m_rows.Add(values)
        Next
        rs.m_open = True
        rs.ApplyFilter()
        Return rs
    End Function

    ''' <summary>
    ''' Opens a persisted-XML file: the columns are the schema's AttributeType names, the rows the
    ''' z:row elements of rs:data (directly or inside rs:insert); a column a row lacks is Null.
    ''' </summary>
    Public Sub Open(ByVal source As Object, ByVal activeConnection As Object, ByVal cursorType As CursorTypeEnum, ByVal lockType As LockTypeEnum)
        If m_open Then Throw New InvalidOperationException("The recordset is already open.")
        If InStr(CStr(activeConnection), "MSPersist", CompareMethod.Text) = 0 Then Throw New NotSupportedException("Only Provider=MSPersist files can be opened.")
        Dim path As String = CStr(source)
        If IO.Path.DirectorySeparatorChar <> "\"c Then path = path.Replace("\"c, IO.Path.DirectorySeparatorChar)
        Dim doc As New XmlDocument
        doc.Load(path)
        m_names.Clear()
        m_rows.Clear()
        For Each column As XmlElement In doc.GetElementsByTagName("AttributeType", RowsetSchema)
            m_names.Add(column.GetAttribute("name"))
        Next
        For Each row As XmlElement In doc.GetElementsByTagName("row", RowNamespace)
            Dim values(m_names.Count - 1) As Object
            For i As Integer = 0 To m_names.Count - 1
                Dim attribute As XmlAttribute = row.Attributes(m_names(i))
                values(i) = If(attribute Is Nothing, DBNull.Value, CObj(attribute.Value))
            Next
            m_rows.Add(values)
        Next
        m_open = True
        m_filter = ""
        ApplyFilter()
    End Sub

    Public Sub Close()
        CheckOpen()
        m_open = False
        m_rows.Clear()
        m_visible.Clear()
    End Sub

    ''' <summary>The number of rows that pass the filter.</summary>
    Public ReadOnly Property RecordCount As Integer
        Get
            CheckOpen()
            Return m_visible.Count
        End Get
    End Property

    Public Sub MoveFirst()
        CheckRows()
        m_position = 0
    End Sub

    Public Sub MoveLast()
        CheckRows()
        m_position = m_visible.Count - 1
    End Sub

    Public Sub MoveNext()
        CheckCurrent()
        m_position += 1
    End Sub

    ''' <summary>
    ''' "" shows every row; "Column LIKE pattern" (the pattern may be in single quotes, "*" or "%"
    ''' for any run of characters) shows the rows whose column matches it, ignoring case. Setting
    ''' it moves to the first row shown.
    ''' </summary>
    Public Property Filter As Object
        Get
            Return m_filter
        End Get
        Set(ByVal value As Object)
            CheckOpen()
            m_filter = If(value Is Nothing OrElse IsDBNull(value), "", CStr(value)).Trim()
            ApplyFilter()
        End Set
    End Property

    Public ReadOnly Property Fields As Fields
        Get
            CheckCurrent()
            Return New Fields(m_names, m_rows(m_visible(m_position)))
        End Get
    End Property

    Private Sub ApplyFilter()
        m_visible.Clear()
        Dim column As Integer = -1
        Dim pattern As String = ""
        If m_filter <> "" Then
            Dim likeAt As Integer = InStr(m_filter, " LIKE ", CompareMethod.Text)
            If likeAt = 0 Then Throw New ArgumentException("Filter not understood: " & m_filter)
            column = IndexOfField(m_names, Left(m_filter, likeAt - 1).Trim())
            If column < 0 Then Throw New ArgumentException("Filter names an unknown field: " & m_filter)
            pattern = Mid(m_filter, likeAt + 6).Trim()
            If pattern.Length >= 2 AndAlso pattern.StartsWith("'") AndAlso pattern.EndsWith("'") Then pattern = pattern.Substring(1, pattern.Length - 2).Replace("''", "'")
            pattern = "^" & Regex.Escape(pattern).Replace("\*", ".*").Replace("%", ".*") & "$"
        End If
        For i As Integer = 0 To m_rows.Count - 1
            If column < 0 OrElse Regex.IsMatch(If(IsDBNull(m_rows(i)(column)), "", Convert.ToString(m_rows(i)(column))), pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline) Then
                m_visible.Add(i)
            End If
        Next
        m_position = 0
    End Sub

    Friend Shared Function IndexOfField(ByVal names As List(Of String), ByVal name As String) As Integer
        Return names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Sub CheckOpen()
        If Not m_open Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
    End Sub

    Private Sub CheckRows()
        CheckOpen()
        If m_visible.Count = 0 Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
    End Sub

    Private Sub CheckCurrent()
        CheckRows()
        If m_position >= m_visible.Count Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
    End Sub
End Class

''' <summary>The fields of the current row, found by name (ignoring case).</summary>
Public Class Fields
    Private ReadOnly m_names As List(Of String)
    Private ReadOnly m_values As Object()

    Friend Sub New(ByVal names As List(Of String), ByVal values As Object())
        m_names = names
        m_values = values
    End Sub

    Default Public ReadOnly Property Item(ByVal name As String) As Field
        Get
            Dim i As Integer = Recordset.IndexOfField(m_names, name)
            If i < 0 Then Throw New ArgumentException("Item cannot be found in the collection corresponding to the requested name: " & name)
            Return New Field(m_names(i), m_values(i))
        End Get
    End Property
End Class

Public Class Field
    Public ReadOnly Property Name As String
    Public ReadOnly Property Value As Object

    Friend Sub New(ByVal name As String, ByVal value As Object)
        Me.Name = name
        Me.Value = value
    End Sub
End Class
