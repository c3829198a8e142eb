' Builds the 3D model of the first board in the loaded ECAD data inside the CAD system. ModelBoard
' reads objRevisions.objECAD and takes colours and feature names from the clsOptions singleton. It
' hands each group of features to objCADInterface, ModelBaseComponent or ModelKeepoutFeature in a
' fixed order: layer planes, board body, copper, non-plated holes, plated holes, keepouts and
' outlines, custom properties, then assembly alignment. Each step reports through ShowFeedback and
' ProgressBarValue and returns a numeric stage code. The state shared with the rest of the build
' is objRevisions.BuildStage, which steps set to DoBoardOnly and which is read back to detect
' cancellation.
Option Strict Off

Imports System.Runtime.InteropServices.Marshal
Imports cwDatabase.clsDatabase
Imports DevComponents.DotNetBar
Imports cwOPTDEF
Imports cwUDTIDF
Imports cwLanguage.clsLanguage
Imports cwUDTDEF.clsECADRevisions
Imports cwUDTDEF
Imports swCADFunc
Imports cwUDTEDMD
Imports cwLibrary.clsLibrary
Imports System.Runtime.InteropServices
Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region "Model Routines"

  ''' <summary>
  ''' Returns True when the build finishes, when it is cancelled, and also when a step reports an
  ''' error (stage 1), since errors only produce a feedback message and the build continues. False
  ''' comes only from a Nothing objRevisions or a caught exception, so the result cannot tell a
  ''' partly built model from a complete one.
  ''' </summary>
  Private Function ModelBoard() As Boolean

    Try

      Dim nPads As Integer
      Dim nTraces As Integer
      Dim nVias As Integer
      Dim nComps As Integer
      ' Shared loop index for the layer loop and every keepout loop; each loop resets it, so the
      ' reuse is harmless.
      Dim n As Integer
      Dim boardOrientation As Byte
      ' Holds the code returned by the current step. The Select blocks read 0 as done, 1 as error,
      ' 2 as a switch to DoBoardOnly and 3 as cancelled. It is also compared against eBuildStage
      ' values copied back from objRevisions.
      Dim BuildStage As Byte
      Dim modelTracesAndPads As Boolean
      ' Filled only in the traces-and-pads branch, and only when via holes are requested.
      Dim vias() As clsVia
      Dim strLayerType As String
      Dim layer As clsLayer

      ' Colour components are filled ByRef by GetGeometryColour. Every step fetches its own colour
      ' just before modelling, so a value left over from an earlier step is never relied on.
      Dim red As Byte
      Dim green As Byte
      Dim blue As Byte
      Dim saturation As Byte

      ' TRACES models the copper as traces and pads when board 0 has copper, FILLED as filled
      ' areas, vias, pads and traces. With PADS set, no copper, vias or filled areas are built
      ' here (the build summary skips their warnings too).
      If clsOptions.Instance.ModelCopperFeaturesAs <> clsOptions.eModelCopperFeaturesAs.TRACES Then
        modelTracesAndPads = False
      Else
        modelTracesAndPads = True
      End If

      ' Without revision data there is nothing to model, so this is one of only two paths that
      ' return False.
      If objRevisions Is Nothing Then
        Return False
      End If

      '-- orientation is initially set to the option setting
      With objRevisions.objECAD.Boards(0)
        ' The option orientation overwrites whatever orientation board 0 already had.
        ' boardOrientation holds this orientation value and is passed to every modelling call and
        ' to the final alignment.
        .Orientation = clsOptions.Instance.Orientation
        ' This is a Byte copy of the orientation. Every ModelBaseComponent and ModelKeepoutFeature
        ' call, and the closing SetCurrentAssyAlignment, receives this same value, so the whole
        ' model shares one orientation.
        boardOrientation = .Orientation
      End With

      '****************************************
      'Create the surfaces at the zmax
      'value for each layer, if needed
      '****************************************
      For n = 0 To objRevisions.objECAD.nLayers - 1

        ' With this option only the first layer and the last two layers get planes. For example,
        ' with 6 layers, indices 0, 4 and 5 get planes and indices 1 to 3 are skipped.
        If clsOptions.Instance.PADSOnlyTopAndBottomLayers Then
          If n > 0 And n < (objRevisions.objECAD.nLayers - 2) Then Continue For
        End If

        ' The plane name is the CAD feature name for the layer kind, then a space, then the layer
        ' name. Layers that are neither top nor bottom all use the pin feature name as their
        ' prefix.
        layer = objRevisions.objECAD.Layers(n)
        Select Case layer.type
          Case clsLayer.layerType.cwBottomLayer
            strLayerType = clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.LAY_BOTT)
          Case clsLayer.layerType.cwTopLayer
            strLayerType = clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.LAY_TOP)
          Case Else
            strLayerType = clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.pin)
        End Select

        ' Places one plane at the highest Z of each layer kept by the filter above, so copper and
        ' other features can later be positioned against that layer.
        Call objCADInterface.CreateZOffsetPlane(objRevisions.objECAD.LayerZmax(n), _
        strLayerType & " " & layer.name)

      Next

      ' Create the board
      clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.COMP_BOARD, red, green, blue, saturation)

      ' The board body is modelled before anything else and uses transform code 2, which is the
      ' same code the traces use below. Its colour comes from the COMP_BOARD entry in the options.
      Call objCADInterface.ModelGeometry(objRevisions.objECAD.Boards(0), 2, boardOrientation, clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.COMP_BOARD), red, green, blue, saturation, False, "", "")

      ' Lets queued window messages run after the board body is built, so the stage read on the
      ' next line reflects anything those messages changed.
      Application.DoEvents()

      BuildStage = objRevisions.BuildStage

      ' A cancel at this point skips all copper, holes and keepouts and also skips the custom
      ' properties and alignment at the end. It still returns True.
      If BuildStage = eBuildStage.Cancelling Then

        ShowFeedback(langStr(39, False), NORMAL)
        Return True

      ElseIf modelTracesAndPads = True And _
            (objRevisions.objECAD.Boards(0).nTraces <> 0 Or _
            objRevisions.objECAD.Boards(0).nPads <> 0 Or _
            objRevisions.objECAD.Boards(0).nVias <> 0 Or _
            objRevisions.objECAD.Boards(0).nFilledAreas <> 0) Then

        'Trace/Pads as traces/pads
        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.COPPER_TRACE, red, green, blue, saturation)

        ' A single call models all copper. The feedback and progress delegates let the CAD
        ' interface report while it works, and the last argument passes the top-and-bottom-only
        ' layer choice that was also used for the planes.
        BuildStage = objCADInterface.ModelTracesPads(
            objRevisions,
            red,
            green,
            blue,
            saturation,
            True,
            AddressOf ShowFeedback,
            AddressOf ProgressBarValue,
            clsOptions.Instance.PADSOnlyTopAndBottomLayers)

        ' Only a cancel (3) stops here. Any other returned code lets the via holes below be built.
        If BuildStage = 3 Then
          ShowFeedback(langStr(39, False), NORMAL)
          Return True
        End If

        ' Vias removed by filtering are subtracted, so both the message count and the test use
        ' only the vias that will be modelled. For example, 40 vias with 5 filtered gives 35.
        nVias = objRevisions.objECAD.Boards(0).nVias - objRevisions.objECAD.Boards(0).nFilteredVias()
        ' Even when vias remain, they are modelled as holes only when the option requests via
        ' holes.
        If nVias > 0 And clsOptions.Instance.PADSCreateViaHoles Then

          ShowFeedback(langStr(1539, CStr(nVias), False), NORMAL)
          clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.WIRE, red, green, blue, saturation)

          ' Passing True asks for the via holes. A Nothing result skips via modelling silently,
          ' with no message.
          vias = objRevisions.objECAD.Boards(0).GetViaHoles(True)

          If vias Is Nothing = False Then
            ' Uses transform code 1, the same code the plated and non-plated holes use. This is
            ' the only call that passes an extra trailing True argument.
            BuildStage = ModelBaseComponent(vias, 1, boardOrientation, clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.WIRE), red, green, blue, saturation, True, False, True)

            ' Case 0 shows a success message with an icon number, 1 shows an error and continues,
            ' 2 marks the revision as board-only and continues, and 3 ends the routine as
            ' cancelled. Any other code is ignored. Every Select below follows the same pattern.
            Select Case BuildStage
              Case 0
                ShowFeedback(langStr(1540, CStr(nVias), False), 36)
              Case 1
                ShowFeedback(langStr(1541, False), ERR)
              Case 2
                ShowFeedback(langStr(1542, False), NORMAL)
                objRevisions.BuildStage = eBuildStage.DoBoardOnly
              Case 3
                ShowFeedback(langStr(39, False), NORMAL)
                Return True
            End Select
          End If


        End If

      Else

        'Trace/Pads as filled areas
        If clsOptions.Instance.ModelCopperFeaturesAs = clsOptions.eModelCopperFeaturesAs.FILLED Then

          'Filled Areas
          nPads = objRevisions.objECAD.Boards(0).nFilledAreas - objRevisions.objECAD.Boards(0).nFilteredFilledAreas()

          ' nPads is reused here to count unfiltered filled areas. It is overwritten later with
          ' the real pad count.
          If nPads > 0 Then

            ShowFeedback(langStr(35, CStr(nPads), False), NORMAL)

            clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.filledArea, red, green, blue, saturation)

            'Note: Transform pads to Absolute coordinate system (0:No action parameter required)
            BuildStage = ModelBaseComponent(objRevisions.objECAD.Boards(0).FilledAreas, 0, boardOrientation, clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.filledArea), red, green, blue, saturation, True, False)

            ' Filled areas, vias and pads are passed with code 0, which the note above says means
            ' no transform. Traces are passed with code 2.
            Select Case BuildStage
              Case 0
                ShowFeedback(langStr(36, CStr(nPads), False), 21)
              Case 1
                ShowFeedback(langStr(37, False), ERR)
              Case 2
                ShowFeedback(langStr(38, False), NORMAL)
                objRevisions.BuildStage = eBuildStage.DoBoardOnly
              Case 3
                ShowFeedback(langStr(39, False), NORMAL)
                Return True
            End Select

          End If

          ' This branch models vias as copper features with code 0. It does not depend on the
          ' via-hole option, unlike the traces-and-pads branch.
          nVias = objRevisions.objECAD.Boards(0).nVias - objRevisions.objECAD.Boards(0).nFilteredVias()

          ' Vias, pads and traces each run only when their unfiltered count is above zero. A type
          ' with no features gives no message at all.
          If nVias > 0 Then

            ShowFeedback(langStr(1539, CStr(nVias), False), NORMAL)
            clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.WIRE, red, green, blue, saturation)

            BuildStage = ModelBaseComponent(objRevisions.objECAD.Boards(0).Vias, 0, boardOrientation, clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.WIRE), red, green, blue, saturation, True, False)

            Select Case BuildStage
              Case 0
                ShowFeedback(langStr(1540, CStr(nVias), False), 36)
              Case 1
                ShowFeedback(langStr(1541, False), ERR)
              Case 2
                ShowFeedback(langStr(1542, False), NORMAL)
                objRevisions.BuildStage = eBuildStage.DoBoardOnly
              Case 3
                ShowFeedback(langStr(39, False), NORMAL)
                Return True
            End Select

          End If

          'Pads
          nPads = objRevisions.objECAD.Boards(0).nPads - objRevisions.objECAD.Boards(0).nFilteredPads()

          ' Pads are modelled after filled areas and vias and before traces. Each type reads its
          ' colour from its own options entry.
          If nPads > 0 Then

            ShowFeedback(langStr(4, CStr(nPads), False), NORMAL)

            clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.CWPAD, red, green, blue, saturation)

            'Note: Transform pads to Absolute coordinate system (0:No action parameter required)
            BuildStage = ModelBaseComponent(objRevisions.objECAD.Boards(0).Pads, 0, boardOrientation, clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.CWPAD), red, green, blue, saturation, True, False)

            Select Case BuildStage
              Case 0
                ShowFeedback(langStr(49, CStr(nPads), False), 20)
              Case 1
                ShowFeedback(langStr(5, False), ERR)
              Case 2
                ShowFeedback(langStr(53, False), NORMAL)
                objRevisions.BuildStage = eBuildStage.DoBoardOnly
              Case 3
                ShowFeedback(langStr(39, False), NORMAL)
                Return True
            End Select

          End If

          nTraces = objRevisions.objECAD.Boards(0).nTraces - objRevisions.objECAD.Boards(0).nFilteredTraces()

          ' The trace count is passed to langStr as an Integer rather than a string, which Option
          ' Strict Off allows.
          If nTraces > 0 Then

            ShowFeedback(langStr(10, nTraces, False), NORMAL)

            clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.COPPER_TRACE, red, green, blue, saturation)

            'Note: Transform traces to Absolute coordinate system
            BuildStage = ModelBaseComponent(objRevisions.objECAD.Boards(0).Traces, 2, boardOrientation, clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.COPPER_TRACE), red, green, blue, saturation, True, False)

            Select Case BuildStage
              Case 0
                ShowFeedback(langStr(11, nTraces, False), 22)
              Case 1
                ShowFeedback(langStr(12, nTraces, False), ERR)
              Case 2
                ShowFeedback(langStr(13, False), NORMAL)
                clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.COPPER_TRACE, red, green, blue, saturation)
                objRevisions.BuildStage = eBuildStage.DoBoardOnly
              Case 3
                ShowFeedback(langStr(39, False), NORMAL)
                Return True
            End Select

          End If
        End If

      End If

      ' The hole list is filled even when every hole is filtered out, because this call comes
      ' before the count test. True selects the non-plated list and False the plated one.
      FillHolesListAfterBuildModel(objRevisions.objECAD.Boards(0).NonPlatedHoles, True)
      ' Holes are built whichever copper branch ran, and also after a DoBoardOnly result, because
      ' no earlier case except a cancel leaves the method.
      nComps = objRevisions.objECAD.Boards(0).nNonPlatedHoles - objRevisions.objECAD.Boards(0).nFilteredNonPlatedHoles()

      If nComps > 0 Then

        ShowFeedback(langStr(46, CStr(nComps), False), NORMAL)

        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.NON_PLATED_HOLE, red, green, blue, saturation)

        ' Holes use transform code 1.
        BuildStage = ModelBaseComponent(objRevisions.objECAD.Boards(0).NonPlatedHoles, 1, boardOrientation, clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.NON_PLATED_HOLE), red, green, blue, saturation, True, False)

        Select Case BuildStage
          Case 0
            ShowFeedback(langStr(47, CStr(nComps), False), 6)
          Case 1
            ShowFeedback(langStr(48, False), ERR)
          Case 2
            ShowFeedback(langStr(7, False), NORMAL)
            objRevisions.BuildStage = eBuildStage.DoBoardOnly
          Case 3
            ShowFeedback(langStr(39, False), NORMAL)
            Return True
        End Select

      End If

      FillHolesListAfterBuildModel(objRevisions.objECAD.Boards(0).PlatedHoles, False)
      nComps = objRevisions.objECAD.Boards(0).nPlatedHoles - objRevisions.objECAD.Boards(0).nFilteredPlatedHoles()

      If nComps > 0 Then

        ShowFeedback(langStr(50, CStr(nComps), False), NORMAL)

        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.PLATED_HOLE, red, green, blue, saturation)

        ' Plated holes always come after non-plated holes, each with its own colour and feature
        ' name.
        BuildStage = ModelBaseComponent(objRevisions.objECAD.Boards(0).PlatedHoles, 1, boardOrientation, clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.PLATED_HOLE), red, green, blue, saturation, True, False)

        Select Case BuildStage
          Case 0
            ShowFeedback(langStr(51, CStr(nComps), False), 18)
          Case 1
            ShowFeedback(langStr(52, False), ERR)
          Case 2
            ShowFeedback(langStr(8, False), NORMAL)
            objRevisions.BuildStage = eBuildStage.DoBoardOnly
          Case 3
            ShowFeedback(langStr(39, False), NORMAL)
            Return True
        End Select

      End If

      ' Keepins, keepouts, component groups and other outlines are built only when this option is
      ' on. Each group below follows the same loop-and-report pattern.
      If clsOptions.Instance.KeepoutsAsFeatures Then

        ' Router Keepins
        nComps = objRevisions.objECAD.Boards(0).nRouteKeepIns - objRevisions.objECAD.Boards(0).nFilteredRouteKeepIns()

        ' nComps counts only unfiltered items, but the loop below visits every index up to the
        ' full count. The number in the message can therefore be lower than the number of calls
        ' made.
        If nComps > 0 Then

          ShowFeedback(langStr(9, nComps, False), NORMAL)

          ' The stage starts at 0 so that a loop which finishes with no failure reports success.
          BuildStage = 0

          For n = 0 To objRevisions.objECAD.Boards(0).nRouteKeepIns - 1

            'Note: do not transform keepins to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).RouteKeepIns(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              ' After each item the stage stored in objRevisions is read back. A value above 1
              ' stops the loop and is reported by the Select below; otherwise the stage is reset
              ' to 0 so a stored 1 is not reported as an error.
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If

            ' Progress is reported as items done out of the full count, for example 1 of 4 up to 4
            ' of 4. An early exit skips the update for the item that stopped the loop.
            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nRouteKeepIns)

          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(99, nComps, False), 19)
            Case 1
              ShowFeedback(langStr(100, False), ERR)
            Case 2
              ShowFeedback(langStr(101, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select

        End If

        ' Component Keepins
        nComps = objRevisions.objECAD.Boards(0).nCompKeepIns - objRevisions.objECAD.Boards(0).nFilteredCompKeepIns()
        ' Component keepins use the same pattern as router keepins, with their own messages and
        ' their own count.
        If nComps > 0 Then

          ShowFeedback(langStr(102, nComps, False), NORMAL)

          BuildStage = 0

          For n = 0 To objRevisions.objECAD.Boards(0).nCompKeepIns - 1

            'Note: do not transform keepins to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).CompKeepIns(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If

            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nCompKeepIns)

          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(103, nComps, False), 19)
            Case 1
              ShowFeedback(langStr(104, False), ERR)
            Case 2
              ShowFeedback(langStr(105, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select
        End If

        ' Router Keepouts
        nComps = objRevisions.objECAD.Boards(0).nRouteKeepOuts - objRevisions.objECAD.Boards(0).nFilteredRouteKeepouts()

        ' Each keepout kind below uses this same pattern: unfiltered count, message, loop over all
        ' items, and a shared stage check.
        If nComps > 0 Then

          ShowFeedback(langStr(106, nComps, False), NORMAL)

          BuildStage = 0

          For n = 0 To objRevisions.objECAD.Boards(0).nRouteKeepOuts - 1

            'Note: do not transform keepouts to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).RouteKeepOuts(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If

            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nRouteKeepOuts)

          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(107, nComps, False), 19)
            Case 1
              ShowFeedback(langStr(108, False), ERR)
            Case 2
              ShowFeedback(langStr(109, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select

        End If

        ' Component Keepouts
        nComps = objRevisions.objECAD.Boards(0).nCompKeepOuts - objRevisions.objECAD.Boards(0).nFilteredCompKeepouts()

        If nComps > 0 Then

          ShowFeedback(langStr(110, nComps, False), NORMAL)

          BuildStage = 0

          For n = 0 To objRevisions.objECAD.Boards(0).nCompKeepOuts - 1

            'Note: do not transform keepouts to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).CompKeepOuts(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If

            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nCompKeepOuts)

          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(111, nComps, False), 19)
            Case 1
              ShowFeedback(langStr(112, False), ERR)
            Case 2
              ShowFeedback(langStr(113, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select
        End If

        ' Via Keepouts
        nComps = objRevisions.objECAD.Boards(0).nViaKeepOuts - objRevisions.objECAD.Boards(0).nFilteredViaKeepouts()

        If nComps > 0 Then

          ShowFeedback(langStr(114, nComps, False), NORMAL)

          BuildStage = 0

          For n = 0 To objRevisions.objECAD.Boards(0).nViaKeepOuts - 1

            'Note: do not transform keepouts to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).ViaKeepOuts(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If

            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nViaKeepOuts)

          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(115, nComps, False), 19)
            Case 1
              ShowFeedback(langStr(116, False), ERR)
            Case 2
              ShowFeedback(langStr(117, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select

        End If

        ' Trace Keepouts
        nComps = objRevisions.objECAD.Boards(0).nTraceKeepOuts - objRevisions.objECAD.Boards(0).nFilteredTraceKeepouts()

        If nComps > 0 Then

          ShowFeedback(langStr(118, nComps, False), NORMAL)

          BuildStage = 0

          For n = 0 To objRevisions.objECAD.Boards(0).nTraceKeepOuts - 1

            'Note: do not transform keepouts to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).TraceKeepOuts(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If

            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nTraceKeepOuts)

          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(119, nComps, False), 19)
            Case 1
              ' Unlike the other groups, the trace keepout error and board-only messages also
              ' receive the item count.
              ShowFeedback(langStr(120, nComps, False), ERR)
            Case 2
              ShowFeedback(langStr(121, nComps, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select

        End If

        ' Test Point Keepouts
        nComps = objRevisions.objECAD.Boards(0).nTestPKeepOuts - objRevisions.objECAD.Boards(0).nFilteredTestPKeepouts()

        If nComps > 0 Then

          ShowFeedback(langStr(122, nComps, False), NORMAL)

          BuildStage = 0

          For n = 0 To objRevisions.objECAD.Boards(0).nTestPKeepOuts - 1

            'Note: do not transform keepouts to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).TestPKeepOuts(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If

            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nTestPKeepOuts)

          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(123, nComps, False), 19)
            Case 1
              ShowFeedback(langStr(124, False), ERR)
            Case 2
              ShowFeedback(langStr(125, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select

        End If

        ' Silks keepouts
        nComps = objRevisions.objECAD.Boards(0).nSilkKeepOuts - objRevisions.objECAD.Boards(0).nFilteredSilkKeepouts()

        If nComps > 0 Then

          ShowFeedback(langStr(126, nComps, False), NORMAL)

          BuildStage = 0

          For n = 0 To objRevisions.objECAD.Boards(0).nSilkKeepOuts - 1

            'Note: do not transform keepouts to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).SilkKeepOuts(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If

            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nSilkKeepOuts)

          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(127, nComps, False), 19)
            Case 1
              ShowFeedback(langStr(128, False), ERR)
            Case 2
              ShowFeedback(langStr(129, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select

        End If

        ' Hole keepouts
        nComps = objRevisions.objECAD.Boards(0).nHoleKeepOuts - objRevisions.objECAD.Boards(0).nFilteredHoleKeepouts()

        If nComps > 0 Then

          ShowFeedback(langStr(130, nComps, False), NORMAL)

          BuildStage = 0

          For n = 0 To objRevisions.objECAD.Boards(0).nHoleKeepOuts - 1

            'Note: do not transform keepouts to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).HoleKeepOuts(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If

            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nHoleKeepOuts)

          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(131, nComps, False), 19)
            Case 1
              ShowFeedback(langStr(132, False), ERR)
            Case 2
              ShowFeedback(langStr(133, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select

        End If

        ' Soldermask keepouts
        nComps = objRevisions.objECAD.Boards(0).nSoldermaskKeepOuts - objRevisions.objECAD.Boards(0).nFilteredSoldermaskKeepouts()

        ' Soldermask keepouts use the same pattern with their own message numbers.
        If nComps > 0 Then

          ShowFeedback(langStr(2707, nComps, False), NORMAL)

          BuildStage = 0

          For n = 0 To objRevisions.objECAD.Boards(0).nSoldermaskKeepOuts - 1

            'Note: do not transform keepouts to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If

            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nSoldermaskKeepOuts)

          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(2708, nComps, False), 19)
            Case 1
              ShowFeedback(langStr(2709, False), ERR)
            Case 2
              ShowFeedback(langStr(2710, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select

        End If

        ' Component Groups
        nComps = objRevisions.objECAD.Boards(0).nCompGroups - objRevisions.objECAD.Boards(0).nFilteredCompGroups()

        ' Component groups go through ModelKeepoutFeature too, so they are modelled like keepouts
        ' and use the same stage handling.
        If nComps > 0 Then

          ShowFeedback(langStr(1146, nComps, False), NORMAL)

          BuildStage = 0
          For n = 0 To objRevisions.objECAD.Boards(0).nCompGroups - 1

            'Note: do not transform Component Groups to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).CompGroups(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If
            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nCompGroups)
          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(1147, nComps, False), 19)
            Case 1
              ShowFeedback(langStr(1148, False), ERR)
            Case 2
              ShowFeedback(langStr(1149, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select
        End If

        ' Other outlines
        nComps = objRevisions.objECAD.Boards(0).nOtherOutlines - objRevisions.objECAD.Boards(0).nFilteredOtherOutlines()

        ' Other outlines are the last group built under the keepout option.
        If nComps > 0 Then

          ShowFeedback(langStr(134, nComps, False), NORMAL)

          BuildStage = 0

          For n = 0 To objRevisions.objECAD.Boards(0).nOtherOutlines - 1

            'Note: do not transform Other Outlines to absolute
            If ModelKeepoutFeature(objRevisions.objECAD.Boards(0).OtherOutlines(n), boardOrientation, n) = False Then
              BuildStage = 1
              Exit For
            Else
              BuildStage = objRevisions.BuildStage
              If BuildStage > 1 Then Exit For
              BuildStage = 0
            End If

            ProgressBarValue(n + 1, objRevisions.objECAD.Boards(0).nOtherOutlines)

          Next

          Select Case BuildStage
            Case 0
              ShowFeedback(langStr(135, nComps, False), 19)
            Case 1
              ShowFeedback(langStr(136, False), ERR)
            Case 2
              ShowFeedback(langStr(137, False), NORMAL)
              objRevisions.BuildStage = eBuildStage.DoBoardOnly
            Case 3
              ShowFeedback(langStr(39, False), NORMAL)
              Return True
          End Select

        End If

      End If

      Dim m_boardProperties() As clsProperty

      ' Add user defined solidworks properties
      m_boardProperties = GetCustomPropertiesFromOptions( _
          objRevisions.objECAD.Boards(0), _
          objRevisions.objECAD.Layers)

      If m_boardProperties Is Nothing = False Then
        For Each prop As clsProperty In m_boardProperties
          ' Each property is added with an empty first argument, which is the same for every
          ' property in the loop.
          Call objCADInterface.AddCustomProperty("", prop.Name, prop.Value)
        Next
      End If

      ' Alignment runs last, after every feature exists, and uses the same orientation the
      ' features were built with. Cancelled runs return before this point and never reach it.
      Call objCADInterface.SetCurrentAssyAlignment(boardOrientation)

      Return True
    Catch ex As Exception

      ' Any exception in any step ends the build here with False and no feedback message, so the
      ' model may be left partly built.
      Return False

    End Try

  End Function

#End Region


End Class
