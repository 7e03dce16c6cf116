' Holds a motion's ID, name and loop flag; ToString pads the ID to five characters.
Namespace SubSystem
    Public Class Motion
        Public ID As String
        Public Name As String
        Public LoopFlag As Byte

        Public Overrides Function ToString() As String
            Return ID.PadRight(5) & Name
        End Function
    End Class
End Namespace
