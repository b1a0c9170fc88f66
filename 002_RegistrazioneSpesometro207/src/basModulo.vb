''' <summary>
''' Holds program-wide flags for exit and licence state, and the application path.
''' </summary>
Module basModulo

    Public Uscita As Boolean = False
    Public LicenzaCorretta As Boolean = False
    Public StoUscendo As Boolean = False

    Public AppPath As String = ""

End Module
