Module ModuleGlobal
    '----------------------------------------------------------------------------------------------------------------------------------
    '#############  Global variables and constants (for the whole project)
    '----------------------------------------------------------------------------------------------------------------------------------

    Public pubLanguage As Integer           ' sprache für externe datei
    Public pubCalcType As Integer           ' Art der Berechnung
    Public pubActiveFunc As Integer         ' wahl der Funktion, welche derzeit gerechnet und dargstellt wird
    
    ''' <summary>
    ''' Both start as Nothing, so they must be set before anything draws on them.
    ''' </summary>
    Public objgr_image As Graphics = Nothing            ' Grafik-Objekt im Form
    Public objgr_result As Graphics = Nothing           ' Grafik-Objekt im Form
    Public pubimg As Bitmap = Nothing                   ' Anzeigebild, das falls nötig aktualisiert wird und angezeigt
    Public pubWinPar As FormParameter = Nothing           ' Parameter, welche die Funktionen bzgl. Pen, Brush, Color etc. tätigt

    Public pubpick_points1 As New List(Of Point2Ddbl)      ' e-Koordinate in pixel
    Public pubpick_points2 As New List(Of Point2Ddbl)      ' e-Koordinate in pixel
    Public pubpick_count As Integer = 0             ' zeigt an, wie viele Pickpoints zugewiesen wurden (wird auf 0 gesetzt!)
    Public pubpick_done As Boolean = False          ' wird auf true gesetzt nach dem Ausführen des button_pickpoints --> dann kann die eigentliche Aktionsschaltfläche enabled werden

    ''' <summary>
    ''' True when text is one plain number with '.' as decimal separator, as Val reads it whole.
    ''' Val itself gives 0 for "abc" and for "0,5".
    ''' </summary>
    Public Function pubIsNumber(ByVal text As String) As Boolean
        Return Double.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Nothing)
    End Function

    ''' <summary>
    ''' Values start at 1, so pubCalcType at its default 0 matches no member until it is assigned.
    ''' </summary>
    Enum enumCalcType As Integer
        pointOps = 1
        filtering = 2
        geoTrafos = 3
    End Enum

    ''' <summary>
    ''' Stored in pubLanguage as a plain Integer, whose default 0 matches neither language.
    ''' </summary>
    Enum enumLang As Integer
        Deutsch = 1
        English = 2
    End Enum

    ''' <summary>
    ''' pubActiveFunc holds these numbers as Integer, so renumbering members changes what stored
    ''' values select.
    ''' </summary>
    Enum enumActiveFunc As Integer
        AffineAll = 1
        Projective = 2
        Bilinear = 3
    End Enum

End Module
