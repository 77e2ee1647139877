' Plain stand-in for the dbAutoTrack PDF library: the enumerations velrifen uses, with only
' the members it uses.
Namespace dbAutoTrack.PDFWriter

    ''' <summary>Page formats: A4 is 595 x 842 points.</summary>
    Public Enum PageSize
        A4
    End Enum

    ''' <summary>Standard fonts; the stand-in writes the PDF standard font Helvetica.</summary>
    Public Enum StandardFonts
        Helvetica
    End Enum

    ''' <summary>Border line styles.</summary>
    Public Enum LineStyle
        Solid
    End Enum

    ''' <summary>Horizontal text alignment inside table cells.</summary>
    Public Enum TextAlignment
        Left
        Center
        Right
    End Enum

    ''' <summary>Horizontal placement of an image inside its box.</summary>
    Public Enum PictureAlignment
        Left
    End Enum

    ''' <summary>How an image is sized to its box: ZoomToFit scales it to fit, keeping its aspect ratio.</summary>
    Public Enum SizeMode
        ZoomToFit
    End Enum

    ''' <summary>Icon of a file attachment annotation (written as its /Name).</summary>
    Public Enum FileAttachmentIcon
        Graph
    End Enum

End Namespace
