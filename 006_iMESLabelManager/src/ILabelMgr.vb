''' <summary>
''' Declares a label contract: instance setup and teardown, opening and closing a format file,
''' binding one DataTable row, and preview export or printing, which defaults to defString and one
''' copy.
''' </summary>
Public Interface ILabelMgr
    Function CreateAppInstance() As Boolean
    Function DisposeAppInstance() As Boolean
    Function LoadLabelFormatFile(pLabelFilePath As String) As Boolean
    Function CloseLabelFormatFile() As Boolean
    Function BindingDataToLabelObject(ByRef pLabelData As DataTable, pRowIdx As Integer) As Boolean
    Function ExportPriviewToClipBoard() As Boolean
    Function ExportPriviewToImageFile(pTargetFilePath As String) As Boolean
    Function PrintLabel(Optional pPrinterName As String = defString, Optional pPrintNum As UShort = 1) As Boolean
End Interface
