''' <summary>
''' A board: its outline and features, and the components placed on it. Instances(0) is the
''' board instance, read when the board has components. Keep-ins are held as clsKeepout.
''' </summary>
Public Class clsBoard
    ''' <summary>
    ''' A set ID is written as the board's Entity_ID, and when it is empty the export generates one,
    ''' as the ID test checks.
    ''' </summary>
    Public ID As String = ""
    Public Name As String = ""
    Public Shape As New clsShape
    Public Instances As New List(Of clsInstance)
    Public Components As New List(Of clsComponent)
    Public Notes As New List(Of clsNote)
    ''' <summary>
    ''' Keep-ins reuse the clsKeepout type of the keep-outs, so the list an area sits in, not a
    ''' field of it, tells a keep-in from a keep-out.
    ''' </summary>
    Public CompKeepIns As New List(Of clsKeepout)
    Public RouteKeepIns As New List(Of clsKeepout)
    Public RouteKeepOuts As New List(Of clsKeepout)
    Public CompKeepOuts As New List(Of clsKeepout)
    Public ViaKeepOuts As New List(Of clsKeepout)
    Public TraceKeepOuts As New List(Of clsKeepout)
    Public TestPKeepOuts As New List(Of clsKeepout)
    Public SilkKeepOuts As New List(Of clsKeepout)
    Public SoldermaskKeepOuts As New List(Of clsKeepout)
    Public HoleKeepOuts As New List(Of clsKeepout)
    Public Pads As New List(Of clsPad)
    Public FilledAreas As New List(Of clsFilledArea)
    Public Traces As New List(Of clsTrace)
    ''' <summary>
    ''' Plated and non-plated holes are kept in separate lists, and the list a hole is in, not a
    ''' field of clsHole, decides which kind it is.
    ''' </summary>
    Public NonPlatedHoles As New List(Of clsHole)
    Public PlatedHoles As New List(Of clsHole)

    ''' <summary>
    ''' Each count property reads Count of its list on every call, so it stays equal to the list
    ''' after any Add or Remove and stores nothing itself.
    ''' </summary>
    Public ReadOnly Property nComponents() As Integer
        Get
            Return Components.Count
        End Get
    End Property

    Public ReadOnly Property nNotes() As Integer
        Get
            Return Notes.Count
        End Get
    End Property

    Public ReadOnly Property nCompKeepIns() As Integer
        Get
            Return CompKeepIns.Count
        End Get
    End Property

    Public ReadOnly Property nRouteKeepIns() As Integer
        Get
            Return RouteKeepIns.Count
        End Get
    End Property

    Public ReadOnly Property nRouteKeepOuts() As Integer
        Get
            Return RouteKeepOuts.Count
        End Get
    End Property

    Public ReadOnly Property nCompKeepOuts() As Integer
        Get
            Return CompKeepOuts.Count
        End Get
    End Property

    Public ReadOnly Property nViaKeepOuts() As Integer
        Get
            Return ViaKeepOuts.Count
        End Get
    End Property

    Public ReadOnly Property nTraceKeepOuts() As Integer
        Get
            Return TraceKeepOuts.Count
        End Get
    End Property

    Public ReadOnly Property nTestPKeepOuts() As Integer
        Get
            Return TestPKeepOuts.Count
        End Get
    End Property

    Public ReadOnly Property nSilkKeepOuts() As Integer
        Get
            Return SilkKeepOuts.Count
        End Get
    End Property

    Public ReadOnly Property nSoldermaskKeepOuts() As Integer
        Get
            Return SoldermaskKeepOuts.Count
        End Get
    End Property

    Public ReadOnly Property nHoleKeepOuts() As Integer
        Get
            Return HoleKeepOuts.Count
        End Get
    End Property

    Public ReadOnly Property nPads() As Integer
        Get
            Return Pads.Count
        End Get
    End Property

    Public ReadOnly Property nFilledAreas() As Integer
        Get
            Return FilledAreas.Count
        End Get
    End Property

    Public ReadOnly Property nTraces() As Integer
        Get
            Return Traces.Count
        End Get
    End Property

    Public ReadOnly Property nNonPlatedHoles() As Integer
        Get
            Return NonPlatedHoles.Count
        End Get
    End Property

    Public ReadOnly Property nPlatedHoles() As Integer
        Get
            Return PlatedHoles.Count
        End Get
    End Property

    ''' <summary>
    ''' A component whose Type was never set holds the enum's first value, Electrical, and is
    ''' counted here; in the test model the part R counts and the bracket does not, giving 1.
    ''' </summary>
    Public ReadOnly Property nElecComponents() As Integer
        Get
            Return Components.Where(Function(c) c.Type = clsBaseComponent.ComponentType.Electrical).Count()
        End Get
    End Property

    ''' <summary>
    ''' Electrical and Mechanical are the only two values, so this count and nElecComponents add up
    ''' to nComponents.
    ''' </summary>
    Public ReadOnly Property nMechComponents() As Integer
        Get
            Return Components.Where(Function(c) c.Type = clsBaseComponent.ComponentType.Mechanical).Count()
        End Get
    End Property

    ''' <summary>
    ''' Filtered-out components still count in nComponents, nElecComponents and nMechComponents;
    ''' this count is taken across both types.
    ''' </summary>
    Public ReadOnly Property nFilteredComponents() As Integer
        Get
            Return Components.Where(Function(c) c.IsFilteredOut).Count()
        End Get
    End Property

    ''' <summary>
    ''' The number of instances of the mechanical components, the electrical ones, or both.
    ''' Reserved is not read.
    ''' </summary>
    Public Function nComponentInstancesOfType(ByVal Mechanical As Boolean, ByVal Electrical As Boolean, ByVal Reserved As Integer) As Integer
        ' Each component of a selected type adds its nInstances to the sum; with a part R of 2
        ' instances and a mechanical bracket of 1, Electrical only gives 2, Mechanical only 1,
        ' both 3 and neither 0. Filtered-out components are not excluded.
        Return Components.Where(Function(c) (Mechanical AndAlso c.Type = clsBaseComponent.ComponentType.Mechanical) OrElse (Electrical AndAlso c.Type = clsBaseComponent.ComponentType.Electrical)).Sum(Function(c) c.nInstances)
    End Function
End Class
