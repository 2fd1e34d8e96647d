''' <summary>
''' Holds the PDF settings as plain flags with no logic of their own. Three of them default to True,
''' while PdfACompatible and OptimizeForImageQuality start as False, the Boolean default.
''' </summary>
Public Class clsOptionsPdfFile

    ''' <summary>
    ''' Initialized to True, as is DocStructureTags, so new instances start with these options
    ''' switched on.
    ''' </summary>
    Property IncludeDocProps As Boolean = True
    Property DocStructureTags As Boolean = True
    ''' <summary>
    ''' Has no initializer, so it is True only when a caller sets it.
    ''' </summary>
    Property PdfACompatible As Boolean
    Property OptimizeForImageQuality As Boolean
    ''' <summary>
    ''' The property initializers run as part of every constructor call, so the defaults described
    ''' in the constructor comment need no code in the constructor body.
    ''' </summary>
    Property BitmapMissingFonts As Boolean = True

    Public Sub New()

        'Aufgrund der Änderung in Version 1.0.9 werden die Voreinstellungen für das Erstellen einer PDF-Datei leicht
        'geändert. Die Option "BitmapMissingFonts" war voreingestellt mit dem Wert "False". Dadurch wurde die Option
        'im Dialogfeld "Als PDF veröffentlichen..." deaktiviert. Auch wurden die anderen Optionen im Tab "Optionen" 
        'nicht gesetzt.
        'Das bedeutete, dass diese Optionen erst im Dialogfeld "Als PDF veröffentlichen..." gesetzt oder entfernt
        'werden mussten. Außerdem konnte in dem Dialogfeld die Option "Fehlende Schreibschriftarten durch 
        'Bitmaptext ersetzen, wenn die Datei geteilt wird" nicht geändert werden.
        'Diese Option dient dazu, alle Seiten eines Dokuments gleich aussehen zu lassen, wenn in unterschiedlichen
        'Bereichen eines Dokuments unterschiedliche Schriftarten verwendet wurden. Ohne diese Option hat dann eventuell
        'der Empfänger ein unterschiedliches Aussehen der Seiten eines Dokuments.
        'Jetzt sind die Voreinstellungen so, dass die Option "Fehlende Schreibschriftarten durch Bitmaptext ersetzen,
        'wenn die Datei geteilt wird" aktiviert ist.
        'Außerdem ist die Option "Dokumenteigenschaften" aktiviert und mit dem Wert "True" gesetzt.
        'Dadurch wird die Titelleiste des Fensters bei der Darstellung der PDF-Datei besser dargestellt. Diese
        'Option ist nur für den Bildschirm- oder den Druckeraufdruck wirksam.

    End Sub

End Class
