' Stand-in for Microsoft Word's object model (Microsoft.Office.Interop.Word): no COM here.
' This file holds the Word enums the add-in and the host example use, with Word's own names and values.

Namespace Microsoft.Office.Interop.Word

    ''' <summary>
    ''' Word also defines wdExportFormatXPS (18), which this stub leaves out, so only PDF export can
    ''' be named here.
    ''' </summary>
    Public Enum WdExportFormat
        wdExportFormatPDF = 17
    End Enum

    Public Enum WdExportOptimizeFor
        wdExportOptimizeForPrint = 0
    End Enum

    Public Enum WdExportRange
        wdExportAllDocument = 0
        wdExportSelection = 1
        wdExportCurrentPage = 2
        wdExportFromTo = 3
    End Enum

    Public Enum WdExportItem
        wdExportDocumentContent = 0
    End Enum

    Public Enum WdExportCreateBookmarks
        wdExportCreateNoBookmarks = 0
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
    End Enum

    Public Enum WdMailMergeState
        wdNormalDocument = 0
        wdMainDocumentOnly = 1
        wdMainAndDataSource = 2
    End Enum

    Public Enum WdMailMergeMainDocType
        wdNotAMergeDocument = -1
        wdFormLetters = 0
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

    ''' <summary>
    ''' Word's WdSaveOptions also has wdPromptToSaveChanges (-2); this stub has only these two.
    ''' </summary>
    Public Enum WdSaveOptions
        wdDoNotSaveChanges = 0
        wdSaveChanges = -1
    End Enum

    Public Enum WdStyleType
        wdStyleTypeParagraph = 1
        wdStyleTypeCharacter = 2
    End Enum

    Public Enum WdDocumentType
        wdTypeDocument = 0
        wdTypeTemplate = 1
        wdTypeFrameset = 2
    End Enum

    Public Enum WdFieldType
        wdFieldEmpty = -1
        wdFieldNext = 41
        wdFieldMergeRec = 44
        wdFieldMergeField = 59
        wdFieldMergeSeq = 75
    End Enum

    Public Enum WdHeaderFooterIndex
        wdHeaderFooterPrimary = 1
    End Enum

    Public Enum WdContentControlType
        wdContentControlRichText = 0
    End Enum

    Public Enum WdDefaultTableBehavior
        wdWord9TableBehavior = 1
    End Enum

    Public Enum WdAutoFitBehavior
        wdAutoFitContent = 1
    End Enum

    ''' <summary>
    ''' Word also defines wdSectionNewColumn (1), wdSectionEvenPage (3) and wdSectionOddPage (4),
    ''' which are missing here.
    ''' </summary>
    Public Enum WdSectionStart
        wdSectionContinuous = 0
        wdSectionNewPage = 2
    End Enum

End Namespace
