''' <summary>
''' Exports models through clsUDTIDF4 and reads the files back. Every component has a shape and
''' every pin an extrusion, so no export reaches the message box of WriteComponent_Part.
''' </summary>
Public Class clsUDTIDF4Tests
    ''' <summary>
    ''' Writes the model to a temporary file, asserts that the export reported success, and returns
    ''' the file's lines trimmed so the checks ignore indentation; the file is deleted before
    ''' returning.
    ''' </summary>
    Private Shared Function Export(ByVal objRevisions As clsECADRevisions, Optional ByVal Units As Integer = 0) As String()
        ' ExportUnits lives in a shared instance, so each export sets it and no value left by an
        ' earlier test carries over.
        clsOptions.Instance.ExportUnits = Units
        ' A culture with a decimal comma: the file must still hold decimal points.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Dim FileName As String = Path.GetTempFileName()
        Assert.True(New clsUDTIDF4().UDTtoIDF4file(objRevisions, FileName))
        Dim Lines As String() = File.ReadAllLines(FileName).Select(Function(l) l.Trim()).ToArray()
        File.Delete(FileName)
        Return Lines
    End Function

    ''' <summary>
    ''' The number of lines that start with the keyword, as the blocks of the file do.
    ''' </summary>
    Private Shared Function Blocks(ByVal Lines As String(), ByVal ParamArray Keywords As String()) As Integer()
        ' Only the first word before a space or tab is compared, so Pin matches a Pin block but
        ' not a Pin_ID line; the result holds one count per keyword, in the order given.
        Return Keywords.Select(Function(k) Lines.Where(Function(l) l.Split({" "c, vbTab(0)})(0) = k).Count()).ToArray()
    End Function

    ''' <summary>
    ''' Four segments run from corner to corner, each ending where the next starts; Mod 8 wraps the
    ''' last one, from (0, Size) back to (0, 0). The height, zMax, equals the side.
    ''' </summary>
    Private Shared Function Square(ByVal Size As Double, Optional ByVal ExtrudeType As clsExtrusion.enmExtrudeType = clsExtrusion.enmExtrudeType.Outline) As clsExtrusion
        Dim objExtrusion As New clsExtrusion With {.ExtrudeType = ExtrudeType, .zMax = Size}
        Dim Corners As Double() = {0, 0, Size, 0, Size, Size, 0, Size}
        For i As Integer = 0 To 3
            objExtrusion.LineSegments.Add(New clsLineSegment With {.x1 = Corners(2 * i), .y1 = Corners(2 * i + 1), .x2 = Corners((2 * i + 2) Mod 8), .y2 = Corners((2 * i + 3) Mod 8)})
        Next
        Return objExtrusion
    End Function

    ''' <summary>
    ''' One arc of 360 degrees carrying only a Diameter, with no position and no height.
    ''' </summary>
    Private Shared Function Circle(ByVal Diameter As Double, Optional ByVal ExtrudeType As clsExtrusion.enmExtrudeType = clsExtrusion.enmExtrudeType.Outline) As clsExtrusion
        Dim objExtrusion As New clsExtrusion With {.ExtrudeType = ExtrudeType}
        objExtrusion.LineSegments.Add(New clsLineSegment With {.segType = clsLineSegment.enumsegType.CircularArc, .Diameter = Diameter, .IncludeAngle = 360})
        Return objExtrusion
    End Function

    ''' <summary>
    ''' Returns the item it was given, so a feature can be built, shaped and added to a list in one
    ''' expression.
    ''' </summary>
    Private Shared Function WithShape(Of T As clsBaseComponent)(ByVal objItem As T, ByVal objExtrusion As clsExtrusion) As T
        objItem.Shape.Extrusions.Add(objExtrusion)
        Return objItem
    End Function

    ''' <summary>
    ''' A board with a 101.6 mm square outline and nothing else.
    ''' </summary>
    Private Shared Function BoardModel() As clsECADRevisions
        ' The board has no instances or components, so this model by itself exports without an
        ' Assemblies section.
        Dim objRevisions As New clsECADRevisions With {.Comment = "rev A"}
        objRevisions.objECAD.OwnerName = "Owner"
        objRevisions.objECAD.Boards.Add(New clsBoard With {.Name = "Main"})
        objRevisions.objECAD.Boards(0).Shape.Extrusions.Add(Square(101.6))
        Return objRevisions
    End Function

    ''' <summary>
    ''' The board with a cutout and one feature of each other kind, an electrical part R with two
    ''' instances and two pins, and a mechanical part with one instance and a pin.
    ''' </summary>
    Private Shared Function NewModel() As clsECADRevisions
        Dim objRevisions As clsECADRevisions = BoardModel()
        Dim objBoard As clsBoard = objRevisions.objECAD.Boards(0)
        ' The board instance, whose PartNumber is expected back as Part_Number ("PCB-1").
        objBoard.Instances.Add(New clsInstance With {.PartNumber = "PCB-1"})
        ' A Hole-type extrusion after the outline, written as the single Cutout that the sections
        ' test counts.
        objBoard.Shape.Extrusions.Add(Circle(4, clsExtrusion.enmExtrudeType.Hole))
        objBoard.Notes.Add(New clsNote With {.Text = "Board note, rev A", .Height = 2})
        objBoard.CompKeepIns.Add(WithShape(New clsKeepout, Square(10)))
        objBoard.RouteKeepOuts.Add(WithShape(New clsKeepout, Square(10)))
        objBoard.Pads.Add(WithShape(New clsPad, Circle(2)))
        objBoard.FilledAreas.Add(WithShape(New clsFilledArea, Square(10)))
        objBoard.Traces.Add(WithShape(New clsTrace, Square(10)))
        ' A custom name containing a space, expected back as Properties (Custom_Name ("MH 1")).
        objBoard.NonPlatedHoles.Add(WithShape(New clsHole With {.customName = "MH 1"}, Circle(4)))
        objBoard.PlatedHoles.Add(WithShape(New clsHole, Circle(4)))
        Dim objPart As clsComponent = WithShape(New clsComponent With {.Name = "R", .PartNumber = "R-10K"}, Square(2))
        For Each RefDes As String In {"R1", "R2"}
            ' 50.8 and 25.4 mm are exactly 2 and 1 inch, which the units test relies on.
            objPart.Instances.Add(New clsInstance With {.RefDes = RefDes, .Xpos = 50.8, .Ypos = 25.4, .Rotation = 90, .OnTop = True})
        Next
        ' This pin has no name and is expected as Pin 1, while the next pin's Name B is written as
        ' it stands.
        objPart.Pins.Add(WithShape(New clsPin, Square(1)))
        objPart.Pins.Add(WithShape(New clsPin With {.Name = "B", .PinType = clsPin.enmPinType.Thru}, Square(1)))
        Dim objBracket As clsComponent = WithShape(New clsComponent With {.Name = "Bracket", .Type = clsBaseComponent.ComponentType.Mechanical}, Square(5))
        objBracket.Instances.Add(New clsInstance With {.RefDes = "M1"})
        ' A pin of a mechanical part, which the pins test expects to find in no Pin block.
        objBracket.Pins.Add(WithShape(New clsPin, Square(1)))
        objBoard.Components.AddRange({objPart, objBracket})
        Return objRevisions
    End Function

    <Fact>
    Public Sub ExportsEverySectionFromTheModel()
        Dim objRevisions As clsECADRevisions = NewModel()
        ' With the name cleared, Part_Name ("Board_Part") is expected on two lines.
        objRevisions.objECAD.Boards(0).Name = ""
        Dim Lines As String() = Export(objRevisions)
        Assert.Equal(2, Lines.Count(Function(l) l = "Part_Name (""Board_Part""),"))
        ' The line at index 6 must carry the creation time in the pattern dddd/dd/dd.dd:dd:dd.
        Assert.Matches("^Creation_Date_Time \(""\d{4}/\d\d/\d\d\.\d\d:\d\d:\d\d""\),$", Lines(6))
        For Each Expected As String In {"Text_String (""Board note, rev A""),", "Properties (Custom_Name (""MH 1"")),", "Elec_Part_Defs (1),", "Elec_Part_Insts (2),", "Mech_Part_Defs (1),", "Mech_Part_Insts (1),", "Board_Part_Defs (1),", "Owner_Name (""Owner""),", "Default_Units (""MM""),", "Notes(""rev A"")", "Comp_Part", "Part_Number (""PCB-1""),", "Refdes (""R2""),", "Properties (Part_Number (""R-10K"")),"}
            Assert.Contains(Expected, Lines)
        Next
        ' Each count is the number of lines opening that block; for instance the 2 Hole blocks
        ' come from the one plated and the one non-plated hole.
        Assert.Equal({1, 3, 1, 3, 1, 1, 1, 1, 1, 1, 1, 2, 1, 1},
                     Blocks(Lines, "Assemblies", "Electrical_Part_Instance", "Parts", "Extrusion", "Cutout", "Annotation", "Keepin", "Keepout", "Pad", "Filled_Area", "Trace", "Hole", "Electrical_Part", "Mechanical_Part"))
    End Sub

    <Theory>
    <InlineData(0, "MM", "50.8, 25.4")>
    <InlineData(1, "INCH", "2, 1")>
    Public Sub DividesLengthsButNotRotationsInInches(ByVal Units As Integer, ByVal UnitsName As String, ByVal Location As String)
        ' Units 1 divides lengths by 25.4, so 50.8, 25.4 becomes 2, 1, while the rotation of 90
        ' degrees is written unchanged in both units.
        Dim Lines As String() = Export(NewModel(), Units)
        Assert.Contains("Default_Units (""" + UnitsName + """),", Lines)
        Assert.Contains("XY_Loc (" + Location + "),", Lines)
        Assert.Contains("Rotation (90),", Lines)
    End Sub

    <Fact>
    Public Sub SkipsFilteredOutFeaturesAndComponents()
        Dim objRevisions As clsECADRevisions = NewModel()
        Dim objBoard As clsBoard = objRevisions.objECAD.Boards(0)
        Dim Items As New List(Of clsBaseComponent)
        Items.AddRange(objBoard.CompKeepIns.Concat(objBoard.RouteKeepOuts))
        Items.AddRange(objBoard.Pads)
        Items.AddRange(objBoard.FilledAreas)
        Items.AddRange(objBoard.Traces)
        Items.AddRange(objBoard.NonPlatedHoles.Concat(objBoard.PlatedHoles))
        Items.ForEach(Sub(objItem) objItem.IsFilteredOut = True)
        ' Extrusions(1) is the Hole extrusion added by NewModel, so filtering it removes the
        ' Cutout block.
        objBoard.Shape.Extrusions(1).IsFilteredOut = True
        objBoard.Notes(0).IsFilteredOut = True
        ' With only part R filtered out, the bracket keeps Comp_Part in the file; filtering the
        ' bracket too removes it.
        objBoard.Components(0).IsFilteredOut = True
        Dim Lines As String() = Export(objRevisions)
        Assert.Equal({0, 0, 0, 0, 0, 0, 0, 0}, Blocks(Lines, "Cutout", "Annotation", "Keepin", "Keepout", "Pad", "Filled_Area", "Trace", "Hole"))
        Assert.Contains("Comp_Part", Lines)
        objBoard.Components(1).IsFilteredOut = True
        Assert.DoesNotContain("Comp_Part", Export(objRevisions))
    End Sub

    <Fact>
    Public Sub SkipsAssembliesWithoutComponents()
        Dim Lines As String() = Export(BoardModel())
        ' A board without components gets no Assemblies section, yet its Board_Part is still
        ' written.
        Assert.DoesNotContain("Assemblies", Lines)
        Assert.Contains("Board_Part", Lines)
    End Sub

    <Fact>
    Public Sub WritesOutlineAndOnlyHoleExtrusionsAsCutouts()
        Dim objRevisions As clsECADRevisions = BoardModel()
        ' Only extrusion 0 becomes the Extrusion and only Hole-type extrusions become cutouts, so
        ' Square(10) is dropped: 1 Extrusion, 2 Cutouts, one Circle for the 50.8 mm hole and two
        ' Polycurve_Area blocks for the 101.6 and 20 mm squares.
        objRevisions.objECAD.Boards(0).Shape.Extrusions.AddRange({Circle(50.8, clsExtrusion.enmExtrudeType.Hole), Square(10), Square(20, clsExtrusion.enmExtrudeType.Hole)})
        Dim Lines As String() = Export(objRevisions)
        Assert.Equal({1, 2, 1, 2}, Blocks(Lines, "Extrusion", "Cutout", "Circle", "Polycurve_Area"))
        ' The diameter of 50.8 is halved to a radius of 25.4.
        Assert.Contains("Radius (25.4),", Lines)
        ' The five vertices of the outline are the four corners of Square(101.6) and its start
        ' repeated to close it.
        Assert.Equal({"0, 0, 0.0,", "101.6, 0, 0,", "101.6, 101.6, 0,", "0, 101.6, 0,", "0, 0, 0"}, Lines.SkipWhile(Function(l) l <> "Vertices").Skip(2).Take(5))
    End Sub

    <Fact>
    Public Sub WritesTypesOfKeepoutsPadsAndHoles()
        Dim objRevisions As clsECADRevisions = BoardModel()
        Dim objBoard As clsBoard = objRevisions.objECAD.Boards(0)
        ' The silkscreen keep-outs are added Top, Bottom, All, and their Types are expected in
        ' that order.
        For Each Layer As clsKeepout.RoutingLayers In {clsKeepout.RoutingLayers.Top, clsKeepout.RoutingLayers.Bottom, clsKeepout.RoutingLayers.All}
            objBoard.SilkKeepOuts.Add(WithShape(New clsKeepout With {.RoutingLayerType = Layer}, Square(1)))
        Next
        ' One pad of each PadType in enum order, with Connector_PinTab expected as Connector.
        For Each PadType As clsPad.enmPadType In [Enum].GetValues(GetType(clsPad.enmPadType))
            objBoard.Pads.Add(WithShape(New clsPad With {.PadType = PadType}, Square(1)))
        Next
        objBoard.PlatedHoles.Add(WithShape(New clsHole, Circle(1)))
        objBoard.NonPlatedHoles.Add(WithShape(New clsHole, Circle(1)))
        Dim Lines As String() = Export(objRevisions)
        Assert.Equal(2, Lines.Count(Function(l) l = "Rotation (0.0),"))
        Dim Types As String() = Lines.Where(Function(l) l.StartsWith("Type (")).Select(Function(l) l.Split(""""c)(1)).ToArray()
        ' The last two types come from the two holes, Tooling and Thru_Pin.
        Assert.Equal({"Unspecified", "Silkscreen_Top", "Silkscreen_Bottom", "Silkscreen_All", "Unspecified", "Bondwire", "Connector", "Pin", "Test", "Via", "Tooling", "Thru_Pin"}, Types)
    End Sub

    <Fact>
    Public Sub WritesPinsOfElectricalPartsOnly()
        Dim Lines As String() = Export(NewModel())
        Dim Parts As String() = Lines.SkipWhile(Function(l) l <> "Electrical_Part").ToArray()
        ' From the Electrical_Part block on, one Shape and two Pin blocks serve part R, and the
        ' mechanical part has one Mnt_Shape and no Pin block of its own.
        Assert.Equal({1, 2, 1, 1}, Blocks(Parts, "Shape", "Pin", "Mechanical_Part", "Mnt_Shape"))
        Assert.StartsWith("),", Parts.TakeWhile(Function(l) Not l.StartsWith("Properties")).Last())
        ' Pin_ID and Type of each pin in order: the unnamed, untyped pin becomes Pin 1 and
        ' Unspecified, and pin B keeps its name and Thru.
        Assert.Equal({"Pin_ID (""Pin 1""),", "Type (""Unspecified""),", "Pin_ID (""B""),", "Type (""Thru""),"}, Parts.SkipWhile(Function(l) l <> "Pins").TakeWhile(Function(l) Not l.StartsWith("Properties")).Where(Function(l) l.StartsWith("Pin_ID") Or l.StartsWith("Type")))
        ' After the first Refdes line, R1 and R2 are written as set, while the mechanical instance
        ' M1 is expected as Unassigned.
        Assert.Equal({"R1", "R2", "Unassigned"}, Lines.Where(Function(l) l.StartsWith("Refdes")).Skip(1).Select(Function(l) l.Split(""""c)(1)))
    End Sub

    <Fact>
    Public Sub ReusesStoredIDsAndGeneratesMissingOnes()
        Dim objRevisions As clsECADRevisions = NewModel()
        Dim objBoard As clsBoard = objRevisions.objECAD.Boards(0)
        objBoard.ID = "B7"
        objBoard.Instances(0).ID = "I7"
        objBoard.Shape.Extrusions(0).Identifier = "X7"
        objBoard.Components(0).ID = "C7"
        objBoard.Components(0).Pins(0).ID = "P7"
        ' Splitting on both parentheses leaves the value of each Entity_ID line.
        Dim IDs As String() = Export(objRevisions).Where(Function(l) l.StartsWith("Entity_ID (")).Select(Function(l) l.Split("()".ToCharArray())(1)).ToArray()
        ' The first Entity_ID is generated and numbered from 1001.
        Assert.Equal("#1001", IDs(0))
        Assert.Equal(IDs.Length, IDs.Distinct().Count())
        ' Each stored ID is written unchanged, with the board instance's coming before the
        ' board's.
        Assert.Equal({"I7", "B7", "X7", "C7", "P7"}, IDs.Where(Function(ID) Not ID.StartsWith("#")))
    End Sub
End Class
