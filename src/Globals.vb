''' <summary>
''' The globals that the modules share.
''' </summary>
Module Globals

    ''' <summary>Full path of the routing database.</summary>
    Public GeoRouter_Datenbankname As String
    ''' <summary>The connection that the import and its writers use.</summary>
    Public GeoRouterCurrentDB As ADODB.Connection
    ''' <summary>The semicolon positions of the current line of the routing file.</summary>
    Public SemiIndex(200) As Integer
    ''' <summary>The log, georoute_protokoll.txt in actpfad.</summary>
    Public protokoll_writer As StreamWriter
    ''' <summary>The current folder, where the database and the log are.</summary>
    Public actpfad As String
    ''' <summary>The backup folder for the log, from protokoll_kopie_pfad.txt.</summary>
    Public protokoll_kopie_pfad_str As String
    Public ErrorStr As String
    ''' <summary>1 after an accepted import, else 0.</summary>
    Public Router_OK_Flag As Integer

End Module
