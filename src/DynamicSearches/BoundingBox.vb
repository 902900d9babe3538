''' <summary>
''' Holds an axis-aligned rectangle as four doubles that stay at zero until Create sets all of them
''' at once; afterwards they can only be read, through the four read-only properties.
''' </summary>
Public Class BoundingBox
    Private pXMin As Double = 0
    Private pYMin As Double = 0
    Private pXMax As Double = 0
    Private pYMax As Double = 0

    Public Sub Create(XMin As Double, YMin As Double, XMax As Double, YMax As Double)
        pXMin = XMin : pYMin = YMin : pXMax = XMax : pYMax = YMax
    End Sub

    ''' <summary>
    ''' Joins the values in XMin, YMin, XMax, YMax order, so Create(1, 2, 3, 4) gives "1; 2; 3; 4"
    ''' with the default separator.
    ''' </summary>
    Public ReadOnly Property toString(Optional Separator As String = "; ") As String
        Get
            Return XMin & Separator & YMin & Separator & XMax & Separator & YMax
        End Get
    End Property

    Public ReadOnly Property XMin As Double
        Get
            Return pXMin
        End Get
    End Property

    Public ReadOnly Property YMin As Double
        Get
            Return pYMin
        End Get
    End Property

    Public ReadOnly Property XMax As Double
        Get
            Return pXMax
        End Get
    End Property

    Public ReadOnly Property YMax As Double
        Get
            Return pYMax
        End Get
    End Property

End Class
