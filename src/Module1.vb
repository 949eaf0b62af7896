' Provides the position-and-text pair that CloseOpenEvents uses to track open down events, and a
' lookup that picks one pair from a list.
Module Module1
    Public Structure DataIndex
        Public Index As Integer
        Public Data As String
        Sub New(ByVal i As Integer, ByVal d As String)
            Index = i
            Data = d
        End Sub
    End Structure
    ''' <summary>
    ''' Keeps the entries whose Data matches and returns the one whose Index lies nearest
    ''' DeltaIndex, the first of them on a tie; with no match, Data is Nothing.
    ''' </summary>
    Public Function GetDataIndexEntry(ByVal DeltaIndex As Integer, ByVal Data As String, ByVal List As List(Of DataIndex)) As DataIndex
        'It is possible that they may be several
        Dim S As List(Of DataIndex) = New List(Of DataIndex)
        For Each I As DataIndex In List
            If I.Data = Data Then
                S.Add(I)
            End If
        Next
        If S.Count > 0 Then
            Dim D As Integer = Math.Abs(S.Item(0).Index - DeltaIndex)
            Dim I As DataIndex = S.Item(0)
            For Each D_I As DataIndex In S
                If Math.Abs(D_I.Index - DeltaIndex) < D Then
                    D = Math.Abs(D_I.Index - DeltaIndex)
                    I = D_I
                End If
            Next
            Return I
        End If
        Return New DataIndex(0, Nothing)
    End Function
End Module
