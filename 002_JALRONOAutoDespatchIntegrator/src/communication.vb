''' <summary>
''' Holds one status reply message. The parameterless constructor leaves category and status as
''' Nothing.
''' </summary>
Public Class communication

    Private commCategory As String = Nothing
    Private stat As String = Nothing
    ''' <summary>
    ''' The default is a one-element array holding Nothing, not an empty array, so values.Length is
    ''' 1 until it is assigned.
    ''' </summary>
    Private commValues As String() = {Nothing}

    ''' <summary>
    ''' Initialize a new status reply message with empty values
    ''' </summary>
    Public Sub New()
        End Sub
        ''' <summary>
        ''' Initialize a new status reply message
        ''' </summary>
        ''' <param name="comm_Category">Category description of the communication</param>
        ''' <param name="category_status">Status level for communication</param>
        ''' <param name="comm_Values">Array of values for the communication</param>
        Public Sub New(ByVal comm_Category As String, ByVal category_status As String, ByVal comm_Values As String())
            commCategory = comm_Category
            ' The caller's array is stored, not copied, so later changes to its elements show up
            ' in this message.
            commValues = comm_Values
            stat = category_status
        End Sub

        ''' <summary>
        ''' Gets or Sets the category of the communication
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>Category of the communication</returns>
        Public Property category() As String
            Get
                Return commCategory
            End Get
            Set(ByVal value As String)
                commCategory = value
            End Set

        End Property

        ''' <summary>
        ''' Gets or Sets the status of the communication
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>Status of the communication</returns>
        Public Property status() As String
            Get
                Return stat
            End Get
            Set(ByVal value As String)
                stat = value
            End Set

        End Property

        ''' <summary>
        ''' Gets or Sets the array of command values
        ''' </summary>
        ''' <value>String()</value>
        ''' <returns>String()</returns>
        Public Property values() As String()
            Get
                ' This returns the stored array itself, so a caller that edits its elements edits
                ' this message.
                Return commValues
            End Get
            Set(ByVal value As String())
                commValues = value
            End Set

        End Property

    End Class
