' Holds ribbon tab captions and ids as string constants, paired as XxxName and XxxId. Every
' caption constant has a matching id, while SectionViewCreationMSId stands alone. Each id is a
' prefix, a dot, then a tab identifier, and related tabs share a prefix. The class has no methods,
' so any matching against the ribbon happens in code that reads these values. Because the values
' are Const, they are compiled into the code that uses them, and a changed value only takes effect
' there after that code is rebuilt.
Namespace Constants
Public Class TabNames
    ''' <summary>
    ''' A caption and its id cannot be derived from each other: Home's id ends in
    ''' ID_TabSourceNewTab2, not Home. When a tab changes, both constants must be edited together.
    ''' </summary>
    Public Const HomeName As String = "Home"

    Public Const HomeId As String = "AMPP.ID_TabSourceNewTab2"

    Public Const InsertName As String = "Insert"

    Public Const InsertId As String = "AMPP.ID_TabInsert"

    Public Const AnnotateName As String = "Annotate"

    ''' <summary>
    ''' Some ids are opaque RBN_ codes rather than readable words; they must be copied exactly,
    ''' since nothing in the caption predicts them.
    ''' </summary>
    Public Const AnnotateId As String = "AMPP.RBN_01741243"

    Public Const ParametricName As String = "Parametric"

    Public Const ParametricId As String = "AMPP.ID_TabParametric"

    Public Const ContentName As String = "Content"

    Public Const ContentId As String = "AMPP.ID_TabSourceNewTab4"

    ''' <summary>
    ''' Captions are kept exactly as written, spaces and punctuation included, so this one holds a
    ''' spaced hyphen between View and 2D.
    ''' </summary>
    Public Const View2DName As String = "View - 2D"

    Public Const View2DId As String = "AMPP.ID_TabView"

    Public Const OutputName As String = "Output"

    Public Const OutputId As String = "AMPP.ID_TabOutput"

    Public Const A360Name As String = "A360"

    Public Const A360Id As String = "AMPP.ID_TabCloud"

    Public Const CollaborateName As String = "Collaborate"

    Public Const CollaborateId As String = "AMPP.ID_TabCollaborate"

    ''' <summary>
    ''' The Vault and BIM 360 tabs each carry their own prefix before the dot, unlike the core tabs
    ''' above, which share one.
    ''' </summary>
    Public Const VaultName As String = "Vault"

    Public Const VaultId As String = "VAULT.ID_TabVault"

    Public Const BIM360Name As String = "BIM 360"

    Public Const BIM360Id As String = "BIM360.RBN_200_9BE99"

    ''' <summary>
    ''' The drawing view, section view and detail view groups below come in an MS and an INV
    ''' variant, each variant with its own caption and its own id.
    ''' </summary>
    Public Const DrawingViewsCreationMSName As String = "Drawing Views Creation - MS"

    Public Const DrawingViewsCreationMSId As String = "MODELDOC.ID_TabDrawingViewCreationMS"

    Public Const DrawingViewsCreationINVName As String = "Drawing Views Creation - INV"

    Public Const DrawingViewsCreationINVId As String = "MODELDOC.ID_TabDrawingViewCreationInv"

    Public Const DrawingViewsEditorMSName As String = "Drawing Views Editor - MS"

    Public Const DrawingViewsEditorMSId As String = "MODELDOC.ID_TabDrawingViewEditorMS"

    Public Const DrawingViewsEditorINVName As String = "Drawing Views Editor - INV"

    Public Const DrawingViewsEditorINVId As String = "MODELDOC.ID_TabDrawingViewEditorInv"

    ''' <summary>
    ''' This id has no caption constant beside it, unlike its neighbours, so code pairing captions
    ''' with ids finds no name for it.
    ''' </summary>
    Public Const SectionViewCreationMSId As String = "MODELDOC.ID_TabSectionViewCreationMS"

    Public Const SectionViewCreationINVName As String = "Section View Creation - INV"

    Public Const SectionViewCreationINVId As String = "MODELDOC.ID_TabSectionViewCreationInv"

    Public Const SectionViewEditorMSName As String = "Section View Editor – MS"

    Public Const SectionViewEditorMSId As String = "MODELDOC.ID_TabSectionViewEditorMS"

    Public Const SectionViewEditorINVName As String = "Section View Editor – INV"

    Public Const SectionViewEditorINVId As String = "MODELDOC.ID_TabSectionViewEditorInv"

    Public Const DetailViewCreationMSName As String = "Detail View Creation – MS"

    Public Const DetailViewCreationMSId As String = "MODELDOC.ID_TabDetailViewCreationMS"

    Public Const DetailViewCreationINVName As String = "Detail View Creation - INV"

    Public Const DetailViewCreationINVId As String = "MODELDOC.ID_TabDetailViewCreationInv"

    Public Const DetailViewEditorMSName As String = "Detail View Editor – MS"

    Public Const DetailViewEditorMSId As String = "MODELDOC.ID_TabDetailViewEditorMS"

    Public Const DetailViewEditorINVName As String = "Detail View Editor – INV"

    Public Const DetailViewEditorINVId As String = "MODELDOC.ID_TabDetailViewEditorInv"

    Public Const DrawingViewSelectionName As String = "Drawing View Selection"

    Public Const DrawingViewSelectionId As String = "MODELDOC.ID_TabDrawingViewSelection"

    Public Const ViewSketchName As String = "View Sketch"

    Public Const ViewSketchId As String = "MODELDOC.ID_TabViewSketchCreation"

    ''' <summary>
    ''' The contextual tab entries start here. Their ids mix readable ID_ stems with RBN_ codes, so
    ''' each must be taken as it stands.
    ''' </summary>
    Public Const BlockEditorContextualTabName As String = "Block Editor Contextual Tab"

    Public Const BlockEditorContextualTabId As String = "AMPP.ID_BlockEditorTab"

    Public Const BlockEditorCloseContextualMergedTabName As String = "Block Editor - Close Contextual Merged Tab"

    Public Const BlockEditorCloseContextualMergedTabId As String = "AMPP.ID_BlockEditorCloseTab"

    ''' <summary>
    ''' The underlay tabs use an ID_CTS- stem followed by the underlay kind, for example
    ''' ID_CTS-DGNUnderlay for DGN.
    ''' </summary>
    Public Const DGNUnderlayContextualTabName As String = "DGN Underlay Contextual Tab"

    Public Const DGNUnderlayContextualTabId As String = "AMPP.ID_CTS-DGNUnderlay"

    Public Const DWFUnderlayContextualTabName As String = "DWF Underlay Contextual Tab"

    Public Const DWFUnderlayContextualTabId As String = "AMPP.ID_CTS-DWFUnderlay"

    Public Const ExternalReferenceContextualTabName As String = "External Reference Contextual Tab"

    Public Const ExternalReferenceContextualTabId As String = "AMPP.ID_CTS-Xref"

    ''' <summary>
    ''' The three hatch tabs use RBN_ codes only, so the ids for creation, editing and the section
    ''' view variant differ only in their digits.
    ''' </summary>
    Public Const HatchCreationContextualTabName As String = "Hatch Creation Contextual Tab"

    Public Const HatchCreationContextualTabId As String = "AMPP.RBN_01738148"

    Public Const HatchEditorContextualTabName As String = "Hatch Editor Contextual Tab"

    Public Const HatchEditorContextualTabId As String = "AMPP.RBN_01738281"

    Public Const HatchEditorContextualTabforSectionViewName As String = "Hatch Editor Contextual Tab for Section View"

    Public Const HatchEditorContextualTabforSectionViewId As String = "AMPP.RBN_01740527"

    Public Const ImageContextualTabName As String = "Image Contextual Tab"

    Public Const ImageContextualTabId As String = "AMPP.ID_CTS-Image"

    Public Const MeshContextualTabName As String = "Mesh Contextual Tab"

    Public Const MeshContextualTabId As String = "AMPP.ID_CTS-Mesh"

    ''' <summary>
    ''' The two mesh subobject tabs, with and without faces, have ids whose codes differ only in the
    ''' last digit.
    ''' </summary>
    Public Const MeshSubobjectwithFacesContextualTabName As String = "Mesh Subobject with Faces Contextual Tab"

    Public Const MeshSubobjectwithFacesContextualTabId As String = "AMPP.RBN_00737426"

    Public Const MeshSubobjectwithoutFacesContextualTabName As String = "Mesh Subobject without Faces Contextual Tab"

    Public Const MeshSubobjectwithoutFacesContextualTabId As String = "AMPP.RBN_00737425"

    Public Const PDFUnderlayContextualTabName As String = "PDF Underlay Contextual Tab"

    Public Const PDFUnderlayContextualTabId As String = "AMPP.ID_CTS-PDFUnderlay"

    Public Const EditReferenceContextualTabName As String = "Edit Reference Contextual Tab"

    Public Const EditReferenceContextualTabId As String = "AMPP.ID_RefEditTab"

    Public Const SectionContextualTabName As String = "Section Contextual Tab"

    Public Const SectionContextualTabId As String = "AMPP.RBN_01737814"

    ''' <summary>
    ''' Table cell and text editor ids use readable ID_ stems even though their captions follow the
    ''' contextual tab naming.
    ''' </summary>
    Public Const TableCellContextualTabName As String = "Table Cell Contextual Tab"

    Public Const TableCellContextualTabId As String = "AMPP.ID_TableTab"

    Public Const TestBlockContextualTabName As String = "Test Block Contextual Tab"

    Public Const TestBlockContextualTabId As String = "AMPP.ID_CTS-TestBlock"

    Public Const TextEditorContextualTabName As String = "Text Editor Contextual Tab"

    Public Const TextEditorContextualTabId As String = "AMPP.ID_MText_Tab"

    ''' <summary>
    ''' The array group pairs edit tabs with creation tabs for rectangular, path and polar arrays,
    ''' and each of the six has its own RBN_ id.
    ''' </summary>
    Public Const AssociativeArrayEditContextualTabName As String = "Associative Array Edit Contextual Tab"

    Public Const AssociativeArrayEditContextualTabId As String = "AMPP.RBN_01740028"

    Public Const RectangularArrayContextualtabName As String = "Rectangular Array Contextual tab"

    Public Const RectangularArrayContextualtabId As String = "AMPP.RBN_01740317"

    Public Const PathArrayContextualtabName As String = "Path Array Contextual tab"

    Public Const PathArrayContextualtabId As String = "AMPP.RBN_01740323"

    Public Const PolarArrayContextualtabName As String = "Polar Array  Contextual tab"

    Public Const PolarArrayContextualtabId As String = "AMPP.RBN_01740329"

    Public Const RectangularArrayCreationContextualtabName As String = "Rectangular Array Creation Contextual tab"

    Public Const RectangularArrayCreationContextualtabId As String = "AMPP.RBN_01740514"

    Public Const PolarArrayCreationContextualtabName As String = "Polar Array Creation Contextual tab"

    Public Const PolarArrayCreationContextualtabId As String = "AMPP.RBN_01740500"

    Public Const PathArrayCreationContextualtabName As String = "Path Array Creation Contextual tab"

    Public Const PathArrayCreationContextualtabId As String = "AMPP.RBN_01740507"

    ''' <summary>
    ''' Point cloud uses an RBN_ code, while coordination model uses a readable ID_RBN_TAB_CM stem.
    ''' </summary>
    Public Const PointCloudContextualtabName As String = "Point Cloud Contextual tab"

    Public Const PointCloudContextualtabId As String = "AMPP.RBN_01740544"

    Public Const CoordinationModelContextualtabName As String = "Coordination Model Contextual tab"

    Public Const CoordinationModelContextualtabId As String = "AMPP.ID_RBN_TAB_CM"

    ''' <summary>
    ''' The Layout id is an RBN_ code with a numeric part and a second part after an underscore, and
    ''' must be kept whole.
    ''' </summary>
    Public Const LayoutName As String = "Layout"

    Public Const LayoutId As String = "AMPP.RBN_190_A51F9"

    ''' <summary>
    ''' Touch Mode and the entries that follow use readable ID_ stems, except where noted.
    ''' </summary>
    Public Const TouchModeName As String = "Touch Mode"

    Public Const TouchModeId As String = "AMPP.ID_TabTouchMode"


    ''' <summary>
    ''' Geolocation and its map image tab share the ID_TabGeo stem, with the map image id extending
    ''' it.
    ''' </summary>
    Public Const GeolocationName As String = "Geolocation"

    Public Const GeolocationId As String = "AMPP.ID_TabGeo"

    Public Const MapImageContextualTabName As String = "Map Image Contextual Tab"

    Public Const MapImageContextualTabId As String = "AMPP.ID_TabGeoMapImage"

    ''' <summary>
    ''' The DWG contextual tab's id names a comparison feature rather than repeating its caption.
    ''' </summary>
    Public Const DWGContextualTabName As String = "DWG Contextual Tab"

    Public Const DWGContextualTabId As String = "AMPP.ID_DwgCompare"

    ''' <summary>
    ''' The remaining entries, from Content Editor to Fillet, all use readable ID_ stems.
    ''' </summary>
    Public Const ContentEditorName As String = "Content Editor"

    Public Const ContentEditorId As String = "AMPP.ID_ContentEditTab"

    Public Const TestContentName As String = "Test Content"

    Public Const TestContentId As String = "AMPP.ID_TestContentTab"

    ''' <summary>
    ''' The two power dimension tabs share the ID_Power_Dimension_ stem and differ in the suffix,
    ''' EditTab against SSTab.
    ''' </summary>
    Public Const PowerDimensionEditorName As String = "Power Dimension Editor"

    Public Const PowerDimensionEditorId As String = "AMPP.ID_Power_Dimension_EditTab"

    Public Const LeaderNoteIPEName As String = "Leader Note IPE"

    Public Const LeaderNoteIPEId As String = "AMPP.ID_AMNOTEIPE_TAB"

    Public Const PowerDimensionSingleSelectionName As String = "Power Dimension Single Selection"

    Public Const PowerDimensionSingleSelectionId As String = "AMPP.ID_Power_Dimension_SSTab"

    ''' <summary>
    ''' The chamfer and fillet ids follow the ID_AM...2D_TAB pattern, also used by the leader note
    ''' id above without the 2D part.
    ''' </summary>
    Public Const ChamferName As String = "Chamfer"

    Public Const ChamferId As String = "AMPP.ID_AMCHAM2D_TAB"

    Public Const FilletName As String = "Fillet"

    Public Const FilletId As String = "AMPP.ID_AMFILLET2D_TAB"
End Class
End Namespace
