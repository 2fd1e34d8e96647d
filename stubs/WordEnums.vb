' Stand-in for Microsoft Word's object model (Microsoft.Office.Interop.Word): no COM here.
' This file holds the Word enums the add-in and the host example use, with Word's own names and values.

Namespace Microsoft.Office.Interop.Word

    Public Enum WdExportFormat
        wdExportFormatPDF = 17
        wdExportFormatXPS = 18
    End Enum

    Public Enum WdExportOptimizeFor
        wdExportOptimizeForPrint = 0
        wdExportOptimizeForOnScreen = 1
    End Enum

    Public Enum WdExportRange
        wdExportAllDocument = 0
        wdExportSelection = 1
        wdExportCurrentPage = 2
        wdExportFromTo = 3
    End Enum

    Public Enum WdExportItem
        wdExportDocumentContent = 0
        wdExportDocumentWithMarkup = 7
    End Enum

    Public Enum WdExportCreateBookmarks
        wdExportCreateNoBookmarks = 0
        wdExportCreateHeadingBookmarks = 1
        wdExportCreateWordBookmarks = 2
    End Enum

    Public Enum WdInformation
        wdActiveEndAdjustedPageNumber = 1
        wdActiveEndSectionNumber = 2
        wdActiveEndPageNumber = 3
        wdNumberOfPagesInDocument = 4
        wdFirstCharacterLineNumber = 10
        wdWithInTable = 12
    End Enum

    Public Enum WdMailMergeActiveRecord
        wdNoActiveRecord = -1
        wdNextRecord = -2
        wdPreviousRecord = -3
        wdFirstRecord = -4
        wdLastRecord = -5
        wdFirstDataSourceRecord = -6
        wdLastDataSourceRecord = -7
        wdNextDataSourceRecord = -8
        wdPreviousDataSourceRecord = -9
    End Enum

    Public Enum WdMailMergeDefaultRecord
        wdDefaultFirstRecord = 1
        wdDefaultLastRecord = -16
    End Enum

    Public Enum WdMailMergeDestination
        wdSendToNewDocument = 0
        wdSendToPrinter = 1
        wdSendToEmail = 2
        wdSendToFax = 3
    End Enum

    Public Enum WdMailMergeState
        wdNormalDocument = 0
        wdMainDocumentOnly = 1
        wdMainAndDataSource = 2
        wdMainAndHeader = 3
        wdMainAndSourceAndHeader = 4
        wdDataSource = 5
    End Enum

    Public Enum WdMailMergeMainDocType
        wdNotAMergeDocument = -1
        wdFormLetters = 0
        wdMailingLabels = 1
        wdEnvelopes = 2
        wdCatalog = 3
        wdEMail = 4
        wdFax = 5
        wdDirectory = 3
    End Enum

    Public Enum WdMailMergeDataSource
        wdNoMergeInfo = -1
        wdMergeInfoFromWord = 0
        wdMergeInfoFromAccessDDE = 1
        wdMergeInfoFromExcelDDE = 2
        wdMergeInfoFromMSQueryDDE = 3
        wdMergeInfoFromODBC = 4
        wdMergeInfoFromODSO = 5
    End Enum

    Public Enum WdCollapseDirection
        wdCollapseEnd = 0
        wdCollapseStart = 1
    End Enum

    Public Enum WdSaveOptions
        wdDoNotSaveChanges = 0
        wdSaveChanges = -1
        wdPromptToSaveChanges = -2
    End Enum

    Public Enum WdStyleType
        wdStyleTypeParagraph = 1
        wdStyleTypeCharacter = 2
        wdStyleTypeTable = 3
        wdStyleTypeList = 4
        wdStyleTypeParagraphOnly = 5
        wdStyleTypeLinked = 6
    End Enum

    Public Enum WdDocumentType
        wdTypeDocument = 0
        wdTypeTemplate = 1
        wdTypeFrameset = 2
    End Enum

    Public Enum WdFieldType
        wdFieldEmpty = -1
        wdFieldRef = 3
        wdFieldTOC = 13
        wdFieldNumPages = 26
        wdFieldDate = 31
        wdFieldPage = 33
        wdFieldNext = 41
        wdFieldMergeRec = 44
        wdFieldMergeField = 59
        wdFieldMergeSeq = 75
    End Enum

    Public Enum WdHeaderFooterIndex
        wdHeaderFooterPrimary = 1
        wdHeaderFooterFirstPage = 2
        wdHeaderFooterEvenPages = 3
    End Enum

    Public Enum WdContentControlType
        wdContentControlRichText = 0
        wdContentControlText = 1
        wdContentControlPicture = 2
        wdContentControlComboBox = 3
        wdContentControlDropdownList = 4
        wdContentControlBuildingBlockGallery = 5
        wdContentControlDate = 6
        wdContentControlGroup = 7
        wdContentControlCheckBox = 8
        wdContentControlRepeatingSection = 9
    End Enum

    Public Enum WdContentControlAppearance
        wdContentControlBoundingBox = 0
        wdContentControlTags = 1
        wdContentControlHidden = 2
    End Enum

    Public Enum WdDefaultTableBehavior
        wdWord8TableBehavior = 0
        wdWord9TableBehavior = 1
    End Enum

    Public Enum WdAutoFitBehavior
        wdAutoFitFixed = 0
        wdAutoFitContent = 1
        wdAutoFitWindow = 2
    End Enum

    Public Enum WdSectionStart
        wdSectionContinuous = 0
        wdSectionNewColumn = 1
        wdSectionNewPage = 2
        wdSectionEvenPage = 3
        wdSectionOddPage = 4
    End Enum

    Public Enum WdBreakType
        wdSectionBreakNextPage = 2
        wdSectionBreakContinuous = 3
        wdSectionBreakEvenPage = 4
        wdSectionBreakOddPage = 5
        wdLineBreak = 6
        wdPageBreak = 7
    End Enum

End Namespace
