''' <summary>
''' Fills a small board model and exports it as an IDF 4.0 file:
''' IDF4Example.exe FileName [MM|INCH]
''' </summary>
Module Program
    Function Main(ByVal Args As String()) As Integer
        If Args.Length = 0 Then
            Console.WriteLine("usage: IDF4Example.exe FileName [MM|INCH]")
            Return 1
        End If
        clsOptions.Instance.ExportUnits = If(Args.Length > 1 AndAlso Args(1).ToUpper() = "INCH", 1, 0)

        Dim objRevisions As New clsECADRevisions With {.Comment = "Example board"}
        objRevisions.objECAD.OwnerName = "Example"
        Dim objBoard As New clsBoard With {.Name = "ExampleBoard"}
        objRevisions.objECAD.Boards.Add(objBoard)
        objBoard.Instances.Add(New clsInstance With {.PartNumber = "PCB-001"})
        ' A 100 x 80 mm outline, 1.6 mm thick.
        objBoard.Shape.Extrusions.Add(Outline(1.6, 0, 0, 100, 0, 100, 80, 0, 80))

        ' A 3.2 mm mounting hole near a corner, and a round test pad.
        Dim objHole As New clsHole With {.Xpos = 5, .Ypos = 5, .customName = "MH1"}
        objHole.Shape.Extrusions.Add(Round(3.2))
        objBoard.NonPlatedHoles.Add(objHole)
        Dim objPad As New clsPad With {.Name = "GND", .PadType = clsPad.enmPadType.Test, .IsTestpoint = True}
        objPad.Shape.Xpos = 90
        objPad.Shape.Ypos = 10
        objPad.Shape.Extrusions.Add(Round(1.5))
        objBoard.Pads.Add(objPad)

        ' A two-pin resistor, placed twice. Each pin stands at the start of its first segment.
        Dim objResistor As New clsComponent With {.Name = "R0603", .PartNumber = "RES-10K"}
        objResistor.Shape.Extrusions.Add(Outline(0.5, 0, 0, 1.6, 0, 1.6, 0.8, 0, 0.8))
        For Each X As Double In {0.2, 1.4}
            Dim objPin As New clsPin With {.PinType = clsPin.enmPinType.Surface}
            objPin.Shape.Extrusions.Add(Outline(0, X, 0.4, X, 0.4))
            objResistor.Pins.Add(objPin)
        Next
        objResistor.Instances.Add(New clsInstance With {.RefDes = "R1", .PartNumber = "RES-10K", .Xpos = 20, .Ypos = 20, .OnTop = True})
        objResistor.Instances.Add(New clsInstance With {.RefDes = "R2", .PartNumber = "RES-10K", .Xpos = 30, .Ypos = 20, .Rotation = 90, .OnTop = True})
        objBoard.Components.Add(objResistor)

        ' A mechanical bracket on the bottom side.
        Dim objBracket As New clsComponent With {.Name = "Bracket", .PartNumber = "BRK-1", .Type = clsBaseComponent.ComponentType.Mechanical}
        objBracket.Shape.Extrusions.Add(Outline(10, 0, 0, 20, 0, 20, 5, 0, 5))
        objBracket.Instances.Add(New clsInstance With {.RefDes = "M1", .PartNumber = "BRK-1", .Xpos = 40, .Ypos = 70})
        objBoard.Components.Add(objBracket)

        If New clsUDTIDF4().UDTtoIDF4file(objRevisions, Args(0)) Then
            Console.WriteLine("Wrote " + Path.GetFullPath(Args(0)))
        End If
        Return 0
    End Function

    ''' <summary>
    ''' A closed outline through the points x, y, ..., in millimetres, extruded to Height.
    ''' </summary>
    Private Function Outline(ByVal Height As Double, ByVal ParamArray XY As Double()) As clsExtrusion
        Dim objExtrusion As New clsExtrusion With {.zMax = Height}
        Dim nPoints As Integer = XY.Length \ 2
        For i As Integer = 0 To nPoints - 1
            Dim j As Integer = (i + 1) Mod nPoints
            objExtrusion.LineSegments.Add(New clsLineSegment With {.x1 = XY(2 * i), .y1 = XY(2 * i + 1), .x2 = XY(2 * j), .y2 = XY(2 * j + 1)})
        Next
        Return objExtrusion
    End Function

    ''' <summary>
    ''' A full circle of the given diameter, one arc segment.
    ''' </summary>
    Private Function Round(ByVal Diameter As Double) As clsExtrusion
        Dim objExtrusion As New clsExtrusion
        objExtrusion.LineSegments.Add(New clsLineSegment With {.segType = clsLineSegment.enumsegType.CircularArc, .Diameter = Diameter, .IncludeAngle = 360})
        Return objExtrusion
    End Function
End Module
