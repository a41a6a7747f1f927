' Stand-in: der Decoder des Werkzeugs, das die Zeichenketten dieses Projekts versteckt hat, ist nicht verfügbar.
' Dieser Ersatz decodiert nichts, er gibt jede Zeichenkette unverändert weiter.
Public Class StringDecoder

    ''' <summary>
    ''' Gibt die Zeichenkette so zurück, wie sie geschrieben steht (Stand-in, decodiert nichts)
    ''' </summary>
    Public Shared Function DecodeString(ByVal Text As String) As String
        Return Text
    End Function

End Class
