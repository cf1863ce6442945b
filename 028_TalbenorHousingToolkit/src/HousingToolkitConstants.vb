Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' Names and values the toolkit's files share: SIS property names, named lists, loci, filters,
''' schemas and cursors, profile keys and the values stored under them, and the item types.
''' </summary>
Friend Module HousingToolkitConstants

    ' SIS properties: of the document (4), an overlay (5), a dataset (6), a loaded schema (11),
    ' one of its columns (12) and the open item (0).
    Public Const GET_ATTRIBUTE_DATA As String = Desktop.constOVINFO_TEVES
    Public Const ciFunctionCount As String = Desktop.constOVINFO_TEVES
    Public Const SEARCH_NEW_INDEX As String = Desktop.constOVSET_CURRENT
    Public Const GET_NAMES As String = Desktop.constMPINFO_TEVES
    Public Const ciOvl_Name As String = Desktop.constMPINFO_TEVES
    Public Const GET_DATASET As String = Desktop.constMPINFO_DATASET
    ''' <summary>An overlay's dataset number, which is above 0 for an overlay that holds items.</summary>
    Public Const ciOvl_ObjectID As String = Desktop.constMPINFO_DATASET
    ''' <summary>An overlay's status; the toolkit looks for overlays of status 2 or above.</summary>
    Public Const ciOvl_Order As String = "_status&"
    ''' <summary>Set to -1 on the circle overlay the neighbour notification search makes.</summary>
    Public Const OVL_SEARCH_HOST As String = "NNTSearchHost&"
    ''' <summary>A document flag: 0 while the dispersal grid is built, -1 afterwards.</summary>
    Public Const locusOverlayList As String = "HousingToolkitLocusOverlay&"
    Public Const GET_FIELD_COUNT As String = "items"
    Public Const GET_FIELD_SHORT_NAME As String = "description"
    Public Const GET_FIELD_NAME As String = "formula"
    Public Const ciSchLookupCode As String = "formula"
    ''' <summary>The open item's id, read after Snap2D to tell whether it hit an item.</summary>
    Public Const GET_SNAP_HIT As String = "_id&"
    ''' <summary>A locus item's dispersal origin, when it has one.</summary>
    Public Const locusOriginX As String = "_centroidx#"
    Public Const locusOriginY As String = "_centroidy#"

    ' The Type of the items on the toolkit's point schemas.
    Public Const pointType As String = "3"
    Public Const areaType As String = "4"
    Public Const arealType As String = "5"

    ' Named lists.
    Public Const LIST_CIRCLES As String = "NNTCircles"
    Public Const LIST_SELECTION As String = "NNTSelection"
    Public Const LIST_ORIGINAL_SELECTION As String = "NNTOriginalSelection"
    Public Const LIST_TEMP As String = "NNTTemp"
    Public Const LIST_DELETE As String = "NNTDelete"
    Public Const LIST_CURSOR As String = "NNTCursor"
    Public Const LIST_CURRENT_DATASET As String = "NNTCurrent"
    Public Const LIST_SNAPS_TEMP As String = "NNTSnaps"
    Public Const LIST_ROWTEST As String = "NNTRowTest"
    Public Const LIST_COUNT_TEMP As String = "NNTCount"
    Public Const LIST_OVERLAY As String = "NNTOverlay"
    Public Const MapLocus As String = "HousingToolkitLoci"
    Public Const MapScatterPoints As String = "HousingToolkitScatterPoints"
    Public Const dispersedPoints As String = "HousingToolkitDispersed"
    Public Const sortedPointList As String = "HousingToolkitSorted"
    Public Const revisedPointList As String = "HousingToolkitRevised"
    Public Const pointsCaptureList As String = "HousingToolkitGrid"
    Public Const bufferList As String = "HousingToolkitBuffer"
    Public Const processList As String = "HousingToolkitProcess"

    ' Loci, filters, a cursor, schemas, snap codes and temporary overlays.
    Public Const VL_SEARCH_LOOKUP As String = "NNTSearchLocus"
    Public Const VL_DESELECT As String = "NNTDeselectLocus"
    Public Const boundaryLocus As String = "HousingToolkitBoundary"
    Public Const PROPERTY_FILTER_NAME As String = "NNTLayerFilter"
    Public Const locusFilter As String = "HousingToolkitLocusFilter"
    Public Const locusFilterExpression As String = "Type= ='" & areaType & "' Or Type= ='" & arealType & "'"
    Public Const CURSOR_TEMP As String = "NNTCursor"
    Public Const SCHEMA_TEMP As String = "NNTSchema"
    Public Const FNS_SDX_SCH_LKP As String = "HousingToolkitLookup"
    Public Const SNAP_CONTEXT_NAME As String = "NNTSnap"
    Public Const pointsCaptureOverlay As String = "HousingToolkitGrid"
    Public Const captureThresholdLayer As String = "HousingToolkitThreshold"

    ' Drawing: the pen and shape DrawList highlights an item with.
    Public Const DRAW_MODE As String = Loader.BOUNDARY_PEN
    Public Const DRAW_FULL As String = ""
    ''' <summary>The separator GetCursorFieldValues puts between an item's values.</summary>
    Public Const FLD_BOUNDARY_VERTICES As String = "~"

    ' The overlay picker (ShowUI) and its JSON parameters.
    Public Const FNCL_SHOWNOLOBJ As String = "PickOverlay"
    Public Const cINDEX_OVERLAYILLUSTRATION As String = "Overlay"
    Public Const cENCLOSING_BRACE_LEFT As String = "{"
    Public Const FNCL_JASONNOL_OBJ_ID As String = """NolObject"""
    Public Const FNCL_JASONNOL_NAME As String = ",""Name"""
    Public Const FNCL_JASONNOL_ORDER As String = ",""Order"""
    Public Const cPAIR_JSON_VALUE As String = ":""{0}"""
    Public Const cPAIR_JSONNVALUE As String = ":{0}"

    ' Overlays the dispersal makes or passes over.
    Public Const SisHousingToolkitDispersedOverlay As String = "Dispersed points"
    Public Const connectionListOverlay As String = "Connection list"
    Public Const polygonListOverlay As String = "Polygon list"

    ' Profile keys and the values stored under them.
    Public Const SisHousingToolkitFolder As String = "SisHousingToolkitFolder"
    Public Const SisHousingToolkitDISPERSEALLPOINTSIN As String = "SisHousingToolkitDisperseAllPointsIn"
    Public Const SisHousingToolkitSampleLayerEnable As String = "SisHousingToolkitSampleLayer"
    Public Const SisHousingToolkitSampleFeatureEnable As String = "SisHousingToolkitSampleFeature"
    Public Const SisHousingToolkitSamplingMethodEnable As String = "SisHousingToolkitSamplingMethod"
    Public Const SisHousingToolkitSamplingMethodLocusPoints As String = "LocusPoints"
    Public Const SisHousingToolkitSamplingMethodGridPattern As String = "GridPattern"
    Public Const SisHousingToolkitYES As String = "YES"
    Public Const SisHousingToolkitNO As String = "NO"
    Public Const hrSamplingMethodLocusDistance As String = "hrSamplingMethodLocusDistance"
    Public Const hrSamplingMethodGridSpacing As String = "hrSamplingMethodGridSpacing"
    Public Const hrSamplingMethodDeclutterDistance As String = "hrSamplingMethodDeclutterDistance"
    Public Const hrSamplingMethodLocusThresholdSizeEnable As String = "hrSamplingMethodLocusThresholdSize"

End Module

''' <summary>
''' String resources the first commit does not hold: each hands back its own name.
''' </summary>
Friend NotInheritable Class GPD
    Public Const MP53654 As String = "MP53654"
End Class

Friend NotInheritable Class helper
    Public Const PROCESSCANCELLEDPLEASEREPORTTHIS As String = "PROCESSCANCELLEDPLEASEREPORTTHIS"
    Public Const WOULDYOULIKETOCONTINUEANYWEWILLSTILLTRYTOPLACEADDRESSES As String = "WOULDYOULIKETOCONTINUEANYWEWILLSTILLTRYTOPLACEADDRESSES"
End Class
