' Stand-in for the GIS host program, which can't be had here: it loads the command, starts it
' and ends it, as the host does, and nothing more.
Module Host
    Sub Main()
        Dim objCmd As Object
        objCmd = CreateObject("GeoMediaCommand.Carrers")
        objCmd.Activate()
        objCmd.Deactivate()
    End Sub
End Module
