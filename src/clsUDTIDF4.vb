' Writes the first board of a revision set to an IDF 4.0 text file. UDTtoIDF4file opens the writer
' and writes a banner, then the header. When the board has components it writes an Assemblies
' section, and it always ends with a Parts section holding the board part and one part per
' component. Each Write routine emits one bracketed block and calls smaller routines for shared
' geometry such as WritePolycurve_Area, WriteCircle and WritePolyline. All output goes through
' WriteLine, which indents by the shared tabCount, so every TabOut after an opening bracket must
' be matched by a TabIn. Lengths are divided by ConvFactor, and generated entity IDs come from the
' AutoID counter.
Imports cwUDTDEF
Imports cwOPTDEF
Imports System.IO

''' <summary>
''' The writer, indentation, units and ID counter live in fields shared by all the private writers,
''' so those writers only work while UDTtoIDF4file is running.
''' </summary>
Public Class clsUDTIDF4
    ''' <summary>
    ''' Opened only inside UDTtoIDF4file and set to Nothing once the file is closed, so a Write
    ''' routine called outside an export has no writer.
    ''' </summary>
    Private objFileWriter As StreamWriter
    ''' <summary>
    ''' Number of tab characters WriteLine puts before each line; TabOut raises it after an opening
    ''' bracket and TabIn lowers it after the matching close.
    ''' </summary>
    Private tabCount As Integer = 0
    ''' <summary>
    ''' Written as Default_Units in the header; it is set together with ConvFactor at the start of
    ''' each export.
    ''' </summary>
    Private strUnits As String = ""
    ''' <summary>
    ''' Divisor applied to every length written: 1 for millimetres and 25.4 for inches, so source
    ''' values are treated as millimetres. For example, 50.8 is written as 50.8 in MM and as 2 in
    ''' INCH. Rotations and Min_Res are not divided.
    ''' </summary>
    Private ConvFactor As Double
    ''' <summary>
    ''' Last generated ID. GetID increments it before use, so the first generated ID is #1001. It is
    ''' not reset between exports on the same instance, so a second export continues the numbering.
    ''' </summary>
    Private AutoID As Integer = 1000
    ''' <summary>
    ''' Set when WriteComponent_Part could not write a part, so that the export returns False.
    ''' </summary>
    Private PartFailed As Boolean = False
    ''' <summary>
    ''' Reads only Boards(0) of objRevisions.objECAD, so at least one board must exist. With no
    ''' boards, the first access in WriteIDF_Header throws, and the Finally block closes the partly
    ''' written file.
    ''' </summary>
    Public Function UDTtoIDF4file(ByRef objRevisions As clsECADRevisions, ByVal FileName As String) As Boolean

        ' Any ExportUnits value other than 0 selects inches.
        If clsOptions.Instance.ExportUnits = 0 Then
            strUnits = "MM"
            ConvFactor = 1
        Else
            strUnits = "INCH"
            ConvFactor = 25.4
        End If
        ' False overwrites any existing file. The writer is closed on every path out of this
        ' function, and exceptions from the writer reach the caller.
        objFileWriter = New StreamWriter(FileName, False)
        ' Reset here because the field outlives a call, and a part failure in an earlier export
        ' must not make this one return False.
        PartFailed = False
        Try

            WriteLine("/******************/")
            WriteLine("/*  IDF 4.0 File  */")
            WriteLine("/******************/")
            ' The header is written before any section. It prints Default_Units, so strUnits must
            ' already be set above.
            WriteIDF_Header(objRevisions)

            'Write the Board and Components in the assembly section
            If objRevisions.objECAD.Boards(0).nComponents > 0 Then
                ' With no components, the whole Assemblies section, board instance included, is
                ' left out and the file goes straight to Parts.
                WriteLine("/**********************/")
                WriteLine("/* Assemblies Section */")
                WriteLine("/**********************/")
                WriteLine("")
                WriteLine("Assemblies")
                ' Each TabOut in this section is matched by a TabIn after its closing bracket. The
                ' three closers after the component loop undo Comp_Insts, Board_Assembly and
                ' Assemblies in reverse order.
                TabOut()
                WriteLine("(")

                WriteLine("")
                WriteLine("/*****************************/")
                WriteLine("/* Board Assembly Definition */")
                WriteLine("/*****************************/")

                WriteLine("")
                WriteLine("Board_Assembly")
                TabOut()
                WriteLine("(")
                ' Always a generated ID, since the board assembly has no stored identifier.
                WriteLine("Entity_ID (" + GetID() + "),")
                WriteLine("Assy_Name (""Board_Assembly""),")
                WriteLine("Part_Number (""Board_Assembly""),")
                WriteLine("Units (""Global""),")
                WriteLine("Type (""Traditional""),")

                WriteLine("")
                WriteLine("Board_Inst")
                TabOut()
                WriteLine("(")
                WriteLine("Board_Part_Instance")
                TabOut()
                WriteLine("( " + vbTab + vbTab + vbTab + "/* Board Part Instance */")


                ' A stored instance ID is written as it is; only an empty one is replaced by a
                ' generated #number.
                If objRevisions.objECAD.Boards(0).Instances(0).ID = "" Then
                    WriteLine("Entity_ID (" + GetID() + "),")
                Else
                    WriteLine("Entity_ID (" + objRevisions.objECAD.Boards(0).Instances(0).ID + "),")
                End If
                ' Uses the same fallback name that WriteBoard_Part gives an unnamed board, so the
                ' instance and the board part written later carry the same Part_Name.
                If objRevisions.objECAD.Boards(0).Name = "" Then
                    WriteLine("Part_Name (""Board_Part""),")
                Else
                    WriteLine("Part_Name (""" + objRevisions.objECAD.Boards(0).Name + """),")
                End If

                ' Part_Number is left out entirely when empty, whereas component instances below
                ' always write it.
                If objRevisions.objECAD.Boards(0).Instances(0).PartNumber <> "" Then
                    WriteLine("Part_Number (""" + objRevisions.objECAD.Boards(0).Instances(0).PartNumber + """),")
                End If
                WriteLine("Refdes (""Unassigned""),")
                ' The board instance is placed at the origin with zero rotation, whatever the
                ' source data holds.
                WriteLine("XY_Loc (0.0, 0.0),")
                WriteLine("Rotation(0.0)")
                WriteLine("); " + vbTab + vbTab + vbTab + "    /* End Board_Part_Instance */")
                ' This TabIn and the one after the blank line close Board_Part_Instance and
                ' Board_Inst, bringing indentation back to the Board_Assembly level before
                ' Comp_Insts.
                TabIn()
                WriteLine("),")
                WriteLine("")
                TabIn()

                WriteLine("Comp_Insts")
                TabOut()
                WriteLine("(")
                ' Writes one Electrical_Part_Instance block per instance of each component,
                ' including components of mechanical type, which get Refdes Unassigned. A
                ' component with nInstances of 0 contributes nothing.
                For i As Integer = 0 To objRevisions.objECAD.Boards(0).nComponents - 1
                    For j As Integer = 0 To objRevisions.objECAD.Boards(0).Components(i).nInstances - 1
                        WriteLine("Electrical_Part_Instance")
                        TabOut()
                        WriteLine("(                    /* " + objRevisions.objECAD.Boards(0).Components(i).Instances(j).RefDes + " - Electrical_Part_Instance */")
                        ' Instance IDs are always generated here, even where the source instance
                        ' carries an ID.
                        WriteLine("Entity_ID (" + GetID() + "),")
                        WriteLine("Part_Name (""" + objRevisions.objECAD.Boards(0).Components(i).Name + """),")
                        WriteLine("Part_Number (""" + objRevisions.objECAD.Boards(0).Components(i).Instances(j).PartNumber + """),")
                        WriteLine("In_BOM (""True""),")
                        If objRevisions.objECAD.Boards(0).Components(i).Type = clsBaseComponent.ComponentType.Mechanical Then
                            WriteLine("Refdes (""Unassigned""),")
                        Else
                            WriteLine("Refdes (""" + objRevisions.objECAD.Boards(0).Components(i).Instances(j).RefDes + """),")
                        End If
                        WriteLine("Lock (""None""),")
                        ' Positions are divided by ConvFactor. For example, Xpos 25.4 exported in
                        ' INCH gives 1, written as "1" by the invariant format.
                        WriteLine("XY_Loc (" + CStrInvariant(objRevisions.objECAD.Boards(0).Components(i).Instances(j).Xpos / ConvFactor) + ", " + CStrInvariant(objRevisions.objECAD.Boards(0).Components(i).Instances(j).Ypos / ConvFactor) + "),")
                        ' Any instance not flagged OnTop is written as Bottom.
                        If objRevisions.objECAD.Boards(0).Components(i).Instances(j).OnTop = True Then
                            WriteLine("Side (""Top""),")
                        Else
                            WriteLine("Side (""Bottom""),")
                        End If
                        ' Rotation is written as stored, with no unit conversion.
                        WriteLine("Rotation (" + CStrInvariant(objRevisions.objECAD.Boards(0).Components(i).Instances(j).Rotation) + "),")
                        WriteLine("Mnt_Offset (" + CStrInvariant(objRevisions.objECAD.Boards(0).Components(i).Instances(j).Zpos / ConvFactor) + ", " + CStrInvariant(objRevisions.objECAD.Boards(0).Components(i).Instances(j).Zpos / ConvFactor) + "),")
                        WriteLine(");                   /* End Electrical_Part_Instance */")
                        TabIn()
                        WriteLine("")
                    Next
                Next
                ' Closes Comp_Insts, Board_Assembly and Assemblies. Each TabIn follows its
                ' bracket, returning to the level of the enclosing block.
                WriteLine(")                        /* End Comp Insts */")
                TabIn()
                WriteLine(")                        /* End Board_Assembly */")
                TabIn()
                WriteLine(")                        /* End Assemblies */")
                TabIn()
            End If

            ' The Parts section is written whether or not there are components, so a board with
            ' none still gets its Board_Part.
            WriteLine("")
            WriteLine("/*****************/")
            WriteLine("/* Parts Section */")
            WriteLine("/*****************/")

            WriteLine("")
            WriteLine("Parts")
            TabOut()
            WriteLine("(")

            WriteLine("")
            WriteLine("/*************************/")
            WriteLine("/* Board Part Definition */")
            WriteLine("/*************************/")
            WriteLine("")
            ' The board part comes first, then one part definition per component in Components
            ' order. Each component is written once, however many instances it has.
            WriteBoard_Part(objRevisions)

            ' No IsFilteredOut check is made here, so every entry of Components gets a part
            ' definition.
            For i As Integer = 0 To objRevisions.objECAD.Boards(0).nComponents - 1
                WriteComponent_Part(objRevisions.objECAD.Boards(0).Components(i))
            Next

            WriteLine(")                /* End Parts */")
            TabIn()
            ' Returns False when a component part could not be written. WriteComponent_Part reports
            ' the failure and the rest of the file is still written.
            Return Not PartFailed
        Finally
            ' Closing flushes the buffered text to the file. Clearing the field leaves no open
            ' writer behind for a later call.
            objFileWriter.Close()
            objFileWriter = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Writes the IDF_Header block in a fixed order: source fields, entity counts, the optional
    ''' Comp_Part and Board_Part/Board_Assy lists of entity type names, then units, resolution and
    ''' notes.
    ''' </summary>
    Private Sub WriteIDF_Header(ByRef objRevisions As clsECADRevisions)
        WriteLine("IDF_Header")
        TabOut()
        WriteLine("(")
        WriteLine("Version (""V4.0""),")
        ' In a custom format string, '/' and ':' stand for the culture's date and time separators.
        ' InvariantCulture makes them come out as '/' and ':' on any machine.
        WriteLine("Creation_Date_Time (""" + Now().ToString("yyyy/MM/dd.HH:mm:ss", Globalization.CultureInfo.InvariantCulture) + """),")
        ' Owner details are copied between quotes as they are stored.
        WriteLine("Owner_Name (""" + objRevisions.objECAD.OwnerName + """),")
        WriteLine("Owner_Phone (""" + objRevisions.objECAD.OwnerPhone + """),")
        WriteLine("Owner_EMail (""" + objRevisions.objECAD.OwnerEmail + """),")
        WriteLine("Source_App_Type (""MCAD""),")
        WriteLine("Source_App_Vendor (""Tellenix Systemes SolidWorks Corporation""),")
        WriteLine("Source_App_Name (""CircuitWorks""),")
        WriteLine("Source_App_Version (""V13""),")
        WriteLine("Source_Tx_Name (""CircuitWorks IDF 4.0 Export""),")
        WriteLine("Source_Tx_Version (""V13""),")
        WriteLine("")
        WriteLine("Entity_Count")
        TabOut()
        WriteLine("(")
        ' Part and instance counts come from the first board only, while the board counts use
        ' nBoards. Assembly and panel counts are always written as 0.
        WriteLine("Elec_Part_Defs (" + CStr(objRevisions.objECAD.Boards(0).nElecComponents) + "),")
        WriteLine("Elec_Part_Insts (" + CStr(objRevisions.objECAD.Boards(0).nComponentInstancesOfType(False, True, 0)) + "),")
        WriteLine("Mech_Part_Defs (" + CStr(objRevisions.objECAD.Boards(0).nMechComponents) + "),")
        WriteLine("Mech_Part_Insts (" + CStr(objRevisions.objECAD.Boards(0).nComponentInstancesOfType(True, False, 0)) + "),")
        WriteLine("Board_Part_Defs (" + CStr(objRevisions.objECAD.nBoards) + "),")
        WriteLine("Board_Part_Insts (" + CStr(objRevisions.objECAD.nBoards) + "),")
        WriteLine("Board_Assy_Defs (0),")
        WriteLine("Board_Assy_Insts (0),")
        WriteLine("Panel_Part_Defs (0),")
        WriteLine("Panel_Part_Insts (0),")
        WriteLine("Panel_Assy_Defs (0),")
        WriteLine("Panel_Assy_Insts(0)")
        WriteLine("),")
        WriteLine("")
        TabIn()
        ' The Comp_Part list is written only when at least one component is not filtered. For
        ' example, 5 components with all 5 filtered give 0, and the list is left out.
        If objRevisions.objECAD.Boards(0).nComponents - objRevisions.objECAD.Boards(0).nFilteredComponents > 0 Then
            WriteLine("Comp_Part")
            TabOut()
            WriteLine("(")
            WriteLine("""Annotation"",")
            WriteLine("""Cavity"",")
            WriteLine("""Circle"",")
            WriteLine("""Circular_Arc"",")
            WriteLine("""Cutout"",")
            WriteLine("""Electrical_Part"",")
            WriteLine("""Extrusion"",")
            WriteLine("""Leader"",")
            WriteLine("""Material"",")
            WriteLine("""Mechanical_Part"",")
            WriteLine("""Pin"",")
            WriteLine("""Polycurve"",")
            WriteLine("""Polycurve_Area"",")
            WriteLine("""Polygon"",")
            WriteLine("""Polyline"",")
            WriteLine("""Text"",")
            WriteLine("""Thermal_Model"",")
            WriteLine("""Thermal_CV"",")
            WriteLine("""Thermal_RV"",")
            WriteLine("),")
            WriteLine("")
            TabIn()
        End If

        ' The Board_Part and Board_Assy lists are written only when nBoards is above 0.
        If objRevisions.objECAD.nBoards > 0 Then
            WriteLine("Board_Part")
            TabOut()
            WriteLine("(")
            WriteLine("""Annotation"",")
            WriteLine("""Board_Part"",")
            WriteLine("""Cavity"",")
            WriteLine("""Circle"",")
            WriteLine("""Cutout"",")
            WriteLine("""Extrusion"",")
            WriteLine("""Figure"",")
            WriteLine("""Filled_Area"",")
            WriteLine("""Footprint"",")
            WriteLine("""Graphic"",")
            WriteLine("""Hole"",")
            WriteLine("""Keepin"",")
            WriteLine("""Keepout"",")
            WriteLine("""Leader"",")
            WriteLine("""Pad"",")
            WriteLine("""Physical_Layer"",")
            WriteLine("""Polycurve_Area"",")
            WriteLine("""Polygon"",")
            WriteLine("""Polyline"",")
            WriteLine("""Text"",")
            WriteLine("""Trace""")
            WriteLine("),")
            WriteLine("")
            TabIn()
            WriteLine("Board_Assy")
            TabOut()
            WriteLine("(")
            WriteLine("""Board_Assembly"",")
            WriteLine("""Board_Part_Instance"",")
            WriteLine("""Electrical_Part_Instance"",")
            WriteLine("""Mechanical_Part_Instance"",")
            WriteLine("""Sublayout"",")
            WriteLine("),")
            WriteLine("")
            TabIn()
        End If


        ' strUnits was set by UDTtoIDF4file before this call. Min_Res is written as stored,
        ' without dividing by ConvFactor.
        WriteLine("Default_Units (""" + strUnits + """),")
        WriteLine("Min_Res (" + CStrInvariant(objRevisions.objECAD.MinRes) + "),")
        WriteLine("Notes(""" + objRevisions.Comment + """)")
        ' Closes IDF_Header; the TabIn returns to the level the header started at.
        WriteLine(");       /*End of IDF_Header Section */")
        TabIn()
        WriteLine("")
        WriteLine("")

    End Sub
    ''' <summary>
    ''' Writes the single Board_Part: its outline from the first extrusion, then a Features block of
    ''' cutouts, notes, keepins, keepouts, pads, filled areas, traces and holes. Each loop skips
    ''' entries flagged IsFilteredOut. The order of the loops sets the order of the features in the
    ''' file.
    ''' </summary>
    Private Sub WriteBoard_Part(ByRef objRevisions As clsECADRevisions)
        WriteLine("Board_Part")
        TabOut()
        WriteLine("(")

        ' Entity ID and name fall back the same way as for the board instance in the Assemblies
        ' section.
        If objRevisions.objECAD.Boards(0).ID = "" Then
            WriteLine("Entity_ID (" + GetID() + "),")
        Else
            WriteLine("Entity_ID (" + objRevisions.objECAD.Boards(0).ID + "),")
        End If

        If objRevisions.objECAD.Boards(0).Name = "" Then
            WriteLine("Part_Name (""Board_Part""),")
        Else
            WriteLine("Part_Name (""" + objRevisions.objECAD.Boards(0).Name + """),")
        End If
        WriteLine("Units (""Global""),")
        WriteLine("Type (""Unspecified""),")

        WriteLine("Shape")
        TabOut()
        WriteLine("(")
        ' Extrusions(0) is taken as the board outline and must exist. If it has no segments,
        ' WriteExtrusion writes nothing and the Shape block stays empty.
        WriteExtrusion(objRevisions.objECAD.Boards(0).Shape.Extrusions(0))
        WriteLine("),               /* End Shape */")
        TabIn()

        WriteLine("")
        WriteLine("Features")
        TabOut()
        WriteLine("(")

        ' Starts at 1 because extrusion 0 is the outline. Only unfiltered extrusions of type Hole
        ' become Cutout features; all others are passed over.
        For i As Integer = 1 To objRevisions.objECAD.Boards(0).Shape.nExtrusions - 1
            If objRevisions.objECAD.Boards(0).Shape.Extrusions(i).IsFilteredOut = False And objRevisions.objECAD.Boards(0).Shape.Extrusions(i).ExtrudeType = clsExtrusion.enmExtrudeType.Hole Then
                WriteCutouts(objRevisions.objECAD.Boards(0).Shape.Extrusions(i))
            End If
        Next

        'Notes
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nNotes - 1
            If Not objRevisions.objECAD.Boards(0).Notes(i).IsFilteredOut Then
                WriteNote(objRevisions.objECAD.Boards(0).Notes(i))
            End If
        Next

        'Component KeepIns
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nCompKeepIns - 1
            ' Filtering applies to the whole region, and each extrusion of a kept region becomes
            ' its own Keepin with the same type. The keepout loops below follow the same pattern.
            If Not objRevisions.objECAD.Boards(0).CompKeepIns(i).IsFilteredOut Then
                For j As Integer = 0 To objRevisions.objECAD.Boards(0).CompKeepIns(i).Shape.nExtrusions - 1
                    WriteKeepin(objRevisions.objECAD.Boards(0).CompKeepIns(i).Shape.Extrusions(j), "Comp_Group")
                Next
            End If
        Next

        'Route all KeepIns
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nRouteKeepIns - 1
            If Not objRevisions.objECAD.Boards(0).RouteKeepIns(i).IsFilteredOut Then
                For j As Integer = 0 To objRevisions.objECAD.Boards(0).RouteKeepIns(i).Shape.nExtrusions - 1
                    WriteKeepin(objRevisions.objECAD.Boards(0).RouteKeepIns(i).Shape.Extrusions(j), "Route_All")
                Next
            End If
        Next

        'Route Keepouts
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nRouteKeepOuts - 1
            If Not objRevisions.objECAD.Boards(0).RouteKeepOuts(i).IsFilteredOut Then
                For j As Integer = 0 To objRevisions.objECAD.Boards(0).RouteKeepOuts(i).Shape.nExtrusions - 1
                    WriteKeepout(objRevisions.objECAD.Boards(0).RouteKeepOuts(i).Shape.Extrusions(j), "Route_All")
                Next
            End If
        Next

        'Component Keepouts
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nCompKeepOuts - 1
            If Not objRevisions.objECAD.Boards(0).CompKeepOuts(i).IsFilteredOut Then
                For j As Integer = 0 To objRevisions.objECAD.Boards(0).CompKeepOuts(i).Shape.nExtrusions - 1
                    ' Component keepouts use the Comp_By_Height type; WriteKeepout adds the
                    ' extrusion height as KO_Comp_Height.
                    WriteKeepout(objRevisions.objECAD.Boards(0).CompKeepOuts(i).Shape.Extrusions(j), "Comp_By_Height")
                Next
            End If
        Next

        'Via Keepouts
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nViaKeepOuts - 1
            If Not objRevisions.objECAD.Boards(0).ViaKeepOuts(i).IsFilteredOut Then
                For j As Integer = 0 To objRevisions.objECAD.Boards(0).ViaKeepOuts(i).Shape.nExtrusions - 1
                    WriteKeepout(objRevisions.objECAD.Boards(0).ViaKeepOuts(i).Shape.Extrusions(j), "Via_All")
                Next
            End If
        Next

        'Trace Keepouts
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nTraceKeepOuts - 1
            If Not objRevisions.objECAD.Boards(0).TraceKeepOuts(i).IsFilteredOut Then
                For j As Integer = 0 To objRevisions.objECAD.Boards(0).TraceKeepOuts(i).Shape.nExtrusions - 1
                    WriteKeepout(objRevisions.objECAD.Boards(0).TraceKeepOuts(i).Shape.Extrusions(j), "Trace_All")
                Next
            End If
        Next

        'Testpoint Keepouts
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nTestPKeepOuts - 1
            If Not objRevisions.objECAD.Boards(0).TestPKeepOuts(i).IsFilteredOut Then
                For j As Integer = 0 To objRevisions.objECAD.Boards(0).TestPKeepOuts(i).Shape.nExtrusions - 1
                    WriteKeepout(objRevisions.objECAD.Boards(0).TestPKeepOuts(i).Shape.Extrusions(j), "Testpoint_All")
                Next
            End If
        Next


        'Silkscreen Keepouts
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nSilkKeepOuts - 1
            If Not objRevisions.objECAD.Boards(0).SilkKeepOuts(i).IsFilteredOut Then
                For j As Integer = 0 To objRevisions.objECAD.Boards(0).SilkKeepOuts(i).Shape.nExtrusions - 1
                    ' Top and Bottom map to layer-specific types, and any other RoutingLayerType
                    ' value falls to Silkscreen_All.
                    If objRevisions.objECAD.Boards(0).SilkKeepOuts(i).RoutingLayerType = clsKeepout.RoutingLayers.Top Then
                        WriteKeepout(objRevisions.objECAD.Boards(0).SilkKeepOuts(i).Shape.Extrusions(j), "Silkscreen_Top")
                    ElseIf objRevisions.objECAD.Boards(0).SilkKeepOuts(i).RoutingLayerType = clsKeepout.RoutingLayers.Bottom Then
                        WriteKeepout(objRevisions.objECAD.Boards(0).SilkKeepOuts(i).Shape.Extrusions(j), "Silkscreen_Bottom")
                    Else
                        WriteKeepout(objRevisions.objECAD.Boards(0).SilkKeepOuts(i).Shape.Extrusions(j), "Silkscreen_All")
                    End If
                Next
            End If
        Next


        'Soldermask Keepouts
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nSoldermaskKeepOuts - 1
            If Not objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).IsFilteredOut Then
                For j As Integer = 0 To objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).Shape.nExtrusions - 1
                    ' Same layer mapping as for silkscreen keepouts: Top, Bottom, otherwise All.
                    If objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).RoutingLayerType = clsKeepout.RoutingLayers.Top Then
                        WriteKeepout(objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).Shape.Extrusions(j), "Soldermask_Top")
                    ElseIf objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).RoutingLayerType = clsKeepout.RoutingLayers.Bottom Then
                        WriteKeepout(objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).Shape.Extrusions(j), "Soldermask_Bottom")
                    Else
                        WriteKeepout(objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).Shape.Extrusions(j), "Soldermask_All")
                    End If
                Next
            End If
        Next


        'Hole Keepouts
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nHoleKeepOuts - 1
            If Not objRevisions.objECAD.Boards(0).HoleKeepOuts(i).IsFilteredOut Then
                For j As Integer = 0 To objRevisions.objECAD.Boards(0).HoleKeepOuts(i).Shape.nExtrusions - 1
                    WriteKeepout(objRevisions.objECAD.Boards(0).HoleKeepOuts(i).Shape.Extrusions(j), "Hole_All")
                Next
            End If
        Next


        'Pads
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nPads - 1
            If Not objRevisions.objECAD.Boards(0).Pads(i).IsFilteredOut Then
                ' WritePads writes one Pad entry per extrusion of the pad's shape.
                WritePads(objRevisions.objECAD.Boards(0).Pads(i))
            End If
        Next

        'Filled Areas
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nFilledAreas - 1
            If Not objRevisions.objECAD.Boards(0).FilledAreas(i).IsFilteredOut Then
                WriteFilledArea(objRevisions.objECAD.Boards(0).FilledAreas(i))
            End If
        Next

        'Traces
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nTraces - 1
            If Not objRevisions.objECAD.Boards(0).Traces(i).IsFilteredOut Then
                WriteTraces(objRevisions.objECAD.Boards(0).Traces(i))
            End If
        Next

        'Non Plated Holes
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nNonPlatedHoles - 1
            If Not objRevisions.objECAD.Boards(0).NonPlatedHoles(i).IsFilteredOut Then
                ' The Plated flag only selects the hole Type written; both hole lists share
                ' WriteHole.
                WriteHole(objRevisions.objECAD.Boards(0).NonPlatedHoles(i), False)
            End If
        Next

        'Plated Holes
        For i As Integer = 0 To objRevisions.objECAD.Boards(0).nPlatedHoles - 1
            If Not objRevisions.objECAD.Boards(0).PlatedHoles(i).IsFilteredOut Then
                WriteHole(objRevisions.objECAD.Boards(0).PlatedHoles(i), True)
            End If
        Next


        ' Closes Features and then Board_Part, undoing the two TabOut calls made for those blocks.
        WriteLine(")                        /* End Features */")
        TabIn()
        WriteLine(")                        /* End Board_Part */")
        TabIn()
        WriteLine("")
    End Sub

    ''' <summary>
    ''' Wraps one note as an Annotation holding a single Text entity and generates an ID for each.
    ''' Position and height are divided by ConvFactor, and rotation is always 0.
    ''' </summary>
    Private Sub WriteNote(ByVal objNoteIn As clsNote)
        WriteLine("Annotation")
        TabOut()
        WriteLine("(")
        WriteLine("Entity_ID (" + GetID() + "),")
        WriteLine("Entities")
        TabOut()
        WriteLine("(")
        WriteLine("Text")
        TabOut()
        WriteLine("(")
        WriteLine("Entity_ID (" + GetID() + "),")
        WriteLine("Text_String (""" + objNoteIn.Text + """),")
        WriteLine("XY_Loc (" + CStrInvariant(objNoteIn.Xpos / ConvFactor) + ", " + CStrInvariant(objNoteIn.Ypos / ConvFactor) + "),")
        WriteLine("Height (" + CStrInvariant(objNoteIn.Height / ConvFactor) + "),")
        WriteLine("Rotation (0.0),")
        WriteLine(")                        /* End Text */")
        TabIn()
        WriteLine("),                   /* End Entities */")
        TabIn()
        WriteLine(");               /* End Annotation */")
        TabIn()
        WriteLine("")
    End Sub
    ''' <summary>
    ''' Picks the outline form. An extrusion made of exactly one circular-arc segment is written as
    ''' a Circle; any other is written as a Polycurve_Area. Pads and filled areas use the same test.
    ''' </summary>
    Private Sub WriteCutouts(ByVal objExtrudeIn As clsExtrusion)
        WriteLine("Cutout")
        TabOut()
        WriteLine("(")
        WriteLine("Entity_ID (" + GetID() + "),")
        WriteLine("Outline")
        TabOut()
        WriteLine("(")
        If objExtrudeIn.nLineSegments = 1 And objExtrudeIn.LineSegments(0).segType = clsLineSegment.enumsegType.CircularArc Then
            WriteCircle(objExtrudeIn)
        Else
            WritePolycurve_Area(objExtrudeIn)
        End If
        WriteLine("),                   /* End Outline */")
        TabIn()
        WriteLine(");               /* End Cutout */")
        TabIn()
        WriteLine("")
    End Sub
    ''' <summary>
    ''' Each extrusion of the pad shape gets its own Pad block, repeating the pad's ID, type,
    ''' location and net. So a pad with a stored ID and two extrusions writes two Pads with the same
    ''' Entity_ID.
    ''' </summary>
    Private Sub WritePads(ByVal objPad As clsPad)
        For i As Integer = 0 To objPad.Shape.nExtrusions - 1
            WriteLine("Pad")
            TabOut()
            WriteLine("(")
            If objPad.ID = "" Then
                WriteLine("Entity_ID (" + GetID() + "),")
            Else
                WriteLine("Entity_ID (" + objPad.ID + "),")
            End If

            ' Pad types not listed here, including any enum value added later, are written as
            ' Unspecified.
            Select Case objPad.PadType
                Case clsPad.enmPadType.Bondwire
                    WriteLine("Type (""Bondwire""),")
                Case clsPad.enmPadType.Connector_PinTab
                    WriteLine("Type (""Connector""),")
                Case clsPad.enmPadType.Pin
                    WriteLine("Type (""Pin""),")
                Case clsPad.enmPadType.Test
                    WriteLine("Type (""Test""),")
                Case clsPad.enmPadType.Via
                    WriteLine("Type (""Via""),")
                Case Else
                    WriteLine("Type (""Unspecified""),")
            End Select

            ' Assoc_Pin_ID, like Net_Name below, is optional and is left out when empty.
            If objPad.AssPinID <> "" Then
                WriteLine("Assoc_Pin_ID (""" + objPad.AssPinID + """),")
            End If


            If objPad.IsTestpoint Then
                WriteLine("Testpoint (""True""),")
            Else
                WriteLine("Testpoint (""False""),")
            End If
            ' Location and rotation come from the pad shape, not from extrusion i, so they are the
            ' same for every Pad written by this loop.
            WriteLine("XY_Loc (" + CStrInvariant(objPad.Shape.Xpos / ConvFactor) + ", " + CStrInvariant(objPad.Shape.Ypos / ConvFactor) + "),")
            WriteLine("Rotation (" + CStrInvariant(objPad.Shape.Rotation) + "),")
            WriteLine("Geometry")
            TabOut()
            WriteLine("(")
            If objPad.Shape.Extrusions(i).nLineSegments = 1 And objPad.Shape.Extrusions(i).LineSegments(0).segType = clsLineSegment.enumsegType.CircularArc Then
                WriteCircle(objPad.Shape.Extrusions(i))
            Else
                WritePolycurve_Area(objPad.Shape.Extrusions(i))
            End If
            WriteLine("),               /* End Geometry */")
            TabIn()
            If objPad.Name <> "" Then
                WriteLine("Net_Name (""" + objPad.Name + """),")
            End If
            WriteLine(");               /* End Pad */")
            TabIn()
            WriteLine("")
        Next
    End Sub
    ''' <summary>
    ''' Writes one Filled_Area per extrusion, as WritePads does, with the outline chosen as in
    ''' WriteCutouts. Unlike pads, an empty name still writes a Net_Name entry, set to Unassigned.
    ''' </summary>
    Private Sub WriteFilledArea(ByVal objFilledArea As clsFilledArea)
        For i As Integer = 0 To objFilledArea.Shape.nExtrusions - 1
            WriteLine("Filled_Area")
            TabOut()
            WriteLine("(")
            If objFilledArea.ID = "" Then
                WriteLine("Entity_ID (" + GetID() + "),")
            Else
                WriteLine("Entity_ID (" + objFilledArea.ID + "),")
            End If
            WriteLine("Outline")
            TabOut()
            WriteLine("(")
            If objFilledArea.Shape.Extrusions(i).nLineSegments = 1 And objFilledArea.Shape.Extrusions(i).LineSegments(0).segType = clsLineSegment.enumsegType.CircularArc Then
                WriteCircle(objFilledArea.Shape.Extrusions(i))
            Else
                WritePolycurve_Area(objFilledArea.Shape.Extrusions(i))
            End If
            WriteLine("),               /* End Outline */")
            TabIn()
            If objFilledArea.Name = "" Then
                WriteLine("Net_Name (Unassigned),")
            Else
                WriteLine("Net_Name (""" + objFilledArea.Name + """),")
            End If
            WriteLine(");               /* End Filled Area */")
            TabIn()
            WriteLine("")
        Next
    End Sub
    ''' <summary>
    ''' Writes one Trace whose Curve holds one Polyline per extrusion of the trace shape. With no
    ''' extrusions, the Curve block is empty.
    ''' </summary>
    Private Sub WriteTraces(ByVal objTrace As clsTrace)
        WriteLine("Trace")
        TabOut()
        WriteLine("(")
        If objTrace.ID = "" Then
            WriteLine("Entity_ID (" + GetID() + "),")
        Else
            WriteLine("Entity_ID (" + objTrace.ID + "),")
        End If

        WriteLine("Curve")
        TabOut()
        WriteLine("(")
        For i As Integer = 0 To objTrace.Shape.nExtrusions - 1
            WritePolyline(objTrace.Shape.Extrusions(i))
        Next
        WriteLine("),               /* End Curve */")
        TabIn()
        ' The net name is optional and is left out when empty.
        If objTrace.Name <> "" Then
            WriteLine("Net_Name (""" + objTrace.Name + """),")
        End If
        WriteLine(");               /* End Trace */")
        TabIn()
        WriteLine("")
    End Sub
    ''' <summary>
    ''' Always writes the outline as a Polycurve_Area, even for a single arc, and records the
    ''' extrusion height divided by ConvFactor. The caller's KeepInName becomes the Type.
    ''' </summary>
    Private Sub WriteKeepin(ByVal objExtrudeIn As clsExtrusion, ByVal KeepInName As String)
        WriteLine("Keepin")
        TabOut()
        WriteLine("(")
        WriteLine("Entity_ID (" + GetID() + "),")
        WriteLine("Type (""" + KeepInName + """),")
        WriteLine("Outline")
        TabOut()
        WriteLine("(")
        WritePolycurve_Area(objExtrudeIn)
        WriteLine("),               /* End Outline */")
        TabIn()
        WriteLine("Properties (KI_Comp_Height (" + CStrInvariant(objExtrudeIn.Height / ConvFactor) + ")),")
        WriteLine(");               /* End Keepin */")
        TabIn()
    End Sub
    ''' <summary>
    ''' Mirrors WriteKeepin, writing Keepout and KO_Comp_Height; the caller chooses the type string.
    ''' </summary>
    Private Sub WriteKeepout(ByVal objExtrudeIn As clsExtrusion, ByVal KeepOutName As String)
        WriteLine("Keepout")
        TabOut()
        WriteLine("(")
        WriteLine("Entity_ID (" + GetID() + "),")
        WriteLine("Type (""" + KeepOutName + """),")
        WriteLine("Outline")
        TabOut()
        WriteLine("(")
        WritePolycurve_Area(objExtrudeIn)
        WriteLine("),               /* End Outline */")
        TabIn()
        WriteLine("Properties (KO_Comp_Height (" + CStrInvariant(objExtrudeIn.Height / ConvFactor) + ")),")
        WriteLine(");               /* End Keepout */")
        TabIn()
    End Sub
    ''' <summary>
    ''' Writes a round hole. The Circle is centred at 0,0, and the hole position goes in a separate
    ''' XY_Loc after the outline. Radius is half the diameter of segment 0 of the first extrusion,
    ''' converted: for example, diameter 3.175 in INCH gives 3.175 / 2 / 25.4 = 0.0625.
    ''' </summary>
    Private Sub WriteHole(ByRef objHole As clsHole, ByVal Plated As Boolean)
        WriteLine("Hole                 /* Non-Plated Hole */")
        TabOut()
        WriteLine("(")
        WriteLine("Entity_ID (" + GetID() + "),")
        ' Plated holes become Thru_Pin and non-plated ones Tooling.
        If Plated Then
            WriteLine("Type (""Thru_Pin""),")
        Else
            WriteLine("Type (""Tooling""),")
        End If
        WriteLine("Shape_Type (""Round""),")
        ' Here each bracket is written before its TabOut, so it sits at the keyword's level. The
        ' two TabIn calls below still balance the two TabOut calls.
        WriteLine("Outline")
        WriteLine("(")
        TabOut()
        WriteLine("Circle")
        WriteLine("(")
        TabOut()
        WriteLine("Entity_ID (" + GetID() + "),")
        WriteLine("Line_Font (""Solid""),")
        WriteLine("XY_Loc (0.0, 0.0),")
        WriteLine("Radius (" + CStrInvariant(objHole.Shape.Extrusions(0).LineSegments(0).Diameter / 2 / ConvFactor) + "),")
        TabIn()
        WriteLine("),                   /* End Circle */")
        TabIn()
        WriteLine("),                   /* End Outline */")
        WriteLine("XY_Loc (" + CStrInvariant(objHole.Xpos / ConvFactor) + ", " + CStrInvariant(objHole.Ypos / ConvFactor) + "),")
        WriteLine("Rotation (0.0),")
        ' customName is copied between quotes as it is stored.
        WriteLine("Properties (Custom_Name (""" + objHole.customName + """)),")
        WriteLine(");                  /* End Hole */")
        TabIn()
    End Sub
    ''' <summary>
    ''' Writes one part definition. Mechanical components become a Mechanical_Part with a Mnt_Shape;
    ''' all others become an Electrical_Part with a Shape, and Electrical type also gets a Pins
    ''' list. Any exception inside is caught, so the remaining parts are still written.
    ''' </summary>
    Private Sub WriteComponent_Part(ByRef objComponent As clsComponent)
        ' Indentation saved before the first TabOut, for the Catch below.
        Dim PartTabCount As Integer = tabCount
        Try

            'First write the top level of the part
            If objComponent.Type = clsComponent.ComponentType.Mechanical Then
                WriteLine("Mechanical_Part")
            Else
                WriteLine("Electrical_Part")
            End If

            TabOut()
            WriteLine("(")
            If objComponent.ID = "" Then
                WriteLine("Entity_ID (" + GetID() + "),")
            Else
                WriteLine("Entity_ID (" + objComponent.ID + "),")
            End If

            WriteLine("Part_Name (""" + objComponent.Name + """),")

            WriteLine("Units (""Global""),")
            WriteLine("Type (""Unspecified""),")
            If objComponent.Type = clsComponent.ComponentType.Mechanical Then
                WriteLine("Mnt_Shape")
            Else
                WriteLine("Shape")
            End If
            TabOut()
            WriteLine("(")
            ' A component with no extrusions still gets an empty shape block; only the first
            ' extrusion is ever used.
            If objComponent.Shape.nExtrusions > 0 Then
                WriteExtrusion(objComponent.Shape.Extrusions(0))
            End If
            WriteLine("),               /* End Shape */")
            TabIn()

            'Write the pins of the component
            If objComponent.Type = clsComponent.ComponentType.Electrical Then
                ' Pins are written only for Electrical type and only when there is at least one.
                If objComponent.nPins > 0 Then
                    WriteLine("Pins")
                    TabOut()
                    WriteLine("(")
                    For i As Integer = 0 To objComponent.nPins - 1
                        WriteLine("Pin")
                        TabOut()
                        WriteLine("(")
                        If objComponent.Pins(i).ID = "" Then
                            WriteLine("Entity_ID (" + GetID() + "),")
                        Else
                            WriteLine("Entity_ID (" + objComponent.Pins(i).ID + "),")
                        End If
                        ' Unnamed pins are numbered from 1 by position; for example, the third pin
                        ' becomes "Pin 3".
                        If objComponent.Pins(i).Name = "" Then
                            WriteLine("Pin_ID (""Pin " + CStr(i + 1) + """),")
                        Else
                            WriteLine("Pin_ID (""" + objComponent.Pins(i).Name + """),")
                        End If

                        Select Case objComponent.Pins(i).PinType
                            Case clsPin.enmPinType.Blind
                                WriteLine("Type (""Blind""),")
                            Case clsPin.enmPinType.Surface
                                WriteLine("Type (""Surface""),")
                            Case clsPin.enmPinType.Thru
                                WriteLine("Type (""Thru""),")
                            Case Else
                                WriteLine("Type (""Unspecified""),")
                        End Select

                        ' Pin location is the start point of the first segment of the pin's first
                        ' extrusion. A pin with no extrusion or segment throws here, and the Catch
                        ' ends the part.
                        WriteLine("XY_Loc (" + CStrInvariant(objComponent.Pins(i).Shape.Extrusions(0).LineSegments(0).x1 / ConvFactor) + ", " + CStrInvariant(objComponent.Pins(i).Shape.Extrusions(0).LineSegments(0).y1 / ConvFactor) + "),")
                        WriteLine(");                   /* End Pin */")
                        TabIn()
                    Next
                    ' TabIn comes before the closing bracket here, so the bracket is written at
                    ' the Pins keyword level; it still balances the TabOut above.
                    TabIn()
                    WriteLine("),                           /* End Pins */")
                End If
            End If

            'Write all the properties of the component
            WriteLine("Properties (Part_Number (""" + objComponent.PartNumber + """)),")


            WriteLine(")                /* End Part */")
            TabIn()
        Catch ex As Exception
            ' The part stays unfinished in the file. The indentation of what follows is restored
            ' and the export returns False.
            tabCount = PartTabCount
            PartFailed = True
            ' MsgBox shows the full exception text and waits for the user before the next part is
            ' written.
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Writes an Extrusion with top and bottom heights from zMax and zMin, converted, and its
    ''' outline as a Polycurve_Area. An extrusion with no segments writes nothing, which leaves the
    ''' caller's block empty.
    ''' </summary>
    Private Sub WriteExtrusion(ByVal objExtrudeIn As clsExtrusion)
        If objExtrudeIn.nLineSegments > 0 Then
            WriteLine("Extrusion")
            TabOut()
            WriteLine("(")
            ' A stored Identifier is used when present; otherwise an ID is generated.
            If objExtrudeIn.Identifier <> "" Then
                WriteLine("Entity_ID (" + objExtrudeIn.Identifier + "),")
            Else
                WriteLine("Entity_ID (" + GetID() + "),")
            End If
            WriteLine("Top_Height (" + CStrInvariant(objExtrudeIn.zMax / ConvFactor) + "),")
            WriteLine("Bot_Height (" + CStrInvariant(objExtrudeIn.zMin / ConvFactor) + "),")
            WriteLine("Outline")
            TabOut()
            WriteLine("(")
            WritePolycurve_Area(objExtrudeIn)
            WriteLine(")                /* End Outline */")
            TabIn()
            WriteLine(");               /* End Extrusion */")
            TabIn()
        End If
    End Sub
    ''' <summary>
    ''' Writes a closed outline as vertices of x, y and an angle. Vertex i is the start of segment i
    ''' and carries the IncludeAngle of segment i-1, the segment ending there. The first vertex
    ''' carries 0.0, and a final vertex repeats the first point with the last segment's angle. For 3
    ''' segments that gives 4 lines: start 0 with 0.0, start 1 with angle 0, start 2 with angle 1,
    ''' and start 0 again with angle 2.
    ''' </summary>
    Private Sub WritePolycurve_Area(ByRef objExtrudeIn As clsExtrusion)
        WriteLine("Polycurve_Area")
        TabOut()
        WriteLine("(")
        WriteLine("Entity_ID (" + GetID() + "),")
        WriteLine("Line_Font (""Solid""),")
        WriteLine("Line_Color (0.0, 0.0, 0.0),      /* Black */")
        WriteLine("Fill_Color (0.0, 0.0, 0.0),      /* Black */")
        WriteLine("Vertices")
        TabOut()
        WriteLine("(")
        ' Declared outside the loop because the closing vertex reads it. After a complete For, i
        ' equals nLineSegments, so i - 1 is the last segment.
        Dim i As Integer
        ' Every vertex line here ends with a comma; only the closing vertex written after the loop
        ' has none.
        For i = 0 To objExtrudeIn.nLineSegments - 1
            If i = 0 Then
                WriteLine(CStrInvariant(objExtrudeIn.LineSegments(i).x1 / ConvFactor) + ", " + CStrInvariant(objExtrudeIn.LineSegments(i).y1 / ConvFactor) + ", 0.0,")
            Else
                WriteLine(CStrInvariant(objExtrudeIn.LineSegments(i).x1 / ConvFactor) + ", " + CStrInvariant(objExtrudeIn.LineSegments(i).y1 / ConvFactor) + ", " + CStrInvariant(objExtrudeIn.LineSegments(i - 1).IncludeAngle) + ",")
            End If
        Next
        ' With zero segments the loop does not run, i stays 0, and reading index -1 throws, so
        ' callers need at least one segment.
        WriteLine(CStrInvariant(objExtrudeIn.LineSegments(0).x1 / ConvFactor) + ", " + CStrInvariant(objExtrudeIn.LineSegments(0).y1 / ConvFactor) + ", " + CStrInvariant(objExtrudeIn.LineSegments(i - 1).IncludeAngle))
        WriteLine(")")
        TabIn()
        WriteLine(")        /* End Polycurve Area */")
        TabIn()

    End Sub
    ''' <summary>
    ''' Writes an open path: the start point of each segment, then the end point of the last one, so
    ''' n segments give n + 1 points. For example, segments A-B and B-C give A, B, C. Only the last
    ''' point has no trailing comma, and zero segments give an empty XY_Pts.
    ''' </summary>
    Private Sub WritePolyline(ByRef objExtrudeIn As clsExtrusion)
        WriteLine("Polyline")
        TabOut()
        WriteLine("(")
        WriteLine("Entity_ID (" + GetID() + "),")
        WriteLine("Line_Font (""Solid""),")
        ' Line width is divided by ConvFactor like every other length.
        WriteLine("Width (" + CStrInvariant(objExtrudeIn.LineWidth / ConvFactor) + "),")
        WriteLine("XY_Pts")
        TabOut()
        WriteLine("(")
        For i As Integer = 0 To objExtrudeIn.nLineSegments - 1
            If i = objExtrudeIn.nLineSegments - 1 Then
                WriteLine(CStrInvariant(objExtrudeIn.LineSegments(i).x1 / ConvFactor) + ", " + CStrInvariant(objExtrudeIn.LineSegments(i).y1 / ConvFactor) + ",")
                WriteLine(CStrInvariant(objExtrudeIn.LineSegments(i).x2 / ConvFactor) + ", " + CStrInvariant(objExtrudeIn.LineSegments(i).y2 / ConvFactor))
            Else
                WriteLine(CStrInvariant(objExtrudeIn.LineSegments(i).x1 / ConvFactor) + ", " + CStrInvariant(objExtrudeIn.LineSegments(i).y1 / ConvFactor) + ",")
            End If
        Next
        WriteLine(")")
        TabIn()
        WriteLine(")        /* End Polyline */")
        TabIn()
    End Sub
    ''' <summary>
    ''' Always places the circle at 0,0 and takes the radius as half the Diameter of segment 0,
    ''' divided by ConvFactor.
    ''' </summary>
    Private Sub WriteCircle(ByRef objExtrudeIn As clsExtrusion)
        WriteLine("Circle")
        TabOut()
        WriteLine("(")
        WriteLine("Entity_ID (" + GetID() + "),")
        WriteLine("Line_Font (""Solid""),")
        WriteLine("XY_Loc (0.0, 0.0),")
        WriteLine("Radius (" + CStrInvariant(objExtrudeIn.LineSegments(0).Diameter / 2 / ConvFactor) + "),")
        WriteLine(")        /* End Circle */")
        TabIn()

    End Sub
    ''' <summary>
    ''' Prefixes one tab per level of tabCount, so a zero or negative count adds none. Every line of
    ''' the file is written through here.
    ''' </summary>
    Private Sub WriteLine(ByVal StringToWrite As String)
        Dim writestring As String = ""
        For i As Integer = 1 To tabCount
            writestring = writestring + vbTab
        Next
        writestring += StringToWrite
        objFileWriter.WriteLine(writestring)
    End Sub
    ''' <summary>
    ''' TabOut and TabIn must pair; an unbalanced call shifts the indentation of everything written
    ''' after it.
    ''' </summary>
    Private Sub TabOut()
        tabCount += 1
    End Sub
    Private Sub TabIn()
        tabCount -= 1
    End Sub
    ''' <summary>
    ''' Returns "#" and the next counter value; for example, the first call gives #1001 and the
    ''' second #1002.
    ''' </summary>
    Private Function GetID() As String
        AutoID += 1
        Return "#" + CStr(AutoID)
    End Function
    ''' <summary>
    ''' Numbers are written with a decimal point in any culture, as the lists of the file are
    ''' separated by commas.
    ''' </summary>
    Private Function CStrInvariant(ByVal Value As Double) As String
        Return Value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' The decimal separator of the current culture. The numbers written to the file do not use it.
    ''' </summary>
    Private ReadOnly Property DecimalSymbol() As String
        Get
            Return System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        End Get
    End Property

End Class
