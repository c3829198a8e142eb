' Turns arrays of base components into CAD sketch geometry through objCADInterface, either inside
' a newly inserted sketch or in the current one. ModelBaseComponent sketches each unfiltered
' component, optionally offset by that component's own position, and then extrudes and colours the
' new sketch from one chosen extrusion. CreateSplitLines sketches only each component's Shape at
' one fixed offset and leaves the new sketch open without extruding. Both return 0 on success, 1
' when a new sketch got no geometry and was exited, or the build stage byte when the stage turns
' to DoBoardOnly or Cancelling partway through.
Imports cwUDTDEF
Imports swCADFunc

Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region "EXTRUDE AND MODEL GEOMETRY ROUTINES"
    ''' <summary>
    ''' InsertNewSketch is only compared with 1; any other value sketches into the current sketch
    ''' with mode 2, and the function returns 0 without extruding or exiting a sketch.
    ''' </summary>
    Private Function ModelBaseComponent(ByRef BaseComponentsIn() As clsBaseComponent, ByVal InsertNewSketch As Byte, ByVal OrientationIn As Byte, _
                        ByVal NameIn As String, ByVal Rval As Byte, ByVal Gval As Byte, ByVal Bval As Byte, _
                        ByVal Tval As Byte, ByVal useOffsetInfo As Boolean, ByVal ForceNegative As Boolean, _
                        ByVal onlyCuts As Boolean) As Byte

        'Write components to board and inserts a new sketch if InsertNewSketch = 1
        'If there are no shapes, no sketch is created

        Dim AtLeastOneFeature As Boolean = False
        ' retval is not reset for each component, so after a caught exception it still holds the
        ' previous component's result.
        Dim retval As Boolean 'Indicates success of the sketch-based operation
        Dim Cnt As Integer

        ' Both strings start empty and go to every ModelGeometry call, then
        ' AddSketchAttributeIdStrings writes them after the extrusion.
        Dim RecreateBaseID As String = ""
        Dim RecreateBaseSpecialID As String = ""

        Dim BaseComponent As clsBaseComponent

        Dim offsetX As Double
        Dim offsetY As Double

        Dim Zval As Double
        Dim cutFound As Boolean

        If InsertNewSketch = 1 Then
            objCADInterface.InsertSketch(OrientationIn, True)
        End If

        ' UBound gives the last index, so three components give Cnt = 2, the loop runs n = 0..2
        ' and progress reports 1/3, 2/3, 3/3; an empty array gives -1 and the loop is skipped.
        Cnt = UBound(BaseComponentsIn)
        'Displaying the progress bar
        objCADInterface.StartSWProgressBar(Cnt)

        For n = 0 To Cnt
            BaseComponent = BaseComponentsIn(n)

            If useOffsetInfo Then
                offsetX = BaseComponent.Xpos
                offsetY = BaseComponent.Ypos
                ' When the component has no first instance, the error is ignored and Zval keeps
                ' the previous component's value, or 0 for the first.
                Try
                    Zval = BaseComponent.Instances(0).ZAbs
                Catch ex As Exception
                End Try
            Else
                offsetX = 0
                offsetY = 0
                Zval = 0
            End If

            ' Filtered-out components are not sketched, but the progress bar still advances for
            ' them.
            If Not (BaseComponent.IsFilteredOut) Then
                If InsertNewSketch = 1 Then
                    ' In this branch only, a failure is shown to the user and the loop goes on to
                    ' the next component.
                    Try
                        retval = objCADInterface.ModelGeometry( _
                            BaseComponent, 0, OrientationIn, BaseComponentsIn(n).Name, _
                            Rval, Gval, Bval, Tval, offsetX, offsetY, Zval, _
                            ForceNegative, onlyCuts, RecreateBaseID, RecreateBaseSpecialID)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try

                Else
                    retval = objCADInterface.ModelGeometry(BaseComponent, 2, OrientationIn, _
                        BaseComponentsIn(n).Name, _
                        Rval, Gval, Bval, Tval, offsetX, offsetY, Zval, _
                        ForceNegative, onlyCuts, RecreateBaseID, RecreateBaseSpecialID)
                End If
                If retval Then AtLeastOneFeature = True
                ' DoEvents lets pending UI events run, and they can change
                ' objRevisions.BuildStage, which is read right after.
                Application.DoEvents()
                Select Case CByte(objRevisions.BuildStage)
                    Case clsECADRevisions.eBuildStage.DoBoardOnly, _
                    clsECADRevisions.eBuildStage.Cancelling
                        ' The stage byte is returned at once, after the progress bar is ended.
                        objCADInterface.EndSWProgressBar()
                        ModelBaseComponent = CByte(objRevisions.BuildStage)
                        Exit Function
                End Select
            End If

            'Update the progress bar (completed percentage)
            ProgressBarValue(n + 1, Cnt + 1)
            objCADInterface.UpdateSWProgressBar(n + 1)
        Next n

        'Ending the progress bar
        objCADInterface.EndSWProgressBar()

        If InsertNewSketch = 1 Then
            If AtLeastOneFeature Then

                If onlyCuts Then
                    ' Components are scanned in order and only the first CUT extrusion found is
                    ' extruded; cutFound stops both loops. With no cut, nothing is extruded, yet
                    ' the ID strings are still added and 0 is returned.
                    For x = 0 To BaseComponentsIn.Length - 1
                        For z = 0 To BaseComponentsIn(x).Shape.nExtrusions - 1
                            If BaseComponentsIn(x).Shape.Extrusions(z).ExtrudeType = clsExtrusion.enmExtrudeType.CUT Then
                                ' The Z position comes from the first component's Shape.
                                objCADInterface.ExtrudeAndColour(NameIn, BaseComponentsIn(x).Shape.Extrusions(z), Rval, Gval, Bval, Tval, _
                                    BaseComponentsIn(0).Shape.Zpos, _
                                    False)
                                cutFound = True
                                Exit For
                            End If
                        Next
                        If cutFound Then Exit For
                    Next
                Else
                    ' The first extrusion of the first component is used even if that component
                    ' was filtered out.
                    objCADInterface.ExtrudeAndColour(NameIn, BaseComponentsIn(0).Shape.Extrusions(0), Rval, Gval, Bval, Tval, BaseComponentsIn(0).Shape.Zpos, False)
                End If

                objCADInterface.AddSketchAttributeIdStrings(RecreateBaseID, RecreateBaseSpecialID)

                ModelBaseComponent = 0
            Else
                ' A new sketch with no feature in it is closed without being extruded.
                objCADInterface.ExitSketch()
                ModelBaseComponent = 1
            End If
        Else
            ModelBaseComponent = 0
        End If

    End Function

    ''' <summary>
    ''' Unlike ModelBaseComponent, this checks IsFilteredOut on each Shape, applies the same offsets
    ''' to every shape and drives no CAD progress bar.
    ''' </summary>
    Private Function CreateSplitLines(ByRef ShapesIn() As clsBaseComponent, ByVal InsertNewSketch As Byte, ByVal OrientationIn As Byte, _
                        ByVal NameIn As String, ByVal Rval As Byte, ByVal Gval As Byte, ByVal Bval As Byte, _
                        ByVal Tval As Byte, ByVal xOffset As Double, ByVal yOffset As Double, ByVal zOffset As Double, _
                        ByVal ForceNegative As Boolean) As Byte
        'Write shapes to board and inserts a new sketch if InsertNewSketch = 1
        'If there are no shapes, no sketch is created

        Dim AtLeastOneFeature As Boolean = False
        Dim retval As Boolean 'Indicates success of the sketch-based operation
        Dim Cnt As Integer

        Dim BaseGeomIn As clsBaseGeometry

        If InsertNewSketch = 1 Then
            objCADInterface.InsertSketch(OrientationIn, True)
        End If

        Cnt = UBound(ShapesIn)
        For n = 0 To Cnt
            BaseGeomIn = ShapesIn(n).Shape
            If Not (BaseGeomIn.IsFilteredOut) Then
                If InsertNewSketch = 1 Then
                    retval = objCADInterface.SketchShape(BaseGeomIn, 0, OrientationIn, ShapesIn(n).Name, _
                                             Rval, Gval, Bval, Tval, xOffset, yOffset, zOffset, ForceNegative)
                Else
                    retval = objCADInterface.SketchShape(BaseGeomIn, 2, OrientationIn, ShapesIn(n).Name, _
                                             Rval, Gval, Bval, Tval, xOffset, yOffset, zOffset, ForceNegative)
                End If
                If retval Then AtLeastOneFeature = True
                Application.DoEvents()
                ' A stop request seen after DoEvents returns the stage byte at once, with any new
                ' sketch left as it is.
                Select Case CByte(objRevisions.BuildStage)
                    Case clsECADRevisions.eBuildStage.DoBoardOnly, _
                    clsECADRevisions.eBuildStage.Cancelling
                        CreateSplitLines = CByte(objRevisions.BuildStage)
                        Exit Function
                End Select
            End If
            'Update the progress bar (completed percentage)
            ProgressBarValue(n + 1, Cnt + 1)
        Next n

        If InsertNewSketch = 1 Then
            ' With at least one feature, the sketch stays open for the caller to use.
            If AtLeastOneFeature Then
                BaseGeomIn = ShapesIn(0).Shape
                CreateSplitLines = 0
            Else
                objCADInterface.ExitSketch()
                CreateSplitLines = 1
            End If
        Else
            CreateSplitLines = 0
        End If

    End Function

#End Region

End Class
