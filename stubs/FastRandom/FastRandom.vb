' Replacement for outside code: SharpNeatLib.Maths.FastRandom, which QUALARA/cls_Data.vb calls and
' no package serves. A seeded xorshift generator (shifts and exclusive-ors on a 64-bit state) with
' only the members the files call: New(seed) and NextDouble. The same seed gives the same sequence.
Namespace SharpNeatLib.Maths
    Public Class FastRandom
        Private State As ULong

        Public Sub New(ByVal Seed As Integer)
            ' The seed's 32 bits, mixed with a fixed odd pattern so that no seed leaves the state 0,
            ' then stirred so that near seeds start far apart.
            State = CULng(CLng(Seed) And &HFFFFFFFFL) Xor &H9E3779B97F4A7C15UL
            For i As Integer = 1 To 8
                NextState()
            Next
        End Sub

        Private Function NextState() As ULong
            State = State Xor (State << 13)
            State = State Xor (State >> 7)
            State = State Xor (State << 17)
            Return State
        End Function

        ''' <summary>
        ''' A double in [0, 1): the top 53 bits of the next state over 2^53.
        ''' </summary>
        Public Function NextDouble() As Double
            Return (NextState() >> 11) * (1.0R / 9007199254740992.0R)
        End Function
    End Class
End Namespace
