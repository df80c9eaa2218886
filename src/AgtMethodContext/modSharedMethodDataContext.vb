''' <summary>
''' Supplies the key and captions for the file tree's root and all-samples nodes, the image-list
''' indices of its node types, an enum giving each file kind's image, and file-dialog filter
''' strings. The filters use the description|pattern form, with semicolons separating several
''' patterns.
''' </summary>
Module modSharedMethodDataContext
  Public Const Node_ROOT As String = "Root"
  Public Const Node_TEXT_ROOT As String = "All Files"
  Public Const Node_TEXT_ALL_SAMPLE As String = "All Samples"
  Public Const Node_IMG_ALL_SAMPLE As Integer = 0
  Public Const Node_IMG_SINGLE_SAMPLE As Integer = 1
  Public Const Node_IMG_ROOT As Integer = 2
  Public Const Node_IMG_DNA As Integer = 3
  Public Const Node_IMG_PROTEIN As Integer = 4
  Public Const Node_IMG_RNA As Integer = 5
  Public Const Node_IMG_CELL As Integer = 6
  Public Const Node_IMG_BBCI As Integer = 8  ' Bio Broacd Coherent Illumination
  Public Const Node_IMG_LIPID As Integer = 9

  ''' <summary>
  ''' Tree images of file nodes by chip type and assay class (CContextState.CreateTreeView).
  ''' </summary>
  Public Enum AgtNodeIndexes
    ''' <summary>
    ''' Members share values: both CA kinds use the cell image and both GX kinds the RNA image, so
    ''' converting a value back to a member name is ambiguous.
    ''' </summary>
    FILE_INDEX_CA_ASSAY = Node_IMG_CELL
    FILE_INDEX_CA_PROTOCOL = Node_IMG_CELL
    FILE_INDEX_GX_PROTOCOL = Node_IMG_RNA
    FILE_INDEX_GX_INSTRUMENT = Node_IMG_RNA
    FILE_INDEX_DP_ASSAY = Node_IMG_PROTEIN
    FILE_INDEX_QT_ASSAY = Node_IMG_DNA
  End Enum

  Public Const OLD_BIOANALYZER_DATA_FILES_FILTER As String = "Old Bioanalyzer Files (*.cld,*.cad)|*.cld;*.cad"
  Public Const OLD_BIOANALYZER_ASSAY_FILES_FILTER As String = "Old Bioanalyzer Files (*.asy,*.csy)|*.asy;*.csy"
  Public Const VESPUCCI_BINARY_ASSAY_FILES_FILTER As String = " Assay Files in binary format (*.xsy)|*.xsy"
  Public Const VESPUCCI_BINARY_DATA_FILES_FILTER As String = " Data Files in binary format (*.xad)|*.xad"
  Public Const VESPUCCI_ASSAY_FILES_FILTER As String = " Files (*.xsy)|*.xsy"

End Module
