''' <summary> 
''' This is an ugly class that I really don't like.
''' The idea was that in the Tordeza versions, when creating a new item, you could specify the named selection inline, making
''' the choice new named selection, and the option to allow creating a new one. It cannot be extended beyond it's very narrow use.
''' </summary>
''' <remarks>This is not a generic class - it is specific to Tordeza.</remarks>
Friend Class NamedSelectionProvider

    Private NamedSelections As NamedSelectionCollection
    Private NamedSelection As INamedSelection

    'This is the default constructor for the "none" option.
    Public Sub New()
    End Sub

    'This is the existing option
    Public Sub New(ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
    End Sub

    'This is the option to create a new named selection from the current selection.
    Public Sub New(ByVal namedSelections As NamedSelectionCollection)
        Me.NamedSelections = namedSelections
    End Sub


    ''' <summary>
    ''' The create option adds a new item to the collection on every call, named from "" and made
    ''' unique by Rename.
    ''' </summary>
    Public Function GetIt() As INamedSelection
        If NamedSelection IsNot Nothing Then
            Return NamedSelection
        ElseIf NamedSelections IsNot Nothing Then
            'a kludge for checking specific named selection tpes
            Return NamedSelections.CreateFromCurrent("")
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' This text is what the combo box shows for each entry.
    ''' </summary>
    Public Overrides Function ToString() As String
        If NamedSelection IsNot Nothing Then
            Return NamedSelection.Name
        ElseIf NamedSelections IsNot Nothing Then
            Return "Create from current selection"
        Else
            Return "<none>"
        End If
    End Function
End Class
