''' <summary>
''' Builds nested string trees: each level holds a Head string and a Tail collection of the level
''' below, and ColOfTrainsOfStrings holds a flat collection of TrainOfStrings.
''' </summary>
Public Module Trees
    Public Class TrainOfStrings
        Public Head As String
        ''' <summary>
        ''' Each Tail starts as an empty collection, while Head starts as Nothing.
        ''' </summary>
        Public Tail As New ObjectModel.Collection(Of String)
    End Class
    Public Class ColOfTrainsOfStrings
        Public Collection As New ObjectModel.Collection(Of TrainOfStrings)
    End Class

    Public Class TrainOfTrainsOfStrings
        Public Head As String
        Public Tail As New ObjectModel.Collection(Of TrainOfStrings)
    End Class

    Public Class TrainOfTrainsOfTrainsOfStrings
        Public Head As String
        Public Tail As New ObjectModel.Collection(Of TrainOfTrainsOfStrings)
    End Class

    Public Class TrainOfTrainsOfTrainsOfTrainsOfStrings
        Public Head As String
        Public Tail As New ObjectModel.Collection(Of TrainOfTrainsOfTrainsOfStrings)
    End Class
End Module
