Imports swCADFunc
Imports cwUDTDEF
Imports cwFilterCtl
Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.IO
Imports cwDatabase
Imports cwLibrary
Imports cwOptions

Partial Public Class frmCWMain

    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region "Class Level Variable Declarations"

#End Region

#Region "Private Methods"

    Private Function ConvertUnits(ByVal value As Double, ByVal unitStringIn As String, ByVal unitStringOut As String) As Double

        ' Returns the value unchanged when either unit is not listed, or when both units are the
        ' same (for example "mm" to "mm"). Matching is case-sensitive to the listed spellings
        ' only, so "INCH" or "Mm" pass through unconverted.
        ConvertUnits = value

        'Convert units
        Select Case unitStringIn
            Case "m", "M"
                Select Case unitStringOut
                    Case "mm", "MM"
                        ConvertUnits = value * 1000.0
                    Case "inch", "Inch", """"
                        ConvertUnits = value * 1000.0 / 25.4
                    Case "mil", "mils", "MIL", "MILS"
                        ' 1 m is 1000 mm and 1 mil is 0.0254 mm, so 0.001 m gives 1 / 0.0254,
                        ' about 39.37 mils.
                        ConvertUnits = value * 1000.0 / 0.0254
                    Case Else
                        'could be something like nm or other unknown metric units
                        'return the value unconverted
                End Select
            Case "mm", "MM"
                Select Case unitStringOut
                    Case "m", "M"
                        ConvertUnits = value / 1000.0
                    Case "inch", "Inch", """"
                        ConvertUnits = value / 25.4
                    Case "mil", "mils", "MIL", "MILS"
                        ' For example, 0.035 mm gives about 1.378 mils.
                        ConvertUnits = value / 0.0254
                    Case Else
                        'could be something like nm or other unknown metric units
                        'return the value unconverted
                End Select
            Case "inch", "Inch", """"
                Select Case unitStringOut
                    Case "mm", "MM"
                        ConvertUnits = value * 25.4
                    Case "m", "M"
                        ConvertUnits = value * 25.4 / 1000.0
                    Case "mil", "mils", "MIL", "MILS"
                        ConvertUnits = value * 1000.0
                    Case Else
                        'could be something like nm or other unknown metric units
                        'return the value unconverted
                End Select
            Case "mil", "mils", "MIL", "MILS"
                Select Case unitStringOut
                    Case "mm", "MM"
                        ' For example, 50 mil gives 0.05 inch, which is 1.27 mm.
                        ConvertUnits = value / 1000.0 * 25.4
                    Case "m", "M"
                        ConvertUnits = value / 1000.0 * 0.0254
                    Case "inch", "Inch", """"
                        ConvertUnits = value / 1000.0
                    Case Else
                        'could be something like nm or other unknown metric units
                        'return the value unconverted
                End Select
        End Select

    End Function

    Private Function StripUnitsAndQuotes(ByVal val As String, ByVal units As String) As String

        If val <> "" Then
            ' Quotes are only stripped when both ends have one. Trim then removes every leading
            ' and trailing quote, not just one pair.
            If val.StartsWith("""") And val.EndsWith("""") Then
                val = val.Trim(""""c)
            End If
            If units <> "" Then
                ' When units are given, the whole value comes back upper-case and the unit text is
                ' removed wherever it appears, not only at the end. For example, "2.5 mm" in
                ' quotes with units "mm" gives "2.5". With no units, case is kept and only the
                ' quotes go.
                val = val.ToUpper
                val = val.Replace(units.ToUpper, "")
                val = val.TrimEnd(" "c)

            End If
        End If

        Return val

    End Function

    ''' <summary>
    ''' Merges the component's schematic properties with the thermal property rows from options. It
    ''' returns the resulting array, which can be Nothing when there are no properties and no option
    ''' rows.
    ''' </summary>
    Private Function GetCustomPropertiesFromOptions(ByVal ComponentIn As clsBaseComponent, ByVal layers() As clsLayer) As clsProperty()

        Dim properties() As clsProperty = Nothing
        Dim thermalPropNames() As String = Nothing
        Dim thermalPropTypes() As String = Nothing
        Dim thermalPropAttributes() As String = Nothing
        Dim thermalPropValues() As String = Nothing
        Dim thermalPropUnits() As String = Nothing
        Dim copyProperty As Boolean = False
        Dim propertyCount As Integer = 0
        Dim boardHeight As Double = 0.0
        Dim layerNum As Integer = 0

        'Is the component a connector and if so only add thermal properties to the model, because of issues 
        'with symbol properties being copied to the first occurence of instance objects when opening files 
        'containing symbols with properties and which were inserted into other schematic pages.
        'Normally we don't add properties or attributes etc. to connector cavity objects, only to the 
        'connector top level object, but when copying say a thermal property which exists as a symbol
        'attribute or property on the connector, we must add the property/attribute to all instances of 
        'the schematic symbol. 
        Call cwOPTDEF.clsOptions.Instance.GetThermalPropertyOptions(ComponentIn.Type = cwUDTDEF.clsBaseComponent.ComponentType.ConnectorComponent, _
                                                                    thermalPropNames, _
                                                                    thermalPropTypes, _
                                                                    thermalPropAttributes, _
                                                                    thermalPropValues, _
                                                                    thermalPropUnits)

        'Copy existing custom schematic properties and attributes to the model
        properties = ComponentIn.Properties

        ' The types, attributes, values and units arrays are indexed by i alongside the names, so
        ' each must be at least as long as thermalPropNames.
        If Not thermalPropNames Is Nothing Then

            For i As Integer = 0 To thermalPropNames.Length - 1

                copyProperty = False

                'Attempt to find the property matching source in the custom properties array 
                If Not properties Is Nothing Then
                    ' propertyCount tracks the current array length. While properties is Nothing
                    ' it stays 0, so the first Resize creates a one-element array.
                    propertyCount = properties.Length
                    For Each prop As clsProperty In properties
                        ' Blank names on either side are skipped so that an empty schematic name
                        ' never matches an empty option name.
                        If prop.Name <> "" And thermalPropNames(i) <> "" Then 'added checking as was matching empty schematic properties for example ModelType is not in the Options properties list and if present in the schematic would be copied from source using name ""
                            If prop.Name.ToUpper = thermalPropNames(i).ToUpper Then
                                ' With no attribute name, the property keeps its schematic name
                                ' and value but still counts as copied, so nothing is added for
                                ' this row.
                                If thermalPropAttributes(i) <> "" Then
                                    prop.Name = thermalPropAttributes(i)
                                    ' An existing value is kept with units and quotes stripped.
                                    ' Only a blank value takes the default from options.
                                    If prop.Value = "" Then 'added conditional as was overwriting built in SW properties, such as Height with with Attribute name like Connector_Height and setting the value as blank above
                                        prop.Value = thermalPropValues(i)
                                    Else
                                        prop.Value = StripUnitsAndQuotes(prop.Value, thermalPropUnits(i))
                                    End If
                                End If
                                copyProperty = True
                                ' Only the first property whose name matches is handled for each
                                ' option row.
                                Exit For 'custom property for source attribute was found
                            End If
                        End If
                    Next
                End If

                If Not copyProperty Then
                    'If the property was not found and copied above try finding a match using the Geometry options. 
                    'This way we make sure that we add the property with the correct format as specified by the 
                    'user in options.
                    'Note that we need to do a crude attempt to match some properties that we normally do not look
                    'up and assign initially in the process of computing the component. Some well known properties
                    'for example are explicitly looked up and assigned like say "HasLayers" and "LayerThickness[n]"
                    'For this reason, in order to include these properties in the custom properties or optional properties
                    'which are copied to the model, we need to get values on the fly and manually add or assign them here.
                    If cwOPTDEF.clsOptions.Instance.IsBoardHeightProperty(thermalPropNames(i)) Then
                        ' These layer-derived rows add nothing when layers is Nothing, and the
                        ' ElseIf chain then never reaches the final Else. ModelComponent passes
                        ' Nothing, so from there these rows produce no property.
                        If Not layers Is Nothing Then
                            For Each layer As clsLayer In layers
                                ' Sum of the layer heights, taken as mm and converted to the row's
                                ' units. For example, layers of 0.035, 1.5 and 0.035 mm give 1.57
                                ' mm, or about 61.81 mils.
                                boardHeight = boardHeight + ConvertUnits(layer.height, "mm", thermalPropUnits(i))
                            Next
                            ' Array.Resize allocates a new array and copies the elements, so the
                            ' caller must use the returned array rather than
                            ' ComponentIn.Properties.
                            System.Array.Resize(properties, propertyCount + 1)
                            properties(propertyCount) = New clsProperty
                            properties(propertyCount).Name = thermalPropAttributes(i)
                            properties(propertyCount).Value = CStr(boardHeight)
                            propertyCount = propertyCount + 1
                        End If
                    ElseIf cwOPTDEF.clsOptions.Instance.IsNoLayersProperty(thermalPropNames(i)) Then
                        If Not layers Is Nothing Then
                            System.Array.Resize(properties, propertyCount + 1)
                            properties(propertyCount) = New clsProperty
                            properties(propertyCount).Name = thermalPropAttributes(i)
                            properties(propertyCount).Value = CStr(layers.Length)
                            propertyCount = propertyCount + 1
                        End If
                    ElseIf cwOPTDEF.clsOptions.Instance.IsLayerThicknessProperty(thermalPropNames(i)) Then
                        If Not layers Is Nothing Then
                            For Each layer As clsLayer In layers
                                layerNum = layerNum + 1
                                System.Array.Resize(properties, propertyCount + 1)
                                properties(propertyCount) = New clsProperty
                                ' Layers are numbered from 1. An attribute "LayerThickness[n]"
                                ' with three layers yields LayerThickness1, LayerThickness2 and
                                ' LayerThickness3.
                                properties(propertyCount).Name = thermalPropAttributes(i).Replace("[n]", layerNum.ToString)
                                properties(propertyCount).Value = ConvertUnits(layer.height, "mm", thermalPropUnits(i)).ToString
                                propertyCount = propertyCount + 1
                            Next
                            ' Reset so the next per-layer row also starts numbering at 1.
                            layerNum = 0
                        End If
                    ElseIf cwOPTDEF.clsOptions.Instance.IsLayerTypeProperty(thermalPropNames(i)) Then
                        If Not layers Is Nothing Then
                            For Each layer As clsLayer In layers
                                layerNum = layerNum + 1
                                System.Array.Resize(properties, propertyCount + 1)
                                properties(propertyCount) = New clsProperty
                                properties(propertyCount).Name = thermalPropAttributes(i).Replace("[n]", layerNum.ToString)
                                properties(propertyCount).Value = layer.type.ToString
                                propertyCount = propertyCount + 1
                            Next
                            layerNum = 0
                        End If
                    ElseIf cwOPTDEF.clsOptions.Instance.IsLayerConductivePercentageProperty(thermalPropNames(i)) Then
                        If Not layers Is Nothing Then
                            For Each layer As clsLayer In layers
                                layerNum = layerNum + 1
                                System.Array.Resize(properties, propertyCount + 1)
                                properties(propertyCount) = New clsProperty
                                properties(propertyCount).Name = thermalPropAttributes(i).Replace("[n]", layerNum.ToString)
                                properties(propertyCount).Value = layer.conductivePercentage.ToString
                                propertyCount = propertyCount + 1
                            Next
                            layerNum = 0
                        End If
                    Else
                        ' An option row with no schematic match is added under its attribute name
                        ' with the default value from options.
                        System.Array.Resize(properties, propertyCount + 1)
                        properties(propertyCount) = New clsProperty
                        properties(propertyCount).Name = thermalPropAttributes(i)
                        properties(propertyCount).Value = thermalPropValues(i)
                        propertyCount = propertyCount + 1
                    End If

                End If

            Next

        End If

        GetCustomPropertiesFromOptions = properties

    End Function

    ''' <summary>
    ''' Returns False on any exception. CAD calls already made before the failure are left as they
    ''' are.
    ''' </summary>
    Private Function ModelComponent(ByRef ComponentIn As clsComponent) As Boolean

        Dim r As Byte
        Dim g As Byte
        Dim b As Byte
        Dim t As Byte

        ModelComponent = False

        Try


            'set orientation based on folder split
            If IsNothing(ComponentIn.Orientation) Then ComponentIn.Orientation = cwOPTDEF.clsOptions.Instance.Orientation
            ' Orientation is narrowed to Byte for the CAD calls below.
            Dim iOrientation As Byte = ComponentIn.Orientation

            'set colours based on component type
            cwOPTDEF.clsOptions.Instance.GetComponentColour(False, ComponentIn, r, g, b, t)


            'model component geometry (only for first sketch, then get thickness for the rest)
            objCADInterface.ModelGeometry(ComponentIn, 1, iOrientation, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(ComponentIn.Type), r, g, b, t, False, "", "")

            'at this point all of the instances are the same, this part only gets run first time at default height of each instance object

            If ComponentIn.nPins > 0 Then

                'need to set sketch colour first based on layer type
                cwOPTDEF.clsOptions.Instance.GetGeometryColour(False, cwUDTDEF.clsBaseComponent.ComponentType.pin, r, g, b, t)

                'need to first model (the first object in the array) to set the reference for each new model
                t = ModelBaseComponent(ComponentIn.Pins, 0, iOrientation, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.pin), r, g, b, t, False)
            End If


            'Add the component configurations (maybe), component geometry for the different instance heights
            If System.IO.File.Exists(ComponentIn.CADPath) Then
                'Need to first check for non default instance component heights previously set and keep that geometry
                'if they exist, otherwise there is a potential for errors if a part has different instance geometry 
                'for a keepout that is different than the default height, that gets deleted in error otherwise if
                'the component has and instance with a non-default instance height.
                Dim NonDefaultInstanceHeight As Boolean = False
                ' Any instance with InstanceHeight above 0 counts as non-default. A height of 0 or
                ' less means the default height.
                For i As Integer = 0 To ComponentIn.Instances.Count - 1
                    If ComponentIn.Instances(i).InstanceHeight > 0 Then
                        NonDefaultInstanceHeight = True
                        Exit For
                    End If
                Next
                ' For an existing file where every instance has the default height, the
                ' configurations are left untouched.
                If NonDefaultInstanceHeight Then
                    objCADInterface.CheckAndAddComponentConfigurations(ComponentIn)
                End If
            Else
                'Add the component configurations
                objCADInterface.AddComponentConfigurations(ComponentIn)
            End If

            'Add CircuitWorks custom properties
            objCADInterface.AddCustomProperty("", "CW_Number", ComponentIn.PartNumber)
            objCADInterface.AddCustomProperty("", "CW_Name", ComponentIn.Name)
            'add package block info - component name will be list of variants (if applicable)
            'part number package name is filled in with the original package name because the variants have different part numbers
            objCADInterface.AddCustomProperty("", cwOPTDEF.clsOptions.Instance.PropPackageName, ComponentIn.Name)
            objCADInterface.AddCustomProperty("", cwOPTDEF.clsOptions.Instance.PropPartNumber, ComponentIn.PartNumber)

            ' DisplayUnits 0 writes the height unchanged. Any other value divides by 0.0254, the
            ' same factor ConvertUnits uses for mm to mils, so 1.27 becomes 50.
            If cwOPTDEF.clsOptions.Instance.DisplayUnits = 0 Then
                objCADInterface.AddNumericCustomProperty("", cwOPTDEF.clsOptions.Instance.PropCompHeight, ComponentIn.Height)
            Else
                objCADInterface.AddNumericCustomProperty("", cwOPTDEF.clsOptions.Instance.PropCompHeight, ComponentIn.Height / 0.0254)
            End If

            'Copy custom schematic properties and attributes specified in options to the model
            ComponentIn.Properties = GetCustomPropertiesFromOptions(ComponentIn, Nothing)
            'and manually add any other properties that were not copied but need to exist in the model
            ComponentIn.nProperties = If(ComponentIn.Properties Is Nothing, 0, ComponentIn.Properties.Length)
            For i As Integer = 0 To ComponentIn.nProperties - 1
                objCADInterface.AddCustomProperty("", ComponentIn.Properties(i).Name, ComponentIn.Properties(i).Value)
            Next

            ModelComponent = True

        Catch ex As Exception

            ModelComponent = False

        End Try

    End Function

    ''' <summary>
    ''' This method has no Try block, so exceptions from options or ModelGeometry reach the caller,
    ''' unlike ModelKeepoutPart. The result is ModelGeometry's return value.
    ''' </summary>
    Private Function ModelKeepoutFeature(ByRef KeepoutIn As clsKeepout, ByVal Orientation As Byte, ByVal ArrayNo As Integer) As Boolean

        Dim KeepoutName As String
        Dim r As Byte
        Dim g As Byte
        Dim b As Byte
        Dim t As Byte

        ' A filtered-out keepout returns False without modelling, which the caller sees the same
        ' way as a failed feature.
        If KeepoutIn.IsFilteredOut Then Exit Function

        'set colours
        cwOPTDEF.clsOptions.Instance.GetGeometryColour(False, KeepoutIn.Type, r, g, b, t)

        KeepoutName = KeepoutIn.Name
        If KeepoutName = "" Then
            ' ArrayNo is zero-based but names are numbered from 1, so ArrayNo 0 gives the feature
            ' name followed by " 1".
            KeepoutName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(KeepoutIn.Type) + " " + CStr(ArrayNo + 1)
            If (KeepoutIn.Type = cwUDTDEF.clsBaseComponent.ComponentType.kRouteKeepin) Or _
                (KeepoutIn.Type = cwUDTDEF.clsBaseComponent.ComponentType.kRouteKeepout) Then
                If KeepoutIn.RoutingLayersAsString <> "" Then
                    'Add the keepout's layer info to ensure it is unique in the name and so we can fix it later in code
                    KeepoutName = KeepoutName + "-" + KeepoutIn.RoutingLayersAsString
                End If
            End If
        End If

        ' The check is a case-sensitive Contains. Any name lacking the type's feature name gets it
        ' as a prefix.
        If Not KeepoutName.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(KeepoutIn.Type)) Then
            KeepoutName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(KeepoutIn.Type) + " " + KeepoutName
        End If

        'model component keepout
        ModelKeepoutFeature = objCADInterface.ModelGeometry(KeepoutIn, 1, Orientation, KeepoutName, r, g, b, t, False, "", "")

    End Function

    ''' <summary>
    ''' Returns True whenever no exception occurs; the result of ModelGeometry is not checked.
    ''' Unlike ModelKeepoutFeature, the name carries no array number.
    ''' </summary>
    Private Function ModelKeepoutPart(ByRef KeepoutIn As clsKeepout) As Boolean

        Dim Orientation As Byte

        Dim r As Byte
        Dim g As Byte
        Dim b As Byte
        Dim t As Byte

        ModelKeepoutPart = False

        Try
            'set orientation
            Orientation = KeepoutIn.Orientation

            'set colours
            cwOPTDEF.clsOptions.Instance.GetGeometryColour(False, KeepoutIn.Type, r, g, b, t)

            'model component keepout        
            If (KeepoutIn.Type = cwUDTDEF.clsBaseComponent.ComponentType.kRouteKeepin) Or _
                (KeepoutIn.Type = cwUDTDEF.clsBaseComponent.ComponentType.kRouteKeepout) Then
                'Add the keepout's layer info to ensure it is unique in the name and so we can fix it later in code
                objCADInterface.ModelGeometry(KeepoutIn, 1, Orientation, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(KeepoutIn.Type) + "-" + KeepoutIn.RoutingLayersAsString, r, g, b, t, False, "", "")
            Else
                ' Keepout types other than keepin and keepout use the bare feature name.
                objCADInterface.ModelGeometry(KeepoutIn, 1, Orientation, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(KeepoutIn.Type), r, g, b, t, False, "", "")
            End If


            ModelKeepoutPart = True
        Catch ex As Exception
            ModelKeepoutPart = False
        End Try

    End Function

    Private Function ModelBaseComponent(ByRef BaseComponentsIn() As cwUDTDEF.clsBaseComponent, ByVal InsertNewSketch As Byte, ByVal OrientationIn As Byte, ByVal NameIn As String, ByVal Rval As Byte, ByVal Gval As Byte, ByVal Bval As Byte, ByVal Tval As Byte, ByVal ForceNegative As Boolean) As Byte

        ' Same as the full form with useOffsetInfo set to False.
        Return ModelBaseComponent(BaseComponentsIn, InsertNewSketch, OrientationIn, NameIn, Rval, Gval, Bval, Tval, False, ForceNegative)

    End Function

    Private Function ModelBaseComponent(ByRef BaseComponentsIn() As cwUDTDEF.clsBaseComponent, ByVal InsertNewSketch As Byte, ByVal OrientationIn As Byte, ByVal NameIn As String, ByVal Rval As Byte, ByVal Gval As Byte, ByVal Bval As Byte, ByVal Tval As Byte, ByVal useOffsetInfo As Boolean, ByVal ForceNegative As Boolean) As Byte

        ' Passes False for the trailing flag of the full overload.
        Return ModelBaseComponent(BaseComponentsIn, InsertNewSketch, OrientationIn, NameIn, Rval, Gval, Bval, Tval, useOffsetInfo, ForceNegative, False)

    End Function

#End Region

End Class
