''' <summary>
''' Holds one configured search: its id, visibility, translated titles keyed by language, and
''' per-level names. Relations are not passed to the constructor; they are filled in afterwards
''' through the Relations dictionary, which starts empty.
''' </summary>
Public Class Search
    Private pID As Integer
    Private pVisible As Boolean
    Private pTraductions As Dictionary(Of String, String)
    ''' <summary>
    ''' Maps each level id to that level's names, keyed by language.
    ''' </summary>
    Private pLevels As Dictionary(Of Integer, Dictionary(Of String, String))
    Private pRelations As Dictionary(Of String, Relation)

    Sub New(ByVal ID As Integer, ByVal Visible As Boolean, ByVal Traductions As Dictionary(Of String, String), ByVal Levels As Dictionary(Of Integer, Dictionary(Of String, String)))
        pID = ID
        pVisible = Visible
        ' The dictionaries are kept by reference, so later changes by the caller show through
        ' these properties.
        pTraductions = Traductions
        pLevels = Levels
        pRelations = New Dictionary(Of String, Relation)
    End Sub

    Public ReadOnly Property ID As Integer
        Get
            Return pID
        End Get
    End Property

    Public ReadOnly Property Visible As Boolean
        Get
            Return pVisible
        End Get
    End Property

#Region "Traductions"
    Public ReadOnly Property Traductions As Dictionary(Of String, String)
        Get
            Return pTraductions
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Counts the level entries, so it equals the number of distinct level ids, which need not run
    ''' from 1.
    ''' </summary>
    Public ReadOnly Property NumLevels As Integer
        Get
            Return pLevels.Count
        End Get
    End Property

    Public ReadOnly Property Relations As Dictionary(Of String, Relation)
        Get
            Return pRelations
        End Get
    End Property

    Public ReadOnly Property Levels As Dictionary(Of Integer, Dictionary(Of String, String))
        Get
            Return pLevels
        End Get
    End Property

End Class
