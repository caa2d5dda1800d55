' Stand-in for the maker's shared library: CKeywords splits a list (keywords, accounts) on its
' delimiter into trimmed phrases, numbered from 1. Empty phrases are left out.
Public Class CKeywords
    Private m_list As String = ""
    Private m_delimiter As String = ","

    Public Property KeywordList As String
        Get
            Return m_list
        End Get
        Set(ByVal value As String)
            m_list = If(value, "")
        End Set
    End Property

    Public Property KeywordListDelimiter As String
        Get
            Return m_delimiter
        End Get
        Set(ByVal value As String)
            m_delimiter = If(value, "")
        End Set
    End Property

    ''' <summary>The phrases, split when asked, so the list and the delimiter may be set in either order.</summary>
    Private Function Phrases() As List(Of String)
        Dim parts As String() = If(m_delimiter = "", New String() {m_list}, m_list.Split(New String() {m_delimiter}, StringSplitOptions.None))
        Dim result As New List(Of String)
        For Each part As String In parts
            If part.Trim() <> "" Then result.Add(part.Trim())
        Next
        Return result
    End Function

    Public ReadOnly Property PhraseCount As Integer
        Get
            Return Phrases().Count
        End Get
    End Property

    ''' <summary>The phrase at a 1-based position.</summary>
    Public ReadOnly Property PhraseItem(ByVal index As Integer) As String
        Get
            Dim list As List(Of String) = Phrases()
            If index < 1 OrElse index > list.Count Then Throw New ArgumentOutOfRangeException("index", "No phrase " & index & " in the list.")
            Return list(index - 1)
        End Get
    End Property
End Class
