Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  ローカライズされた文字列などを検索するための、厳密に型指定されたリソース クラスです。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("FlowchartConverter.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  厳密に型指定されたこのリソース クラスを使用して、すべての検索リソースに対する
        '''  現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property _Shared_getInstallPath_ErrNoRegistryKey() As String
            Get
                Return ResourceManager.GetString("_Shared_getInstallPath_ErrNoRegistryKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property _SharedVisio_Visio_GetPage_ErrNotFoundPage() As String
            Get
                Return ResourceManager.GetString("_SharedVisio_Visio_GetPage_ErrNotFoundPage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeConverter_Convert_ErrConvertAutoShapes() As String
            Get
                Return ResourceManager.GetString("AutoShapeConverter_Convert_ErrConvertAutoShapes", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeConverter_Convert_ErrGetPageSetupData() As String
            Get
                Return ResourceManager.GetString("AutoShapeConverter_Convert_ErrGetPageSetupData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeConverter_Convert_ErrNotTargetShapes() As String
            Get
                Return ResourceManager.GetString("AutoShapeConverter_Convert_ErrNotTargetShapes", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeConverter_Convert_WaitFormLblText() As String
            Get
                Return ResourceManager.GetString("AutoShapeConverter_Convert_WaitFormLblText", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeConverter_setVisioPage_ErrCommon() As String
            Get
                Return ResourceManager.GetString("AutoShapeConverter_setVisioPage_ErrCommon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeConverter_setVisioPage_ErrRenamePageIndex() As String
            Get
                Return ResourceManager.GetString("AutoShapeConverter_setVisioPage_ErrRenamePageIndex", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeConverter_setVisioPage_ErrRenamePageUnderScore() As String
            Get
                Return ResourceManager.GetString("AutoShapeConverter_setVisioPage_ErrRenamePageUnderScore", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeConverter_setVisioPage_PageNameIndex() As String
            Get
                Return ResourceManager.GetString("AutoShapeConverter_setVisioPage_PageNameIndex", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_connectProc_ErrCommon() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_connectProc_ErrCommon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_convertProc_ErrCommon() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_convertProc_ErrCommon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_decideToShapeOrImage_ErrCalloutRotationINGroup() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_decideToShapeOrImage_ErrCalloutRotationINGroup", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_decideToShapeOrImage_ErrDisableToShape() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_decideToShapeOrImage_ErrDisableToShape", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_decideToShapeOrImage_ErrGroup() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_decideToShapeOrImage_ErrGroup", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_decideToShapeOrImage_ErrNoMappingInfo() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_decideToShapeOrImage_ErrNoMappingInfo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_decideToShapeOrImage_ErrNotConvertShape() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_decideToShapeOrImage_ErrNotConvertShape", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_decideToShapeOrImage_ErrWord2003Group() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_decideToShapeOrImage_ErrWord2003Group", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setLineAndFill_ErrCommon() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setLineAndFill_ErrCommon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setLineAndFill_ErrFillEffect() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setLineAndFill_ErrFillEffect", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setLineAndFill_ErrLineArrowSize() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setLineAndFill_ErrLineArrowSize", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setLineAndFill_ErrLinePattern() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setLineAndFill_ErrLinePattern", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setLineAndFill_ErrLineStyle() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setLineAndFill_ErrLineStyle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setShapeText_ErrCommon() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setShapeText_ErrCommon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setShapeText_ErrNotFoundFont() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setShapeText_ErrNotFoundFont", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setShapeText_ErrOrientation() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setShapeText_ErrOrientation", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setShapeText_ErrUseJpThemeFont() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setShapeText_ErrUseJpThemeFont", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setShapeText_ErrVerticalAlign() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setShapeText_ErrVerticalAlign", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setShapeTransform_ErrCommon() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setShapeTransform_ErrCommon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_setShapeTransform_ErrRotatedCallout() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_setShapeTransform_ErrRotatedCallout", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_shapeDrop_ErrCopy() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_shapeDrop_ErrCopy", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_shapeDrop_ErrDrop() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_shapeDrop_ErrDrop", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_shapeDrop_ErrFailOpenStencil() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_shapeDrop_ErrFailOpenStencil", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AutoShapeData_shapeDrop_ErrNotFoundMasterShape() As String
            Get
                Return ResourceManager.GetString("AutoShapeData_shapeDrop_ErrNotFoundMasterShape", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ClipboardContorl_CopyEnhMetaFileFailed() As String
            Get
                Return ResourceManager.GetString("ClipboardContorl_CopyEnhMetaFileFailed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ClipboardContorl_GlobalAllocFailed() As String
            Get
                Return ResourceManager.GetString("ClipboardContorl_GlobalAllocFailed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ClipboardContorl_GlobalLockFailed() As String
            Get
                Return ResourceManager.GetString("ClipboardContorl_GlobalLockFailed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ClipboardContorl_OpenClipboardFailed() As String
            Get
                Return ResourceManager.GetString("ClipboardContorl_OpenClipboardFailed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ClipboardContorl_SetClipboardDataFailed() As String
            Get
                Return ResourceManager.GetString("ClipboardContorl_SetClipboardDataFailed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Const_Menu_Addon() As String
            Get
                Return ResourceManager.GetString("Const_Menu_Addon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Const_Menu_EditShapeMap() As String
            Get
                Return ResourceManager.GetString("Const_Menu_EditShapeMap", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Const_Menu_ExcelConvert() As String
            Get
                Return ResourceManager.GetString("Const_Menu_ExcelConvert", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Const_Menu_Macro() As String
            Get
                Return ResourceManager.GetString("Const_Menu_Macro", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Const_Menu_ProjectTop() As String
            Get
                Return ResourceManager.GetString("Const_Menu_ProjectTop", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Const_Menu_ShapeOptimization() As String
            Get
                Return ResourceManager.GetString("Const_Menu_ShapeOptimization", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Const_Menu_Tool() As String
            Get
                Return ResourceManager.GetString("Const_Menu_Tool", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Const_Menu_VersionInfo() As String
            Get
                Return ResourceManager.GetString("Const_Menu_VersionInfo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Const_Menu_Window() As String
            Get
                Return ResourceManager.GetString("Const_Menu_Window", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Const_ProductName() As String
            Get
                Return ResourceManager.GetString("Const_ProductName", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Const_Toolbar_ExcelConvert() As String
            Get
                Return ResourceManager.GetString("Const_Toolbar_ExcelConvert", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Controller_Convert_InfoShape_ConvertDate() As String
            Get
                Return ResourceManager.GetString("Controller_Convert_InfoShape_ConvertDate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Controller_Convert_InfoShape_SourceData() As String
            Get
                Return ResourceManager.GetString("Controller_Convert_InfoShape_SourceData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Controller_Convert_WaitFormText() As String
            Get
                Return ResourceManager.GetString("Controller_Convert_WaitFormText", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Controller_EditShapeMap_ErrTitle() As String
            Get
                Return ResourceManager.GetString("Controller_EditShapeMap_ErrTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Controller_EditShapeMap_NoApplication() As String
            Get
                Return ResourceManager.GetString("Controller_EditShapeMap_NoApplication", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Controller_SelectRange_ErrTitle() As String
            Get
                Return ResourceManager.GetString("Controller_SelectRange_ErrTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Controller_SelectRange_NoApplication() As String
            Get
                Return ResourceManager.GetString("Controller_SelectRange_NoApplication", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Convert_Supertip_Msg() As String
            Get
                Return ResourceManager.GetString("Convert_Supertip_Msg", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConvertLog_LogKindErr() As String
            Get
                Return ResourceManager.GetString("ConvertLog_LogKindErr", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConvertLog_LogKindInfo() As String
            Get
                Return ResourceManager.GetString("ConvertLog_LogKindInfo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConvertLog_LogKindWarning() As String
            Get
                Return ResourceManager.GetString("ConvertLog_LogKindWarning", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConvertLogForm_btnSave_Click_ConvertFile() As String
            Get
                Return ResourceManager.GetString("ConvertLogForm_btnSave_Click_ConvertFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConvertLogForm_btnSave_Click_ConvertRange() As String
            Get
                Return ResourceManager.GetString("ConvertLogForm_btnSave_Click_ConvertRange", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConvertLogForm_btnSave_Click_DialogFileFilter() As String
            Get
                Return ResourceManager.GetString("ConvertLogForm_btnSave_Click_DialogFileFilter", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConvertLogForm_btnSave_Click_DialogTitle() As String
            Get
                Return ResourceManager.GetString("ConvertLogForm_btnSave_Click_DialogTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConvertLogForm_btnSave_Click_MsgTitle() As String
            Get
                Return ResourceManager.GetString("ConvertLogForm_btnSave_Click_MsgTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConvertLogForm_btnSave_Click_ResultMsg() As String
            Get
                Return ResourceManager.GetString("ConvertLogForm_btnSave_Click_ResultMsg", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConvertLogForm_New_ConverCount() As String
            Get
                Return ResourceManager.GetString("ConvertLogForm_New_ConverCount", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConvertLogForm_New_ErrCount() As String
            Get
                Return ResourceManager.GetString("ConvertLogForm_New_ErrCount", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EditShapeMapForm_btnFile_Click_BtnTextFile() As String
            Get
                Return ResourceManager.GetString("EditShapeMapForm_btnFile_Click_BtnTextFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EditShapeMapForm_btnFile_Click_BtnTextVisio() As String
            Get
                Return ResourceManager.GetString("EditShapeMapForm_btnFile_Click_BtnTextVisio", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EditShapeMapForm_btnFile_Click_DialogFileFilter() As String
            Get
                Return ResourceManager.GetString("EditShapeMapForm_btnFile_Click_DialogFileFilter", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EditShapeMapForm_cmbApp_SelectedIndexChanged_ConfrmMsg() As String
            Get
                Return ResourceManager.GetString("EditShapeMapForm_cmbApp_SelectedIndexChanged_ConfrmMsg", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EditShapeMapForm_cmbApp_SelectedIndexChanged_ConfrmTitle() As String
            Get
                Return ResourceManager.GetString("EditShapeMapForm_cmbApp_SelectedIndexChanged_ConfrmTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EditShapeMapForm_getStencilInfos_ErrNotFountStencil() As String
            Get
                Return ResourceManager.GetString("EditShapeMapForm_getStencilInfos_ErrNotFountStencil", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EditShapeMapForm_getStencilInfos_MsgTitle() As String
            Get
                Return ResourceManager.GetString("EditShapeMapForm_getStencilInfos_MsgTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EditShapeMapForm_getStencilInfos_WaitFormLblText() As String
            Get
                Return ResourceManager.GetString("EditShapeMapForm_getStencilInfos_WaitFormLblText", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EditShapeMapForm_getStencilInfos_WaitFormText() As String
            Get
                Return ResourceManager.GetString("EditShapeMapForm_getStencilInfos_WaitFormText", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelBase_ErrFailOpenFile() As String
            Get
                Return ResourceManager.GetString("ExcelBase_ErrFailOpenFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelBase_ErrFailStartExcel() As String
            Get
                Return ResourceManager.GetString("ExcelBase_ErrFailStartExcel", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelBase_ErrNotFoundFile() As String
            Get
                Return ResourceManager.GetString("ExcelBase_ErrNotFoundFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelBase_ErrOnlyOneOpen() As String
            Get
                Return ResourceManager.GetString("ExcelBase_ErrOnlyOneOpen", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelFileEditor_ConvertAutoShapes_ErrConvert() As String
            Get
                Return ResourceManager.GetString("ExcelFileEditor_ConvertAutoShapes_ErrConvert", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelFileEditor_ConvertAutoShapes_WaitForConvert() As String
            Get
                Return ResourceManager.GetString("ExcelFileEditor_ConvertAutoShapes_WaitForConvert", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelFileEditor_ConvertAutoShapes_WaitForGetData() As String
            Get
                Return ResourceManager.GetString("ExcelFileEditor_ConvertAutoShapes_WaitForGetData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelFileEditor_getAutoShapeData_ErrCommon() As String
            Get
                Return ResourceManager.GetString("ExcelFileEditor_getAutoShapeData_ErrCommon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelFileEditor_GetAutoShapeDatas_ErrNotFoundSheet() As String
            Get
                Return ResourceManager.GetString("ExcelFileEditor_GetAutoShapeDatas_ErrNotFoundSheet", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelFileEditor_GetPageSetupData_ErrNotFoundSheet() As String
            Get
                Return ResourceManager.GetString("ExcelFileEditor_GetPageSetupData_ErrNotFoundSheet", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelFileEditor_GetRangeKindName_RangeKindName() As String
            Get
                Return ResourceManager.GetString("ExcelFileEditor_GetRangeKindName_RangeKindName", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelPageSetupData_ConvertToVisioPage_ErrFitToPagesTall() As String
            Get
                Return ResourceManager.GetString("ExcelPageSetupData_ConvertToVisioPage_ErrFitToPagesTall", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelPageSetupData_ConvertToVisioPage_ErrFitToPagesWide() As String
            Get
                Return ResourceManager.GetString("ExcelPageSetupData_ConvertToVisioPage_ErrFitToPagesWide", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelPageSetupData_ConvertToVisioPage_ErrPaperSize() As String
            Get
                Return ResourceManager.GetString("ExcelPageSetupData_ConvertToVisioPage_ErrPaperSize", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Icon 型の検索されたリソースをローカライズします。
        '''</summary>
        Friend ReadOnly Property FCC() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("FCC", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Icon 型の検索されたリソースをローカライズします。
        '''</summary>
        Friend ReadOnly Property FCCtrans() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("FCCtrans", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property PowerPointBase_ErrFailOpenFile() As String
            Get
                Return ResourceManager.GetString("PowerPointBase_ErrFailOpenFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PowerPointBase_ErrFailStartPowerPoint() As String
            Get
                Return ResourceManager.GetString("PowerPointBase_ErrFailStartPowerPoint", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PowerPointBase_ErrNotFoundFile() As String
            Get
                Return ResourceManager.GetString("PowerPointBase_ErrNotFoundFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PowerPointBase_ErrOnlyOneOpen() As String
            Get
                Return ResourceManager.GetString("PowerPointBase_ErrOnlyOneOpen", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PowerPointFileEditor_ConvertAutoShapes_ErrConvert() As String
            Get
                Return ResourceManager.GetString("PowerPointFileEditor_ConvertAutoShapes_ErrConvert", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PowerPointFileEditor_ConvertAutoShapes_WaitForConvert() As String
            Get
                Return ResourceManager.GetString("PowerPointFileEditor_ConvertAutoShapes_WaitForConvert", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PowerPointFileEditor_ConvertAutoShapes_WaitForGetData() As String
            Get
                Return ResourceManager.GetString("PowerPointFileEditor_ConvertAutoShapes_WaitForGetData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PowerPointFileEditor_getAutoShapeData_ErrCommon() As String
            Get
                Return ResourceManager.GetString("PowerPointFileEditor_getAutoShapeData_ErrCommon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PowerPointFileEditor_GetAutoShapeDatas_ErrNotFoundSlide() As String
            Get
                Return ResourceManager.GetString("PowerPointFileEditor_GetAutoShapeDatas_ErrNotFoundSlide", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PowerPointFileEditor_GetRangeKindName_RangeKindName() As String
            Get
                Return ResourceManager.GetString("PowerPointFileEditor_GetRangeKindName_RangeKindName", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PowerPontPageSetupData_ConvertToVisioPage_ErrNotFoundPaperSize() As String
            Get
                Return ResourceManager.GetString("PowerPontPageSetupData_ConvertToVisioPage_ErrNotFoundPaperSize", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Resources_ja() As String
            Get
                Return ResourceManager.GetString("Resources_ja", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Ribbon_OnAction_NotFoundDrawingWindow() As String
            Get
                Return ResourceManager.GetString("Ribbon_OnAction_NotFoundDrawingWindow", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectRangeForm_btnOK_Click_ErrSelectFileKind() As String
            Get
                Return ResourceManager.GetString("SelectRangeForm_btnOK_Click_ErrSelectFileKind", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectRangeForm_btnOK_Click_ErrTitle() As String
            Get
                Return ResourceManager.GetString("SelectRangeForm_btnOK_Click_ErrTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectRangeForm_btnPath_Click_ExcelBook() As String
            Get
                Return ResourceManager.GetString("SelectRangeForm_btnPath_Click_ExcelBook", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectRangeForm_btnPath_Click_PowerPointPresentation() As String
            Get
                Return ResourceManager.GetString("SelectRangeForm_btnPath_Click_PowerPointPresentation", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectRangeForm_btnPath_Click_WordDocument() As String
            Get
                Return ResourceManager.GetString("SelectRangeForm_btnPath_Click_WordDocument", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectRangeForm_convert_ConfirmMsg() As String
            Get
                Return ResourceManager.GetString("SelectRangeForm_convert_ConfirmMsg", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectRangeForm_convert_MsgTitle() As String
            Get
                Return ResourceManager.GetString("SelectRangeForm_convert_MsgTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ShapeMap_LoadFromXmlFile_ErrNotFoundFile() As String
            Get
                Return ResourceManager.GetString("ShapeMap_LoadFromXmlFile_ErrNotFoundFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ShapeMap_Name_CurveConnector() As String
            Get
                Return ResourceManager.GetString("ShapeMap_Name_CurveConnector", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ShapeMap_Name_DynamicConnector() As String
            Get
                Return ResourceManager.GetString("ShapeMap_Name_DynamicConnector", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ShapeMap_Name_Line() As String
            Get
                Return ResourceManager.GetString("ShapeMap_Name_Line", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ShapeMap_ShapeName_CurveConnect1() As String
            Get
                Return ResourceManager.GetString("ShapeMap_ShapeName_CurveConnect1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ShapeMap_ShapeName_DirectedLine1() As String
            Get
                Return ResourceManager.GetString("ShapeMap_ShapeName_DirectedLine1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ShapeMap_ShapeName_DynamicConnector() As String
            Get
                Return ResourceManager.GetString("ShapeMap_ShapeName_DynamicConnector", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ShapeMap_StencilName_Connector() As String
            Get
                Return ResourceManager.GetString("ShapeMap_StencilName_Connector", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ThisAddin_Application_MarkerEvent_ErrOpenConvertDialog() As String
            Get
                Return ResourceManager.GetString("ThisAddin_Application_MarkerEvent_ErrOpenConvertDialog", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ThisAddin_Application_MarkerEvent_ErrOpenResultDialog() As String
            Get
                Return ResourceManager.GetString("ThisAddin_Application_MarkerEvent_ErrOpenResultDialog", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ThisAddin_Application_MarkerEvent_ErrTitle() As String
            Get
                Return ResourceManager.GetString("ThisAddin_Application_MarkerEvent_ErrTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordBase_ErrFailStartWord() As String
            Get
                Return ResourceManager.GetString("WordBase_ErrFailStartWord", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordBase_ErrNotFoundFile() As String
            Get
                Return ResourceManager.GetString("WordBase_ErrNotFoundFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordBase_ErrOnlyOneOpen() As String
            Get
                Return ResourceManager.GetString("WordBase_ErrOnlyOneOpen", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_ConvertAutoShapes_ErrConvert() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_ConvertAutoShapes_ErrConvert", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_ConvertAutoShapes_ErrNotFoundPage() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_ConvertAutoShapes_ErrNotFoundPage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_ConvertAutoShapes_InlineShapeName() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_ConvertAutoShapes_InlineShapeName", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_ConvertAutoShapes_WaitForConvert() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_ConvertAutoShapes_WaitForConvert", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_ConvertAutoShapes_WaitForGetData() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_ConvertAutoShapes_WaitForGetData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_getAutoShapeData_ErrCommon() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_getAutoShapeData_ErrCommon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_GetPageSetupData_ErrCommon() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_GetPageSetupData_ErrCommon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_GetPageSetupData_ErrNotFoundPage() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_GetPageSetupData_ErrNotFoundPage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_GetRangeKindName_RangeKindName() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_GetRangeKindName_RangeKindName", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_getThemeFontName_BodyFontNameAscii() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_getThemeFontName_BodyFontNameAscii", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_getThemeFontName_BodyFontNameFarEast() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_getThemeFontName_BodyFontNameFarEast", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_getThemeFontName_HeadFontNameAscii() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_getThemeFontName_HeadFontNameAscii", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordFileEditor_getThemeFontName_HeadFontNameFarEast() As String
            Get
                Return ResourceManager.GetString("WordFileEditor_getThemeFontName_HeadFontNameFarEast", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WordPageSetupData_ConvertToVisioPage_ErrPaperSize() As String
            Get
                Return ResourceManager.GetString("WordPageSetupData_ConvertToVisioPage_ErrPaperSize", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
