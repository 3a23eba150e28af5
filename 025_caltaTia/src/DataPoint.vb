''' <summary>
''' Holds one chart point: an integer X value, a Single Y value, a screen location, a set of
''' independent state flags, figure text with its font, and an ordered list of Note objects. The
''' flags are plain stored booleans with no link between them, and only Visible starts True.
''' AddNotes gives each note its Index as it is added, and the find and remove methods scan the list
''' in insertion order, matching either on that Index or on the note's Name. Index is read-only to
''' outside callers and is set through SetIndex from this assembly or from subclasses.
''' </summary>
Public Class DataPoint
    '20130102 	Added: String FigureName; String FigureString;
    Private sngXAxisValue As Integer
    Private intXAxisValue As Integer
    Private sngYAxisValue As Single
    ''' <summary>
    ''' Only SetIndex assigns this, so a new point reads 0 until something sets it.
    ''' </summary>
    Private intIndex As Integer						'20130221 	Modified
    Private bolVisible As Boolean = True
    Private ptLocation As Point
    Private bolSelected As Boolean = False
    Private bolAnnotated As Boolean = False
    Private bolFlagged As Boolean = False
    Private bolExcluded As Boolean = False
    Private bolIsolated As Boolean = False
    Private bolNotWorking As Boolean = False
    Private bolDataBoundry As Boolean = False
    Private strFigureName As String
    Private strFigureString As String
    Private strName As String
    ''' <summary>
    ''' Untyped list of Note objects in insertion order; every lookup and removal below walks it
    ''' from the front, so the cost grows with the note count.
    ''' </summary>
    Private arlNotes As New ArrayList
	Private fontFFigureString As New FontFamily("Arial")						'20130904 	Added
    ''' <summary>
    ''' Each point gets its own default figure font, regular Arial at 8 pixels; FontForFigureString
    ''' can replace it.
    ''' </summary>
    Private fontFigureString As New Font(fontFFigureString, 8, FontStyle.Regular, GraphicsUnit.Pixel)							'20130904 	Added
    Public Property XAxisValue() As Integer                                                                                         '20130221 	Modified
        Get
            Return intXAxisValue
        End Get
        Set(ByVal Value As Integer)
            intXAxisValue = Value
        End Set
    End Property

    Public Property YAxisValue() As Single                                                                                          '20130121 	Modified
        Get
            Return sngYAxisValue
        End Get
        Set(ByVal Value As Single)
            ' The value goes through a string with 15 decimal places and is turned back into a
            ' Single by implicit conversion, which needs Option Strict Off; for 0.5 the string is
            ' ".500000000000000", which reads back as 0.5.
            sngYAxisValue = Format(Value, "#.000000000000000")
        End Set
    End Property

    Public ReadOnly Property Index() As Integer												'20130221 	Modified
        Get
            Return intIndex
        End Get
    End Property

    ''' <summary>
    ''' Write-only and Protected Friend, so code outside the assembly and its subclasses can read
    ''' Index but never change it.
    ''' </summary>
    Protected Friend WriteOnly Property SetIndex() As Integer												'20130221 	Modified
        Set(ByVal Value As Integer)
            intIndex = Value
        End Set
    End Property

    Public Property Location() As Point
        Get
            Return ptLocation
        End Get
        Set(ByVal Value As Point)
            ptLocation = Value
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return bolVisible
        End Get
        Set(ByVal Value As Boolean)
            bolVisible = Value
        End Set
    End Property
    Public Property Selected() As Boolean
        Get
            Return bolSelected
        End Get
        Set(ByVal Value As Boolean)
            bolSelected = Value
        End Set
    End Property
    Public Property Annotated() As Boolean
        Get
            Return bolAnnotated
        End Get
        Set(ByVal Value As Boolean)
            bolAnnotated = Value
        End Set
    End Property

    Public Property Excluded() As Boolean
        Get
            Return bolExcluded
        End Get
        Set(ByVal Value As Boolean)
            bolExcluded = Value
        End Set
    End Property

    Public Property Isolated() As Boolean
        Get
            Return bolIsolated
        End Get
        Set(ByVal Value As Boolean)
            bolIsolated = Value
        End Set
    End Property

    Public Property Flagged() As Boolean
        Get
            Return bolFlagged
        End Get
        Set(ByVal Value As Boolean)
            bolFlagged = Value
        End Set
    End Property

    Public Property NotWorking() As Boolean
        Get
            Return bolNotWorking
        End Get
        Set(ByVal Value As Boolean)
            bolNotWorking = Value
        End Set
    End Property

    Public Property DataBoundary() As Boolean
        Get
            Return bolDataBoundry
        End Get
        Set(ByVal Value As Boolean)
            bolDataBoundry = Value
        End Set
    End Property

    Public Property FigureName() As String														'20130221 	Modified							
        Get
            Return strFigureName
        End Get
        Set(ByVal Value As String)
            strFigureName = Value
        End Set
    End Property

    Public Property FigureString() As String														'20130221 	Modified							
        Get
            Return strFigureString
        End Get
        Set(ByVal Value As String)
            strFigureString = Value
        End Set
    End Property

    Public Property Name() As String                                                                                        '20130102 	Added
        Get
            Return strName
        End Get
        Set(ByVal Value As String)
            strName = Value
        End Set
    End Property
    Public Property FontForFigureString() As Font																'20130904 	Added							
        Get
            Return fontFigureString
        End Get
        Set(ByVal Value As Font)
            fontFigureString = Value
        End Set
    End Property

    Public Sub AddNotes(ByVal InputNote As Note)                                                                            '20130102 	Added
        ' Indices start at 1 and follow the current count, not the highest index used: after
        ' adding notes 1, 2 and 3 and removing note 1, the count is 2, so the next note also gets
        ' Index 3.
        InputNote.Index = arlNotes.Count + 1
        arlNotes.Add(InputNote)
    End Sub

    ''' <summary>
    ''' Scans in insertion order and returns the first note whose Index matches, so with repeated
    ''' indices the earlier note wins.
    ''' With no match the last note comes back; the callers count from 0, so index 0 reads the last note.
    ''' </summary>
    Public Function FindNote(ByVal Index As Integer) As Note                                                                        '20130102 	Added
        Dim objNote As Note
        Dim intPos As Integer
        For intPos = 0 To arlNotes.Count - 1
            objNote = arlNotes(intPos)
            If objNote.Index = Index Then
                Return objNote
            End If
        Next
        ' On an empty list the loop never runs and objNote is still Nothing, so Nothing comes
        ' back.
        Return objNote
    End Function

    ''' <summary>
    ''' Unlike the Index overload, a miss here returns Nothing; with repeated names the earliest
    ''' note wins.
    ''' </summary>
    Public Function FindNote(ByVal Name As String) As Note                                                                  '20130102 	Added
        Dim objNote As Note
        Dim intPos As Integer
        For intPos = 0 To arlNotes.Count - 1
            objNote = arlNotes(intPos)
            If objNote.Name = Name Then
                Return objNote
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' After clearing, the next AddNotes starts again at Index 1.
    ''' </summary>
    Public Sub RemoveAllNotes()                                                                                             '20130102 	Added
        arlNotes.Clear()
    End Sub

    Public Function RemoveNote(ByVal Index As Integer) As Boolean                                                           '20130121 	Modified	
        Dim objNote As Note
        Dim intPos As Integer
        For intPos = 0 To arlNotes.Count - 1
            objNote = arlNotes(intPos)
            If objNote.Index = Index Then
                ' Returning straight after RemoveAt stops the loop, whose bound was fixed at the
                ' old count, from reading past the shortened list; only the first match goes, and
                ' the remaining notes keep their Index values, so gaps stay.
                arlNotes.RemoveAt(intPos)
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Removes only the first note whose Name matches, and returns False when none does.
    ''' </summary>
    Public Function RemoveNote(ByVal Name As String) As Boolean                                                     '20130102 	Added
        Dim objNote As Note
        Dim intPos As Integer
        For intPos = 0 To arlNotes.Count - 1
            objNote = arlNotes(intPos)
            If objNote.Name = Name Then
                arlNotes.RemoveAt(intPos)
                Return True
            End If
        Next
        Return False
    End Function

    Public Function NoteCount() As Integer                                                                                  '20130102 	Added
        Return arlNotes.Count
    End Function
End Class
