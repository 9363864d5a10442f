' Stand-in for Spire.Xls, written for this project on NPOI; it is not the vendor's library.
' The numbers are this stand-in's own. The callers pass 2 for an .ods file and 4 for an .xml
' file (comExcel.PrintOutput.vb, comExcel.SaveFormats.vb), so ODS and XML take those values.
Namespace Spire.Xls
    Public Enum FileFormat
        Version97to2003 = 0
        Version2007 = 1
        ODS = 2
        CSV = 3
        XML = 4
        PDF = 5
        Version2010 = 6
        Version2013 = 7
    End Enum

    ''' <summary>The family of the workbook in memory: .xls (HSSF) or .xlsx (XSSF).</summary>
    Public Enum ExcelVersion
        Version97to2003 = 0
        Version2013 = 1
    End Enum

    ''' <summary>A cell with general alignment reads back as 0.</summary>
    Public Enum HorizontalAlignType
        Left = 1
        Center = 2
        Right = 3
    End Enum

    Public Enum VerticalAlignType
        Top = 0
    End Enum

    Public Enum LineStyleType
        Thin = 1
    End Enum

    Public Enum BordersLineType
        EdgeTop = 0
        EdgeBottom = 1
    End Enum

    ''' <summary>Where an inserted row takes its format from: the row above or the row after.</summary>
    Public Enum InsertOptionsType
        FormatDefault = 0
        FormatAsAfter = 1
    End Enum

    ''' <summary>Portrait is 1 and Landscape 2, as the callers compare the value with 1.</summary>
    Public Enum PageOrientationType
        Portrait = 1
        Landscape = 2
    End Enum

    Public Enum FontUnderlineType
        None = 0
    End Enum

    Public Enum HyperLinkType
        Url = 0
    End Enum
End Namespace
