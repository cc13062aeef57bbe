''' <summary>
''' Holds three related values, such as an accounting entry's number, concept and amount.
''' </summary>
Public Class JContainer(Of T1, T2, T3)

    Public Sub New()
    End Sub

    Public Sub New(ByVal item1 As T1, ByVal item2 As T2, ByVal item3 As T3)
        Me.Item1 = item1
        Me.Item2 = item2
        Me.Item3 = item3
    End Sub

    Public Property Item1 As T1
    Public Property Item2 As T2
    Public Property Item3 As T3
End Class

''' <summary>
''' Holds four related values, such as an entry, its invoice UUID, RFC and file.
''' </summary>
Public Class JContainer(Of T1, T2, T3, T4)

    Public Sub New()
    End Sub

    Public Sub New(ByVal item1 As T1, ByVal item2 As T2, ByVal item3 As T3, ByVal item4 As T4)
        Me.Item1 = item1
        Me.Item2 = item2
        Me.Item3 = item3
        Me.Item4 = item4
    End Sub

    Public Property Item1 As T1
    Public Property Item2 As T2
    Public Property Item3 As T3
    Public Property Item4 As T4
End Class
