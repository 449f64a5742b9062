''' <summary>The numbered texts that registerUser returns to its caller.</summary>
Public Module messages
    ''' <summary>
    ''' Only IDs 6 to 9 have a text. Any other ID, including 0 or a negative one, returns Nothing,
    ''' so a caller that shows the result must allow for Nothing.
    ''' </summary>
    Public Function getMessage(ByVal messageID As Integer) As String
        Select Case messageID
            Case 6
                Return "You must provide a valid username"
            Case 7
                Return "You must provide a valid password"
            Case 8
                Return "The user was successfully registered"
            Case 9
                Return "The username already exists"
            Case Else
                Return Nothing
        End Select
    End Function
End Module
