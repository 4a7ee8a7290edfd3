''' <summary>
''' Holds three strings, a usage, its comment and link label text, as plain read/write properties
''' with no validation. Each starts as Nothing until set, and any value, including an empty string,
''' is stored as given.
''' </summary>
Public Class cls_PreviousComment

    Private _usage As String
    Private _usageComment As String
    Private _LinkLabelsText As String

    Public Property LinkLabelsText() As String
        Get
            Return _LinkLabelsText
        End Get
        Set(ByVal value As String)
            _LinkLabelsText = value
        End Set
    End Property
    Public Property usageComment() As String
        Get
            Return _usageComment
        End Get
        Set(ByVal value As String)
            _usageComment = value
        End Set
    End Property
    Public Property usage() As String
        Get
            Return _usage
        End Get
        Set(ByVal value As String)
            _usage = value
        End Set
    End Property

End Class
